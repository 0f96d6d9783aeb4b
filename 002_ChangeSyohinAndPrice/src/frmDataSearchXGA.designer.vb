<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataSearchXGA
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataSearchXGA))
        Me.dtgDaityo = New System.Windows.Forms.DataGridView()
        Me.chkCtrl = New ObbeMex.SVCheckBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.btnESC = New ObbeMex.SVButton()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.btnF12 = New ObbeMex.SVButton()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.btnF11 = New ObbeMex.SVButton()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.btnF10 = New ObbeMex.SVButton()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.btnF9 = New ObbeMex.SVButton()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.btnF8 = New ObbeMex.SVButton()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.btnF7 = New ObbeMex.SVButton()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.btnF6 = New ObbeMex.SVButton()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.btnF5 = New ObbeMex.SVButton()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.btnF4 = New ObbeMex.SVButton()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.btnF3 = New ObbeMex.SVButton()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.btnF2 = New ObbeMex.SVButton()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.btnF1 = New ObbeMex.SVButton()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cboBankName = New ObbeMex.SVCombo()
        Me.cboShopSelect = New ObbeMex.SVCombo()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.pnl_ShopSelect = New ObbeMex.SVPanel(Me.components)
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.pnlAll = New ObbeMex.SVPanel(Me.components)
        Me.pnlHaitatu = New ObbeMex.SVPanel(Me.components)
        Me.cboStaff = New ObbeMex.SVCombo()
        Me.cboYobi = New ObbeMex.SVCombo()
        Me.lblStaff = New System.Windows.Forms.Label()
        Me.lblYobi = New System.Windows.Forms.Label()
        Me.lblSearchCourse = New System.Windows.Forms.Label()
        Me.txtEdaNo = New System.Windows.Forms.TextBox()
        Me.txtSearchItem = New System.Windows.Forms.TextBox()
        Me.lblEdaNo = New System.Windows.Forms.Label()
        Me.cboSBunruiName = New ObbeMex.SVCombo()
        Me.lblSBunrui = New System.Windows.Forms.Label()
        Me.lblClientSearch = New System.Windows.Forms.Label()
        Me.cboSupplierName = New ObbeMex.SVCombo()
        Me.lblSupplier = New System.Windows.Forms.Label()
        Me.cboAssortName = New ObbeMex.SVCombo()
        Me.lblAssort = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbSearchWay = New ObbeMex.SVCombo()
        Me.cmbTaxKubun = New ObbeMex.SVCombo()
        Me.lblTaxKubun = New System.Windows.Forms.Label()
        Me.lblNote = New System.Windows.Forms.Label()
        Me.tabSearch = New ObbeMex.SVTabControl()
        CType(Me.dtgDaityo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl_ShopSelect.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.pnlAll.SuspendLayout()
        Me.pnlHaitatu.SuspendLayout()
        Me.tabSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'dtgDaityo
        '
        Me.dtgDaityo.AllowUserToAddRows = False
        Me.dtgDaityo.AllowUserToDeleteRows = False
        Me.dtgDaityo.AllowUserToResizeRows = False
        Me.dtgDaityo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dtgDaityo.Location = New System.Drawing.Point(24, 5)
        Me.dtgDaityo.MultiSelect = False
        Me.dtgDaityo.Name = "dtgDaityo"
        Me.dtgDaityo.RowHeadersVisible = False
        Me.dtgDaityo.RowTemplate.Height = 21
        Me.dtgDaityo.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dtgDaityo.Size = New System.Drawing.Size(911, 365)
        Me.dtgDaityo.TabIndex = 2
        Me.dtgDaityo.TabStop = False
        '
        'chkCtrl
        '
        Me.chkCtrl.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.chkCtrl.ActiveForeColor = System.Drawing.Color.Black
        Me.chkCtrl.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkCtrl.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.chkCtrl.Font = New System.Drawing.Font("ＭＳ ゴシック", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.chkCtrl.Location = New System.Drawing.Point(5, 613)
        Me.chkCtrl.Name = "chkCtrl"
        Me.chkCtrl.Size = New System.Drawing.Size(53, 44)
        Me.chkCtrl.TabIndex = 209
        Me.chkCtrl.Text = "Ctrl"
        Me.chkCtrl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkCtrl.UseVisualStyleBackColor = False
        Me.chkCtrl.Visible = False
        '
        'Label38
        '
        Me.Label38.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label38.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label38.Location = New System.Drawing.Point(61, 591)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(72, 22)
        Me.Label38.TabIndex = 208
        Me.Label38.Text = "ESC"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label38.Visible = False
        '
        'btnESC
        '
        Me.btnESC.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnESC.ActiveForeColor = System.Drawing.Color.Black
        Me.btnESC.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnESC.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnESC.Location = New System.Drawing.Point(59, 613)
        Me.btnESC.Name = "btnESC"
        Me.btnESC.Size = New System.Drawing.Size(74, 44)
        Me.btnESC.TabIndex = 207
        Me.btnESC.Text = "ｷｬﾝｾﾙ"
        Me.btnESC.UseVisualStyleBackColor = False
        Me.btnESC.Visible = False
        '
        'Label34
        '
        Me.Label34.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label34.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label34.Location = New System.Drawing.Point(819, 591)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(68, 22)
        Me.Label34.TabIndex = 206
        Me.Label34.Text = "F11"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF12
        '
        Me.btnF12.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF12.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF12.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF12.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF12.Location = New System.Drawing.Point(887, 613)
        Me.btnF12.Name = "btnF12"
        Me.btnF12.Size = New System.Drawing.Size(68, 44)
        Me.btnF12.TabIndex = 205
        Me.btnF12.Text = "終了"
        Me.btnF12.UseVisualStyleBackColor = False
        '
        'Label35
        '
        Me.Label35.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label35.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label35.Location = New System.Drawing.Point(751, 591)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(68, 22)
        Me.Label35.TabIndex = 204
        Me.Label35.Text = "F10"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF11
        '
        Me.btnF11.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF11.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF11.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF11.Enabled = False
        Me.btnF11.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF11.Location = New System.Drawing.Point(819, 613)
        Me.btnF11.Name = "btnF11"
        Me.btnF11.Size = New System.Drawing.Size(68, 44)
        Me.btnF11.TabIndex = 203
        Me.btnF11.UseVisualStyleBackColor = False
        '
        'Label36
        '
        Me.Label36.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label36.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label36.Location = New System.Drawing.Point(683, 591)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(68, 22)
        Me.Label36.TabIndex = 202
        Me.Label36.Text = "F9"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF10
        '
        Me.btnF10.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF10.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF10.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF10.Enabled = False
        Me.btnF10.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF10.Location = New System.Drawing.Point(751, 613)
        Me.btnF10.Name = "btnF10"
        Me.btnF10.Size = New System.Drawing.Size(68, 44)
        Me.btnF10.TabIndex = 201
        Me.btnF10.UseVisualStyleBackColor = False
        '
        'Label37
        '
        Me.Label37.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label37.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label37.Location = New System.Drawing.Point(887, 591)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(68, 22)
        Me.Label37.TabIndex = 200
        Me.Label37.Text = "F12"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF9
        '
        Me.btnF9.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF9.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF9.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF9.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF9.Location = New System.Drawing.Point(683, 613)
        Me.btnF9.Name = "btnF9"
        Me.btnF9.Size = New System.Drawing.Size(68, 44)
        Me.btnF9.TabIndex = 199
        Me.btnF9.Text = "選択"
        Me.btnF9.UseVisualStyleBackColor = False
        '
        'Label30
        '
        Me.Label30.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label30.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label30.Location = New System.Drawing.Point(546, 591)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(68, 22)
        Me.Label30.TabIndex = 198
        Me.Label30.Text = "F7"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF8
        '
        Me.btnF8.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF8.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF8.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF8.Enabled = False
        Me.btnF8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF8.Location = New System.Drawing.Point(614, 613)
        Me.btnF8.Name = "btnF8"
        Me.btnF8.Size = New System.Drawing.Size(68, 44)
        Me.btnF8.TabIndex = 197
        Me.btnF8.UseVisualStyleBackColor = False
        '
        'Label31
        '
        Me.Label31.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label31.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label31.Location = New System.Drawing.Point(478, 591)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(68, 22)
        Me.Label31.TabIndex = 196
        Me.Label31.Text = "F6"
        Me.Label31.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF7
        '
        Me.btnF7.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF7.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF7.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF7.Enabled = False
        Me.btnF7.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF7.Location = New System.Drawing.Point(546, 613)
        Me.btnF7.Name = "btnF7"
        Me.btnF7.Size = New System.Drawing.Size(68, 44)
        Me.btnF7.TabIndex = 195
        Me.btnF7.UseVisualStyleBackColor = False
        '
        'Label32
        '
        Me.Label32.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label32.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label32.Location = New System.Drawing.Point(410, 591)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(68, 22)
        Me.Label32.TabIndex = 194
        Me.Label32.Text = "F5"
        Me.Label32.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF6
        '
        Me.btnF6.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF6.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF6.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF6.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF6.Location = New System.Drawing.Point(478, 613)
        Me.btnF6.Name = "btnF6"
        Me.btnF6.Size = New System.Drawing.Size(68, 44)
        Me.btnF6.TabIndex = 193
        Me.btnF6.Text = "選択解除"
        Me.btnF6.UseVisualStyleBackColor = False
        '
        'Label33
        '
        Me.Label33.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label33.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label33.Location = New System.Drawing.Point(614, 591)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(68, 22)
        Me.Label33.TabIndex = 192
        Me.Label33.Text = "F8"
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF5
        '
        Me.btnF5.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF5.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF5.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF5.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF5.Location = New System.Drawing.Point(410, 613)
        Me.btnF5.Name = "btnF5"
        Me.btnF5.Size = New System.Drawing.Size(68, 44)
        Me.btnF5.TabIndex = 191
        Me.btnF5.Text = "全選択"
        Me.btnF5.UseVisualStyleBackColor = False
        '
        'Label29
        '
        Me.Label29.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label29.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label29.Location = New System.Drawing.Point(341, 591)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(68, 22)
        Me.Label29.TabIndex = 190
        Me.Label29.Text = "F4"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF4
        '
        Me.btnF4.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF4.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF4.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF4.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF4.Location = New System.Drawing.Point(341, 613)
        Me.btnF4.Name = "btnF4"
        Me.btnF4.Size = New System.Drawing.Size(68, 44)
        Me.btnF4.TabIndex = 189
        Me.btnF4.Text = "検索  クリア"
        Me.btnF4.UseVisualStyleBackColor = False
        '
        'Label28
        '
        Me.Label28.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label28.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label28.Location = New System.Drawing.Point(273, 591)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(68, 22)
        Me.Label28.TabIndex = 188
        Me.Label28.Text = "F3"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF3
        '
        Me.btnF3.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF3.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF3.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF3.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF3.Location = New System.Drawing.Point(273, 613)
        Me.btnF3.Name = "btnF3"
        Me.btnF3.Size = New System.Drawing.Size(68, 44)
        Me.btnF3.TabIndex = 187
        Me.btnF3.Text = "検索"
        Me.btnF3.UseVisualStyleBackColor = False
        '
        'Label27
        '
        Me.Label27.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label27.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label27.Location = New System.Drawing.Point(205, 591)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(68, 22)
        Me.Label27.TabIndex = 186
        Me.Label27.Text = "F2"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF2
        '
        Me.btnF2.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF2.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF2.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnF2.Location = New System.Drawing.Point(205, 613)
        Me.btnF2.Name = "btnF2"
        Me.btnF2.Size = New System.Drawing.Size(68, 44)
        Me.btnF2.TabIndex = 185
        Me.btnF2.Text = "最後"
        Me.btnF2.UseVisualStyleBackColor = False
        '
        'Label26
        '
        Me.Label26.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label26.Font = New System.Drawing.Font("ＭＳ Ｐゴシック", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label26.Location = New System.Drawing.Point(137, 591)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(68, 22)
        Me.Label26.TabIndex = 184
        Me.Label26.Text = "F1"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnF1
        '
        Me.btnF1.ActiveBackColor = System.Drawing.SystemColors.Control
        Me.btnF1.ActiveForeColor = System.Drawing.Color.Black
        Me.btnF1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnF1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnF1.Location = New System.Drawing.Point(137, 613)
        Me.btnF1.Name = "btnF1"
        Me.btnF1.Size = New System.Drawing.Size(68, 44)
        Me.btnF1.TabIndex = 183
        Me.btnF1.Text = "最初"
        Me.btnF1.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(0, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 23)
        Me.Label5.TabIndex = 0
        '
        'cboBankName
        '
        Me.cboBankName.ActiveBackColor = System.Drawing.Color.White
        Me.cboBankName.ActiveForeColor = System.Drawing.Color.Black
        Me.cboBankName.Location = New System.Drawing.Point(0, 0)
        Me.cboBankName.Name = "cboBankName"
        Me.cboBankName.Size = New System.Drawing.Size(121, 20)
        Me.cboBankName.TabIndex = 0
        '
        'cboShopSelect
        '
        Me.cboShopSelect.ActiveBackColor = System.Drawing.Color.Aqua
        Me.cboShopSelect.ActiveForeColor = System.Drawing.Color.Black
        Me.cboShopSelect.DisplayMember = "羅羅羅羅羅Ｗｗｗｗｗ８８８８８"
        Me.cboShopSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboShopSelect.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cboShopSelect.FormattingEnabled = True
        Me.cboShopSelect.Location = New System.Drawing.Point(86, 3)
        Me.cboShopSelect.Name = "cboShopSelect"
        Me.cboShopSelect.Size = New System.Drawing.Size(236, 24)
        Me.cboShopSelect.TabIndex = 230
        Me.cboShopSelect.TabStop = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.Location = New System.Drawing.Point(4, 6)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(76, 16)
        Me.Label6.TabIndex = 231
        Me.Label6.Text = "店舗選択"
        '
        'pnl_ShopSelect
        '
        Me.pnl_ShopSelect.Controls.Add(Me.Label6)
        Me.pnl_ShopSelect.Controls.Add(Me.cboShopSelect)
        Me.pnl_ShopSelect.Location = New System.Drawing.Point(603, 376)
        Me.pnl_ShopSelect.Name = "pnl_ShopSelect"
        Me.pnl_ShopSelect.Size = New System.Drawing.Size(332, 30)
        Me.pnl_ShopSelect.TabIndex = 211
        Me.pnl_ShopSelect.Visible = False
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TabPage1.Location = New System.Drawing.Point(4, 26)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(902, 171)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "通常検索"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.pnlAll)
        Me.GroupBox1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(8, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(998, 153)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "検索"
        '
        'pnlAll
        '
        Me.pnlAll.Controls.Add(Me.pnlHaitatu)
        Me.pnlAll.Controls.Add(Me.txtEdaNo)
        Me.pnlAll.Controls.Add(Me.txtSearchItem)
        Me.pnlAll.Controls.Add(Me.lblEdaNo)
        Me.pnlAll.Controls.Add(Me.cboSBunruiName)
        Me.pnlAll.Controls.Add(Me.lblSBunrui)
        Me.pnlAll.Controls.Add(Me.lblClientSearch)
        Me.pnlAll.Controls.Add(Me.cboSupplierName)
        Me.pnlAll.Controls.Add(Me.lblSupplier)
        Me.pnlAll.Controls.Add(Me.cboAssortName)
        Me.pnlAll.Controls.Add(Me.lblAssort)
        Me.pnlAll.Controls.Add(Me.Label4)
        Me.pnlAll.Controls.Add(Me.Label3)
        Me.pnlAll.Controls.Add(Me.cmbSearchWay)
        Me.pnlAll.Controls.Add(Me.cmbTaxKubun)
        Me.pnlAll.Controls.Add(Me.lblTaxKubun)
        Me.pnlAll.Controls.Add(Me.lblNote)
        Me.pnlAll.Location = New System.Drawing.Point(8, 11)
        Me.pnlAll.Name = "pnlAll"
        Me.pnlAll.Size = New System.Drawing.Size(882, 133)
        Me.pnlAll.TabIndex = 587
        '
        'pnlHaitatu
        '
        Me.pnlHaitatu.Controls.Add(Me.cboStaff)
        Me.pnlHaitatu.Controls.Add(Me.cboYobi)
        Me.pnlHaitatu.Controls.Add(Me.lblStaff)
        Me.pnlHaitatu.Controls.Add(Me.lblYobi)
        Me.pnlHaitatu.Controls.Add(Me.lblSearchCourse)
        Me.pnlHaitatu.Location = New System.Drawing.Point(49, 6)
        Me.pnlHaitatu.Name = "pnlHaitatu"
        Me.pnlHaitatu.Size = New System.Drawing.Size(287, 93)
        Me.pnlHaitatu.TabIndex = 587
        Me.pnlHaitatu.Visible = False
        '
        'cboStaff
        '
        Me.cboStaff.ActiveBackColor = System.Drawing.Color.Aqua
        Me.cboStaff.ActiveForeColor = System.Drawing.Color.Black
        Me.cboStaff.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStaff.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cboStaff.FormattingEnabled = True
        Me.cboStaff.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.cboStaff.Location = New System.Drawing.Point(88, 65)
        Me.cboStaff.Name = "cboStaff"
        Me.cboStaff.Size = New System.Drawing.Size(190, 24)
        Me.cboStaff.TabIndex = 586
        Me.cboStaff.TabStop = False
        '
        'cboYobi
        '
        Me.cboYobi.ActiveBackColor = System.Drawing.Color.Aqua
        Me.cboYobi.ActiveForeColor = System.Drawing.Color.Black
        Me.cboYobi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboYobi.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cboYobi.FormattingEnabled = True
        Me.cboYobi.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.cboYobi.Location = New System.Drawing.Point(88, 35)
        Me.cboYobi.Name = "cboYobi"
        Me.cboYobi.Size = New System.Drawing.Size(190, 24)
        Me.cboYobi.TabIndex = 585
        Me.cboYobi.TabStop = False
        '
        'lblStaff
        '
        Me.lblStaff.AutoSize = True
        Me.lblStaff.Location = New System.Drawing.Point(23, 69)
        Me.lblStaff.Name = "lblStaff"
        Me.lblStaff.Size = New System.Drawing.Size(59, 16)
        Me.lblStaff.TabIndex = 2
        Me.lblStaff.Text = "担当者"
        '
        'lblYobi
        '
        Me.lblYobi.AutoSize = True
        Me.lblYobi.Location = New System.Drawing.Point(6, 38)
        Me.lblYobi.Name = "lblYobi"
        Me.lblYobi.Size = New System.Drawing.Size(76, 16)
        Me.lblYobi.TabIndex = 1
        Me.lblYobi.Text = "配達曜日"
        '
        'lblSearchCourse
        '
        Me.lblSearchCourse.AutoSize = True
        Me.lblSearchCourse.Location = New System.Drawing.Point(6, 10)
        Me.lblSearchCourse.Name = "lblSearchCourse"
        Me.lblSearchCourse.Size = New System.Drawing.Size(76, 16)
        Me.lblSearchCourse.TabIndex = 0
        Me.lblSearchCourse.Text = "絞込条件"
        '
        'txtEdaNo
        '
        Me.txtEdaNo.Location = New System.Drawing.Point(665, 106)
        Me.txtEdaNo.Name = "txtEdaNo"
        Me.txtEdaNo.Size = New System.Drawing.Size(46, 23)
        Me.txtEdaNo.TabIndex = 621
        '
        'txtSearchItem
        '
        Me.txtSearchItem.Location = New System.Drawing.Point(109, 32)
        Me.txtSearchItem.Name = "txtSearchItem"
        Me.txtSearchItem.Size = New System.Drawing.Size(764, 23)
        Me.txtSearchItem.TabIndex = 620
        '
        'lblEdaNo
        '
        Me.lblEdaNo.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblEdaNo.ForeColor = System.Drawing.Color.Black
        Me.lblEdaNo.Location = New System.Drawing.Point(597, 109)
        Me.lblEdaNo.Name = "lblEdaNo"
        Me.lblEdaNo.Size = New System.Drawing.Size(61, 16)
        Me.lblEdaNo.TabIndex = 619
        Me.lblEdaNo.Text = "枝番"
        Me.lblEdaNo.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblEdaNo.Visible = False
        '
        'cboSBunruiName
        '
        Me.cboSBunruiName.ActiveBackColor = System.Drawing.Color.Aqua
        Me.cboSBunruiName.ActiveForeColor = System.Drawing.Color.Black
        Me.cboSBunruiName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSBunruiName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cboSBunruiName.FormattingEnabled = True
        Me.cboSBunruiName.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.cboSBunruiName.Location = New System.Drawing.Point(404, 103)
        Me.cboSBunruiName.Name = "cboSBunruiName"
        Me.cboSBunruiName.Size = New System.Drawing.Size(182, 24)
        Me.cboSBunruiName.TabIndex = 616
        Me.cboSBunruiName.TabStop = False
        Me.cboSBunruiName.Visible = False
        '
        'lblSBunrui
        '
        Me.lblSBunrui.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSBunrui.ForeColor = System.Drawing.Color.Black
        Me.lblSBunrui.Location = New System.Drawing.Point(311, 106)
        Me.lblSBunrui.Name = "lblSBunrui"
        Me.lblSBunrui.Size = New System.Drawing.Size(83, 16)
        Me.lblSBunrui.TabIndex = 617
        Me.lblSBunrui.Text = "検索分類"
        Me.lblSBunrui.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblSBunrui.Visible = False
        '
        'lblClientSearch
        '
        Me.lblClientSearch.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblClientSearch.ForeColor = System.Drawing.Color.Black
        Me.lblClientSearch.Location = New System.Drawing.Point(19, 9)
        Me.lblClientSearch.Name = "lblClientSearch"
        Me.lblClientSearch.Size = New System.Drawing.Size(102, 20)
        Me.lblClientSearch.TabIndex = 602
        Me.lblClientSearch.Text = "検索"
        Me.lblClientSearch.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblClientSearch.Visible = False
        '
        'cboSupplierName
        '
        Me.cboSupplierName.ActiveBackColor = System.Drawing.Color.Aqua
        Me.cboSupplierName.ActiveForeColor = System.Drawing.Color.Black
        Me.cboSupplierName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSupplierName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cboSupplierName.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.cboSupplierName.Location = New System.Drawing.Point(404, 76)
        Me.cboSupplierName.Name = "cboSupplierName"
        Me.cboSupplierName.Size = New System.Drawing.Size(182, 24)
        Me.cboSupplierName.TabIndex = 597
        Me.cboSupplierName.TabStop = False
        Me.cboSupplierName.Visible = False
        '
        'lblSupplier
        '
        Me.lblSupplier.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSupplier.ForeColor = System.Drawing.Color.Black
        Me.lblSupplier.Location = New System.Drawing.Point(311, 79)
        Me.lblSupplier.Name = "lblSupplier"
        Me.lblSupplier.Size = New System.Drawing.Size(67, 16)
        Me.lblSupplier.TabIndex = 600
        Me.lblSupplier.Text = "仕入先"
        Me.lblSupplier.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblSupplier.Visible = False
        '
        'cboAssortName
        '
        Me.cboAssortName.ActiveBackColor = System.Drawing.Color.Aqua
        Me.cboAssortName.ActiveForeColor = System.Drawing.Color.Black
        Me.cboAssortName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAssortName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cboAssortName.FormattingEnabled = True
        Me.cboAssortName.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.cboAssortName.Location = New System.Drawing.Point(665, 78)
        Me.cboAssortName.Name = "cboAssortName"
        Me.cboAssortName.Size = New System.Drawing.Size(182, 24)
        Me.cboAssortName.TabIndex = 598
        Me.cboAssortName.TabStop = False
        Me.cboAssortName.Visible = False
        '
        'lblAssort
        '
        Me.lblAssort.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblAssort.ForeColor = System.Drawing.Color.Black
        Me.lblAssort.Location = New System.Drawing.Point(597, 81)
        Me.lblAssort.Name = "lblAssort"
        Me.lblAssort.Size = New System.Drawing.Size(61, 16)
        Me.lblAssort.TabIndex = 599
        Me.lblAssort.Text = "分類"
        Me.lblAssort.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblAssort.Visible = False
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(21, 33)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(82, 24)
        Me.Label4.TabIndex = 595
        Me.Label4.Text = "キーワード"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(19, 65)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(83, 24)
        Me.Label3.TabIndex = 594
        Me.Label3.Text = "検索方法"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbSearchWay
        '
        Me.cmbSearchWay.ActiveBackColor = System.Drawing.Color.Aqua
        Me.cmbSearchWay.ActiveForeColor = System.Drawing.Color.Black
        Me.cmbSearchWay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbSearchWay.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbSearchWay.FormattingEnabled = True
        Me.cmbSearchWay.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.cmbSearchWay.Items.AddRange(New Object() {COMBO_SEARCH_WAY_BEFORE, COMBO_SEARCH_WAY_AFTER, COMBO_SEARCH_WAY_ANY})
        Me.cmbSearchWay.Location = New System.Drawing.Point(109, 65)
        Me.cmbSearchWay.Name = "cmbSearchWay"
        Me.cmbSearchWay.Size = New System.Drawing.Size(192, 24)
        Me.cmbSearchWay.TabIndex = 587
        '
        'cmbTaxKubun
        '
        Me.cmbTaxKubun.ActiveBackColor = System.Drawing.Color.Aqua
        Me.cmbTaxKubun.ActiveForeColor = System.Drawing.Color.Black
        Me.cmbTaxKubun.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTaxKubun.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmbTaxKubun.FormattingEnabled = True
        Me.cmbTaxKubun.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.cmbTaxKubun.Location = New System.Drawing.Point(181, 101)
        Me.cmbTaxKubun.Name = "cmbTaxKubun"
        Me.cmbTaxKubun.Size = New System.Drawing.Size(120, 24)
        Me.cmbTaxKubun.TabIndex = 589
        Me.cmbTaxKubun.TabStop = False
        Me.cmbTaxKubun.Visible = False
        '
        'lblTaxKubun
        '
        Me.lblTaxKubun.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblTaxKubun.ForeColor = System.Drawing.Color.Black
        Me.lblTaxKubun.Location = New System.Drawing.Point(17, 104)
        Me.lblTaxKubun.Name = "lblTaxKubun"
        Me.lblTaxKubun.Size = New System.Drawing.Size(136, 16)
        Me.lblTaxKubun.TabIndex = 593
        Me.lblTaxKubun.Text = "消費税計算区分"
        Me.lblTaxKubun.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblTaxKubun.Visible = False
        '
        'lblNote
        '
        Me.lblNote.AutoSize = True
        Me.lblNote.Location = New System.Drawing.Point(319, 59)
        Me.lblNote.Name = "lblNote"
        Me.lblNote.Size = New System.Drawing.Size(572, 16)
        Me.lblNote.TabIndex = 592
        Me.lblNote.Text = "※検索対象は「配達コースコード」「氏名」・「氏名カナ」・「住所」・「電話番号」とする"
        '
        'tabSearch
        '
        Me.tabSearch.ActiveBackColor = System.Drawing.Color.White
        Me.tabSearch.ActiveForeColor = System.Drawing.Color.Red
        Me.tabSearch.Controls.Add(Me.TabPage1)
        Me.tabSearch.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.tabSearch.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.tabSearch.Location = New System.Drawing.Point(25, 387)
        Me.tabSearch.Name = "tabSearch"
        Me.tabSearch.NotActiveBackColor = System.Drawing.Color.Gray
        Me.tabSearch.NotActiveForeColor = System.Drawing.Color.White
        Me.tabSearch.SelectedIndex = 0
        Me.tabSearch.Size = New System.Drawing.Size(910, 201)
        Me.tabSearch.TabIndex = 0
        Me.tabSearch.TabStop = False
        '
        'frmDataSearchXGA
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(960, 662)
        Me.Controls.Add(Me.pnl_ShopSelect)
        Me.Controls.Add(Me.tabSearch)
        Me.Controls.Add(Me.chkCtrl)
        Me.Controls.Add(Me.Label38)
        Me.Controls.Add(Me.btnESC)
        Me.Controls.Add(Me.Label34)
        Me.Controls.Add(Me.btnF12)
        Me.Controls.Add(Me.Label35)
        Me.Controls.Add(Me.btnF11)
        Me.Controls.Add(Me.Label36)
        Me.Controls.Add(Me.btnF10)
        Me.Controls.Add(Me.Label37)
        Me.Controls.Add(Me.btnF9)
        Me.Controls.Add(Me.Label30)
        Me.Controls.Add(Me.btnF8)
        Me.Controls.Add(Me.Label31)
        Me.Controls.Add(Me.btnF7)
        Me.Controls.Add(Me.Label32)
        Me.Controls.Add(Me.btnF6)
        Me.Controls.Add(Me.Label33)
        Me.Controls.Add(Me.btnF5)
        Me.Controls.Add(Me.Label29)
        Me.Controls.Add(Me.btnF4)
        Me.Controls.Add(Me.Label28)
        Me.Controls.Add(Me.btnF3)
        Me.Controls.Add(Me.Label27)
        Me.Controls.Add(Me.btnF2)
        Me.Controls.Add(Me.Label26)
        Me.Controls.Add(Me.btnF1)
        Me.Controls.Add(Me.dtgDaityo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = New System.Drawing.Point(5, 30)
        Me.Name = "frmDataSearchXGA"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "台帳検索"
        CType(Me.dtgDaityo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl_ShopSelect.ResumeLayout(False)
        Me.pnl_ShopSelect.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.pnlAll.ResumeLayout(False)
        Me.pnlAll.PerformLayout()
        Me.pnlHaitatu.ResumeLayout(False)
        Me.pnlHaitatu.PerformLayout()
        Me.tabSearch.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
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
    Friend WithEvents chkCtrl As ObbeMex.SVCheckBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Protected WithEvents btnESC As ObbeMex.SVButton
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Protected WithEvents btnF11 As ObbeMex.SVButton
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Protected WithEvents btnF10 As ObbeMex.SVButton
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Protected WithEvents btnF8 As ObbeMex.SVButton
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Protected WithEvents btnF7 As ObbeMex.SVButton
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Protected WithEvents btnF6 As ObbeMex.SVButton
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Protected WithEvents btnF5 As ObbeMex.SVButton
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cboBankName As ObbeMex.SVCombo
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents pnl_ShopSelect As ObbeMex.SVPanel
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents pnlAll As ObbeMex.SVPanel
    Friend WithEvents pnlHaitatu As ObbeMex.SVPanel
    Friend WithEvents lblStaff As System.Windows.Forms.Label
    Friend WithEvents lblYobi As System.Windows.Forms.Label
    Friend WithEvents lblSearchCourse As System.Windows.Forms.Label
    Friend WithEvents lblEdaNo As System.Windows.Forms.Label
    Friend WithEvents lblClientSearch As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblNote As System.Windows.Forms.Label
    Friend WithEvents tabSearch As ObbeMex.SVTabControl
End Class
