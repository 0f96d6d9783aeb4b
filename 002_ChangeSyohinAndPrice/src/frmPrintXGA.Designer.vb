<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintXGA
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPrintXGA))
        Me.SvPanel3 = New ObbeMex.SVPanel(Me.components)
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.btnF3 = New ObbeMex.SVButton
        Me.btnF4 = New ObbeMex.SVButton
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnF5 = New ObbeMex.SVButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnF6 = New ObbeMex.SVButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnF7 = New ObbeMex.SVButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnF8 = New ObbeMex.SVButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnF9 = New ObbeMex.SVButton
        Me.Label38 = New System.Windows.Forms.Label
        Me.btnF12 = New ObbeMex.SVButton
        Me.Viewer = New DataDynamics.ActiveReports.Viewer.Viewer
        Me.SvPanel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'SvPanel3
        '
        Me.SvPanel3.BackColor = System.Drawing.SystemColors.Control
        Me.SvPanel3.ChangeBackColorFlg = True
        Me.SvPanel3.Controls.Add(Me.Label6)
        Me.SvPanel3.Controls.Add(Me.Label7)
        Me.SvPanel3.Controls.Add(Me.btnF3)
        Me.SvPanel3.Controls.Add(Me.btnF4)
        Me.SvPanel3.Controls.Add(Me.Label5)
        Me.SvPanel3.Controls.Add(Me.btnF5)
        Me.SvPanel3.Controls.Add(Me.Label4)
        Me.SvPanel3.Controls.Add(Me.btnF6)
        Me.SvPanel3.Controls.Add(Me.Label3)
        Me.SvPanel3.Controls.Add(Me.btnF7)
        Me.SvPanel3.Controls.Add(Me.Label2)
        Me.SvPanel3.Controls.Add(Me.btnF8)
        Me.SvPanel3.Controls.Add(Me.Label1)
        Me.SvPanel3.Controls.Add(Me.btnF9)
        Me.SvPanel3.Controls.Add(Me.Label38)
        Me.SvPanel3.Controls.Add(Me.btnF12)
        Me.SvPanel3.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SvPanel3.Location = New System.Drawing.Point(0, 639)
        Me.SvPanel3.Name = "SvPanel3"
        Me.SvPanel3.Size = New System.Drawing.Size(1008, 83)
        Me.SvPanel3.TabIndex = 23
        '
        'Label6
        '
        Me.Label6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.SystemColors.Control
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label6.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.Location = New System.Drawing.Point(378, 11)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(68, 22)
        Me.Label6.TabIndex = 89
        Me.Label6.Text = "F3"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.BackColor = System.Drawing.SystemColors.Control
        Me.Label7.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label7.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.Location = New System.Drawing.Point(452, 11)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(68, 22)
        Me.Label7.TabIndex = 88
        Me.Label7.Text = "F4"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF3
        '
        Me.btnF3.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF3.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF3.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF3.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF3.Location = New System.Drawing.Point(378, 36)
        Me.btnF3.Name = "btnF3"
        Me.btnF3.Size = New System.Drawing.Size(68, 44)
        Me.btnF3.TabIndex = 87
        Me.btnF3.Text = "縮小"
        Me.btnF3.UseVisualStyleBackColor = False
        '
        'btnF4
        '
        Me.btnF4.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF4.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF4.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF4.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF4.Location = New System.Drawing.Point(452, 36)
        Me.btnF4.Name = "btnF4"
        Me.btnF4.Size = New System.Drawing.Size(68, 44)
        Me.btnF4.TabIndex = 86
        Me.btnF4.Text = "拡大"
        Me.btnF4.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.BackColor = System.Drawing.SystemColors.Control
        Me.Label5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label5.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(543, 11)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(68, 22)
        Me.Label5.TabIndex = 85
        Me.Label5.Text = "F5"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF5
        '
        Me.btnF5.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF5.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF5.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF5.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF5.Location = New System.Drawing.Point(543, 36)
        Me.btnF5.Name = "btnF5"
        Me.btnF5.Size = New System.Drawing.Size(68, 44)
        Me.btnF5.TabIndex = 84
        Me.btnF5.Text = "先頭"
        Me.btnF5.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label4.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.Location = New System.Drawing.Point(617, 11)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(68, 22)
        Me.Label4.TabIndex = 83
        Me.Label4.Text = "F6"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF6
        '
        Me.btnF6.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF6.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF6.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF6.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF6.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF6.Location = New System.Drawing.Point(617, 36)
        Me.btnF6.Name = "btnF6"
        Me.btnF6.Size = New System.Drawing.Size(68, 44)
        Me.btnF6.TabIndex = 82
        Me.btnF6.Text = "前頁"
        Me.btnF6.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label3.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(691, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 22)
        Me.Label3.TabIndex = 81
        Me.Label3.Text = "F7"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF7
        '
        Me.btnF7.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF7.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF7.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF7.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF7.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF7.Location = New System.Drawing.Point(691, 36)
        Me.btnF7.Name = "btnF7"
        Me.btnF7.Size = New System.Drawing.Size(68, 44)
        Me.btnF7.TabIndex = 80
        Me.btnF7.Text = "次頁"
        Me.btnF7.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.SystemColors.Control
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label2.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(765, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 22)
        Me.Label2.TabIndex = 79
        Me.Label2.Text = "F8"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF8
        '
        Me.btnF8.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF8.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF8.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF8.Location = New System.Drawing.Point(765, 36)
        Me.btnF8.Name = "btnF8"
        Me.btnF8.Size = New System.Drawing.Size(68, 44)
        Me.btnF8.TabIndex = 78
        Me.btnF8.Text = "最終"
        Me.btnF8.UseVisualStyleBackColor = False
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(854, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 22)
        Me.Label1.TabIndex = 77
        Me.Label1.Text = "F9"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF9
        '
        Me.btnF9.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF9.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF9.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF9.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF9.Location = New System.Drawing.Point(854, 36)
        Me.btnF9.Name = "btnF9"
        Me.btnF9.Size = New System.Drawing.Size(68, 44)
        Me.btnF9.TabIndex = 76
        Me.btnF9.Text = "印刷"
        Me.btnF9.UseVisualStyleBackColor = False
        '
        'Label38
        '
        Me.Label38.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label38.BackColor = System.Drawing.SystemColors.Control
        Me.Label38.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label38.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label38.Location = New System.Drawing.Point(928, 11)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(68, 22)
        Me.Label38.TabIndex = 75
        Me.Label38.Text = "F12"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF12
        '
        Me.btnF12.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF12.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnF12.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF12.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF12.Location = New System.Drawing.Point(928, 36)
        Me.btnF12.Name = "btnF12"
        Me.btnF12.Size = New System.Drawing.Size(68, 44)
        Me.btnF12.TabIndex = 74
        Me.btnF12.Text = "終了"
        Me.btnF12.UseVisualStyleBackColor = False
        '
        'Viewer
        '
        Me.Viewer.BackColor = System.Drawing.SystemColors.Control
        Me.Viewer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Viewer.Document = New DataDynamics.ActiveReports.Document.Document("Document")
        Me.Viewer.Location = New System.Drawing.Point(0, 0)
        Me.Viewer.Name = "Viewer"
        Me.Viewer.ReportViewer.CurrentPage = 0
        Me.Viewer.ReportViewer.MultiplePageCols = 3
        Me.Viewer.ReportViewer.MultiplePageRows = 2
        Me.Viewer.ReportViewer.ViewType = DataDynamics.ActiveReports.Viewer.ViewType.MultiplePage
        Me.Viewer.Size = New System.Drawing.Size(1008, 639)
        Me.Viewer.TabIndex = 24
        Me.Viewer.TableOfContents.Text = "Table Of Contents"
        Me.Viewer.TableOfContents.Width = 200
        Me.Viewer.TabTitleLength = 35
        Me.Viewer.Toolbar.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Viewer.Toolbar.Visible = False
        '
        'frmPrintXGA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1008, 722)
        Me.Controls.Add(Me.Viewer)
        Me.Controls.Add(Me.SvPanel3)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmPrintXGA"
        Me.Text = "frmPrint"
        Me.SvPanel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SvPanel3 As ObbeMex.SVPanel
    Friend WithEvents Viewer As DataDynamics.ActiveReports.Viewer.Viewer
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents btnF12 As ObbeMex.SVButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnF9 As ObbeMex.SVButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnF8 As ObbeMex.SVButton
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnF5 As ObbeMex.SVButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnF6 As ObbeMex.SVButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnF7 As ObbeMex.SVButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents btnF3 As ObbeMex.SVButton
    Friend WithEvents btnF4 As ObbeMex.SVButton
End Class
