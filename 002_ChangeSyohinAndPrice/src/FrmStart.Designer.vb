<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmStart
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
        Me.Label33 = New System.Windows.Forms.Label
        Me.Label30 = New System.Windows.Forms.Label
        Me.btnRun = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cmbConnect = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblUser = New System.Windows.Forms.Label
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.rdo_Nyukin = New System.Windows.Forms.RadioButton
        Me.rdo_Misyukin = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'Label33
        '
        Me.Label33.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label33.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label33.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label33.Location = New System.Drawing.Point(240, 88)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(70, 22)
        Me.Label33.TabIndex = 226
        Me.Label33.Text = "F12"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label30
        '
        Me.Label30.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label30.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label30.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label30.Location = New System.Drawing.Point(171, 88)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(70, 22)
        Me.Label30.TabIndex = 225
        Me.Label30.Text = "F9"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnRun
        '
        Me.btnRun.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnRun.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnRun.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnRun.Location = New System.Drawing.Point(171, 110)
        Me.btnRun.Name = "btnRun"
        Me.btnRun.Size = New System.Drawing.Size(70, 44)
        Me.btnRun.TabIndex = 227
        Me.btnRun.Text = "接続"
        Me.btnRun.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnCancel.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(240, 110)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 44)
        Me.btnCancel.TabIndex = 228
        Me.btnCancel.TabStop = False
        Me.btnCancel.Text = "終了"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'cmbConnect
        '
        Me.cmbConnect.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.cmbConnect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbConnect.FormattingEnabled = True
        Me.cmbConnect.Location = New System.Drawing.Point(135, 31)
        Me.cmbConnect.Name = "cmbConnect"
        Me.cmbConnect.Size = New System.Drawing.Size(173, 20)
        Me.cmbConnect.TabIndex = 231
        '
        'Label1
        '
        Me.Label1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 16)
        Me.Label1.TabIndex = 232
        Me.Label1.Text = "接続方式"
        '
        'lblUser
        '
        Me.lblUser.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblUser.AutoSize = True
        Me.lblUser.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblUser.Location = New System.Drawing.Point(12, 62)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(116, 16)
        Me.lblUser.TabIndex = 233
        Me.lblUser.Text = "ログインユーザー"
        '
        'txtUserID
        '
        Me.txtUserID.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.txtUserID.Font = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtUserID.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.txtUserID.Location = New System.Drawing.Point(135, 60)
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(173, 19)
        Me.txtUserID.TabIndex = 234
        '
        'rdo_Nyukin
        '
        Me.rdo_Nyukin.AutoSize = True
        Me.rdo_Nyukin.Checked = True
        Me.rdo_Nyukin.Enabled = False
        Me.rdo_Nyukin.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_Nyukin.Location = New System.Drawing.Point(15, 110)
        Me.rdo_Nyukin.Name = "rdo_Nyukin"
        Me.rdo_Nyukin.Size = New System.Drawing.Size(100, 20)
        Me.rdo_Nyukin.TabIndex = 235
        Me.rdo_Nyukin.TabStop = True
        Me.rdo_Nyukin.Text = "入金モード"
        Me.rdo_Nyukin.UseVisualStyleBackColor = True
        Me.rdo_Nyukin.Visible = False
        '
        'rdo_Misyukin
        '
        Me.rdo_Misyukin.AutoSize = True
        Me.rdo_Misyukin.Enabled = False
        Me.rdo_Misyukin.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_Misyukin.Location = New System.Drawing.Point(15, 134)
        Me.rdo_Misyukin.Name = "rdo_Misyukin"
        Me.rdo_Misyukin.Size = New System.Drawing.Size(117, 20)
        Me.rdo_Misyukin.TabIndex = 236
        Me.rdo_Misyukin.Text = "未収金モード"
        Me.rdo_Misyukin.UseVisualStyleBackColor = True
        Me.rdo_Misyukin.Visible = False
        '
        'FrmStart
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(316, 162)
        Me.ControlBox = False
        Me.Controls.Add(Me.rdo_Misyukin)
        Me.Controls.Add(Me.rdo_Nyukin)
        Me.Controls.Add(Me.txtUserID)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbConnect)
        Me.Controls.Add(Me.Label33)
        Me.Controls.Add(Me.Label30)
        Me.Controls.Add(Me.btnRun)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Name = "FrmStart"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "接続先選択画面"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Protected WithEvents btnRun As System.Windows.Forms.Button
    Protected WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents cmbConnect As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents rdo_Nyukin As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_Misyukin As System.Windows.Forms.RadioButton
End Class
