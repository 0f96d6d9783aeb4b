<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmSelectMenu
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmSelectMenu))
        Me.lbl_MenuTitle = New System.Windows.Forms.Label
        Me.lbl_Output_CSV = New System.Windows.Forms.Label
        Me.lbl_ChangeSyohin = New System.Windows.Forms.Label
        Me.lbl_F12 = New System.Windows.Forms.Label
        Me.lbl_F9 = New System.Windows.Forms.Label
        Me.btn_F12 = New System.Windows.Forms.Button
        Me.btn_F9 = New System.Windows.Forms.Button
        Me.lbl_F8 = New System.Windows.Forms.Label
        Me.btn_F8 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.lbl_Mode = New System.Windows.Forms.Label
        Me.lbl_Point = New System.Windows.Forms.Label
        Me.lbl_DataType = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblSystemVersion = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lbl_ChangePrice = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbl_MenuTitle
        '
        Me.lbl_MenuTitle.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_MenuTitle.Location = New System.Drawing.Point(12, 8)
        Me.lbl_MenuTitle.Name = "lbl_MenuTitle"
        Me.lbl_MenuTitle.Size = New System.Drawing.Size(271, 20)
        Me.lbl_MenuTitle.TabIndex = 0
        Me.lbl_MenuTitle.Text = "使用する機能を選択してください"
        '
        'lbl_Output_CSV
        '
        Me.lbl_Output_CSV.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_Output_CSV.Font = New System.Drawing.Font("MS UI Gothic", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Output_CSV.Location = New System.Drawing.Point(13, 11)
        Me.lbl_Output_CSV.Name = "lbl_Output_CSV"
        Me.lbl_Output_CSV.Size = New System.Drawing.Size(300, 45)
        Me.lbl_Output_CSV.TabIndex = 1
        Me.lbl_Output_CSV.Text = "帳票出力"
        Me.lbl_Output_CSV.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_ChangeSyohin
        '
        Me.lbl_ChangeSyohin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_ChangeSyohin.Font = New System.Drawing.Font("MS UI Gothic", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_ChangeSyohin.Location = New System.Drawing.Point(13, 67)
        Me.lbl_ChangeSyohin.Name = "lbl_ChangeSyohin"
        Me.lbl_ChangeSyohin.Size = New System.Drawing.Size(300, 45)
        Me.lbl_ChangeSyohin.TabIndex = 2
        Me.lbl_ChangeSyohin.Text = "一括商品切替"
        Me.lbl_ChangeSyohin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_F12
        '
        Me.lbl_F12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbl_F12.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_F12.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_F12.Location = New System.Drawing.Point(287, 380)
        Me.lbl_F12.Name = "lbl_F12"
        Me.lbl_F12.Size = New System.Drawing.Size(70, 17)
        Me.lbl_F12.TabIndex = 570
        Me.lbl_F12.Text = "F12"
        Me.lbl_F12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_F9
        '
        Me.lbl_F9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbl_F9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_F9.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_F9.Location = New System.Drawing.Point(218, 380)
        Me.lbl_F9.Name = "lbl_F9"
        Me.lbl_F9.Size = New System.Drawing.Size(70, 17)
        Me.lbl_F9.TabIndex = 569
        Me.lbl_F9.Text = "F9"
        Me.lbl_F9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_F12
        '
        Me.btn_F12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_F12.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_F12.Location = New System.Drawing.Point(287, 400)
        Me.btn_F12.Name = "btn_F12"
        Me.btn_F12.Size = New System.Drawing.Size(70, 44)
        Me.btn_F12.TabIndex = 568
        Me.btn_F12.Text = "終了"
        Me.btn_F12.UseVisualStyleBackColor = True
        '
        'btn_F9
        '
        Me.btn_F9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_F9.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_F9.Location = New System.Drawing.Point(218, 400)
        Me.btn_F9.Name = "btn_F9"
        Me.btn_F9.Size = New System.Drawing.Size(70, 44)
        Me.btn_F9.TabIndex = 567
        Me.btn_F9.Text = "選択"
        Me.btn_F9.UseVisualStyleBackColor = True
        '
        'lbl_F8
        '
        Me.lbl_F8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lbl_F8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_F8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_F8.Location = New System.Drawing.Point(6, 380)
        Me.lbl_F8.Name = "lbl_F8"
        Me.lbl_F8.Size = New System.Drawing.Size(70, 17)
        Me.lbl_F8.TabIndex = 572
        Me.lbl_F8.Text = "F8"
        Me.lbl_F8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_F8
        '
        Me.btn_F8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btn_F8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_F8.Location = New System.Drawing.Point(6, 400)
        Me.btn_F8.Name = "btn_F8"
        Me.btn_F8.Size = New System.Drawing.Size(70, 44)
        Me.btn_F8.TabIndex = 571
        Me.btn_F8.Text = "再接続"
        Me.btn_F8.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Cyan
        Me.Button1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Button1.Location = New System.Drawing.Point(91, 380)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(112, 44)
        Me.Button1.TabIndex = 573
        Me.Button1.Text = "履歴再作成"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'lbl_Mode
        '
        Me.lbl_Mode.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_Mode.Location = New System.Drawing.Point(267, 2)
        Me.lbl_Mode.Name = "lbl_Mode"
        Me.lbl_Mode.Size = New System.Drawing.Size(100, 23)
        Me.lbl_Mode.TabIndex = 574
        Me.lbl_Mode.Text = "未収金モード"
        Me.lbl_Mode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_Point
        '
        Me.lbl_Point.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_Point.Location = New System.Drawing.Point(267, 24)
        Me.lbl_Point.Name = "lbl_Point"
        Me.lbl_Point.Size = New System.Drawing.Size(100, 23)
        Me.lbl_Point.TabIndex = 575
        Me.lbl_Point.Text = "ポイントON"
        Me.lbl_Point.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_DataType
        '
        Me.lbl_DataType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_DataType.Location = New System.Drawing.Point(267, 46)
        Me.lbl_DataType.Name = "lbl_DataType"
        Me.lbl_DataType.Size = New System.Drawing.Size(100, 23)
        Me.lbl_DataType.TabIndex = 576
        Me.lbl_DataType.Text = "SQLServer"
        Me.lbl_DataType.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.Red
        Me.lblVersion.Location = New System.Drawing.Point(12, 30)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(207, 20)
        Me.lblVersion.TabIndex = 577
        Me.lblVersion.Text = " [Ver.XXXXXX]"
        '
        'lblSystemVersion
        '
        Me.lblSystemVersion.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSystemVersion.ForeColor = System.Drawing.Color.Blue
        Me.lblSystemVersion.Location = New System.Drawing.Point(12, 52)
        Me.lblSystemVersion.Name = "lblSystemVersion"
        Me.lblSystemVersion.Size = New System.Drawing.Size(249, 20)
        Me.lblSystemVersion.TabIndex = 579
        Me.lblSystemVersion.Text = " [宅配Ver.1.9.0.3～]"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.lbl_ChangePrice)
        Me.Panel1.Location = New System.Drawing.Point(15, 279)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(327, 69)
        Me.Panel1.TabIndex = 580
        '
        'lbl_ChangePrice
        '
        Me.lbl_ChangePrice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_ChangePrice.Font = New System.Drawing.Font("MS UI Gothic", 20.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_ChangePrice.Location = New System.Drawing.Point(13, 11)
        Me.lbl_ChangePrice.Name = "lbl_ChangePrice"
        Me.lbl_ChangePrice.Size = New System.Drawing.Size(300, 45)
        Me.lbl_ChangePrice.TabIndex = 4
        Me.lbl_ChangePrice.Text = "単価変更"
        Me.lbl_ChangePrice.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.lbl_ChangeSyohin)
        Me.Panel2.Controls.Add(Me.lbl_Output_CSV)
        Me.Panel2.Location = New System.Drawing.Point(17, 116)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(328, 126)
        Me.Panel2.TabIndex = 581
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label2.Location = New System.Drawing.Point(14, 95)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(330, 18)
        Me.Label2.TabIndex = 582
        Me.Label2.Text = "商品切替メニュー"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label3.Location = New System.Drawing.Point(12, 258)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(330, 18)
        Me.Label3.TabIndex = 583
        Me.Label3.Text = "単価変更メニュー"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FrmSelectMenu
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(369, 456)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.lblSystemVersion)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.lbl_DataType)
        Me.Controls.Add(Me.lbl_Point)
        Me.Controls.Add(Me.lbl_Mode)
        Me.Controls.Add(Me.lbl_F8)
        Me.Controls.Add(Me.btn_F8)
        Me.Controls.Add(Me.lbl_F12)
        Me.Controls.Add(Me.lbl_F9)
        Me.Controls.Add(Me.btn_F12)
        Me.Controls.Add(Me.btn_F9)
        Me.Controls.Add(Me.lbl_MenuTitle)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmSelectMenu"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "機能選択"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lbl_MenuTitle As System.Windows.Forms.Label
    Friend WithEvents lbl_Output_CSV As System.Windows.Forms.Label
    Friend WithEvents lbl_ChangeSyohin As System.Windows.Forms.Label
    Friend WithEvents lbl_F12 As System.Windows.Forms.Label
    Friend WithEvents lbl_F9 As System.Windows.Forms.Label
    Friend WithEvents btn_F12 As System.Windows.Forms.Button
    Friend WithEvents btn_F9 As System.Windows.Forms.Button
    Friend WithEvents lbl_F8 As System.Windows.Forms.Label
    Friend WithEvents btn_F8 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lbl_Mode As System.Windows.Forms.Label
    Friend WithEvents lbl_Point As System.Windows.Forms.Label
    Friend WithEvents lbl_DataType As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblSystemVersion As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lbl_ChangePrice As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
