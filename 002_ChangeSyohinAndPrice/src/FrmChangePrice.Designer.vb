Partial Class FrmChangePrice
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmChangePrice))
        Me.btn_SetSyohin = New System.Windows.Forms.Button
        Me.lblSyoPrice = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblSyoName = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txt_BranchCD = New System.Windows.Forms.TextBox
        Me.lbl_bar = New System.Windows.Forms.Label
        Me.txt_SyohinCD = New System.Windows.Forms.TextBox
        Me.lbl_Syohin = New System.Windows.Forms.Label
        Me.dgv_FromSyohinList = New System.Windows.Forms.DataGridView
        Me.col_ChkDelete = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.col_SyohinID = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.col_SyohinCD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_BranchCD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_SyohinName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_Price = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_ChangePrice = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_Price_A = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_limitPrice = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_Exclamation = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.pnl_SShop = New System.Windows.Forms.Panel
        Me.lblShop = New System.Windows.Forms.Label
        Me.btnLock = New ObbeMex.SVButton
        Me.cboShop = New ObbeMex.SVCombo
        Me.lbl_Week = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Mtxt_ChangeYMD = New System.Windows.Forms.MaskedTextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.btn_Delete = New System.Windows.Forms.Button
        Me.lbl_F8 = New System.Windows.Forms.Label
        Me.btn_F8 = New System.Windows.Forms.Button
        Me.lbl_F12 = New System.Windows.Forms.Label
        Me.lbl_F9 = New System.Windows.Forms.Label
        Me.btn_F12 = New System.Windows.Forms.Button
        Me.btn_F9 = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.pnlSyohinGrid = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtKagenGaku = New System.Windows.Forms.TextBox
        Me.BackgroundWorker = New System.ComponentModel.BackgroundWorker
        CType(Me.dgv_FromSyohinList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl_SShop.SuspendLayout()
        Me.pnlSyohinGrid.SuspendLayout()
        Me.SuspendLayout()
        '
        'btn_SetSyohin
        '
        Me.btn_SetSyohin.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_SetSyohin.Location = New System.Drawing.Point(604, 45)
        Me.btn_SetSyohin.Name = "btn_SetSyohin"
        Me.btn_SetSyohin.Size = New System.Drawing.Size(111, 24)
        Me.btn_SetSyohin.TabIndex = 40
        Me.btn_SetSyohin.Text = "商品追加"
        Me.btn_SetSyohin.UseVisualStyleBackColor = True
        '
        'lblSyoPrice
        '
        Me.lblSyoPrice.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSyoPrice.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSyoPrice.Location = New System.Drawing.Point(300, 9)
        Me.lblSyoPrice.Name = "lblSyoPrice"
        Me.lblSyoPrice.Size = New System.Drawing.Size(94, 24)
        Me.lblSyoPrice.TabIndex = 582
        Me.lblSyoPrice.Text = "\1,000,000"
        Me.lblSyoPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblSyoPrice.Visible = False
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(241, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 17)
        Me.Label3.TabIndex = 584
        Me.Label3.Text = "単価"
        Me.Label3.Visible = False
        '
        'lblSyoName
        '
        Me.lblSyoName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSyoName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblSyoName.Location = New System.Drawing.Point(115, 45)
        Me.lblSyoName.Name = "lblSyoName"
        Me.lblSyoName.Size = New System.Drawing.Size(279, 24)
        Me.lblSyoName.TabIndex = 585
        Me.lblSyoName.Text = "ＷＷＷＷＷＷＷＷＷＷＷＷ"
        Me.lblSyoName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(11, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 17)
        Me.Label2.TabIndex = 583
        Me.Label2.Text = "商品名称"
        '
        'txt_BranchCD
        '
        Me.txt_BranchCD.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt_BranchCD.Location = New System.Drawing.Point(199, 10)
        Me.txt_BranchCD.MaxLength = 2
        Me.txt_BranchCD.Name = "txt_BranchCD"
        Me.txt_BranchCD.Size = New System.Drawing.Size(33, 23)
        Me.txt_BranchCD.TabIndex = 30
        Me.txt_BranchCD.Text = "00"
        Me.txt_BranchCD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lbl_bar
        '
        Me.lbl_bar.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_bar.Location = New System.Drawing.Point(183, 13)
        Me.lbl_bar.Name = "lbl_bar"
        Me.lbl_bar.Size = New System.Drawing.Size(15, 17)
        Me.lbl_bar.TabIndex = 580
        Me.lbl_bar.Text = "-"
        '
        'txt_SyohinCD
        '
        Me.txt_SyohinCD.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt_SyohinCD.Location = New System.Drawing.Point(115, 10)
        Me.txt_SyohinCD.MaxLength = 5
        Me.txt_SyohinCD.Name = "txt_SyohinCD"
        Me.txt_SyohinCD.Size = New System.Drawing.Size(67, 23)
        Me.txt_SyohinCD.TabIndex = 20
        Me.txt_SyohinCD.Text = "00000"
        Me.txt_SyohinCD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lbl_Syohin
        '
        Me.lbl_Syohin.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Syohin.Location = New System.Drawing.Point(11, 13)
        Me.lbl_Syohin.Name = "lbl_Syohin"
        Me.lbl_Syohin.Size = New System.Drawing.Size(100, 17)
        Me.lbl_Syohin.TabIndex = 579
        Me.lbl_Syohin.Text = "商品コード"
        '
        'dgv_FromSyohinList
        '
        Me.dgv_FromSyohinList.AllowUserToAddRows = False
        Me.dgv_FromSyohinList.AllowUserToDeleteRows = False
        Me.dgv_FromSyohinList.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv_FromSyohinList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.dgv_FromSyohinList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_FromSyohinList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.col_ChkDelete, Me.col_SyohinID, Me.col_SyohinCD, Me.col_BranchCD, Me.col_SyohinName, Me.col_Price, Me.col_ChangePrice, Me.col_Price_A, Me.col_limitPrice, Me.col_Exclamation})
        Me.dgv_FromSyohinList.Location = New System.Drawing.Point(11, 83)
        Me.dgv_FromSyohinList.Name = "dgv_FromSyohinList"
        Me.dgv_FromSyohinList.RowHeadersVisible = False
        DataGridViewCellStyle2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.dgv_FromSyohinList.RowsDefaultCellStyle = DataGridViewCellStyle2
        Me.dgv_FromSyohinList.RowTemplate.Height = 26
        Me.dgv_FromSyohinList.Size = New System.Drawing.Size(703, 360)
        Me.dgv_FromSyohinList.TabIndex = 588
        Me.dgv_FromSyohinList.TabStop = False
        '
        'col_ChkDelete
        '
        Me.col_ChkDelete.Frozen = True
        Me.col_ChkDelete.HeaderText = ""
        Me.col_ChkDelete.Name = CELL_CHANGE_DELETE
        Me.col_ChkDelete.Visible = False
        Me.col_ChkDelete.Width = 30
        '
        'col_SyohinID
        '
        Me.col_SyohinID.HeaderText = "商品ID"
        Me.col_SyohinID.Name = CELL_CHANGE_SYO_ID
        Me.col_SyohinID.Visible = False
        '
        'col_SyohinCD
        '
        DataGridViewCellStyle3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.col_SyohinCD.DefaultCellStyle = DataGridViewCellStyle3
        Me.col_SyohinCD.Frozen = True
        Me.col_SyohinCD.HeaderText = "商品コード"
        Me.col_SyohinCD.Name = CELL_CHANGE_SYO_CD
        Me.col_SyohinCD.ReadOnly = True
        Me.col_SyohinCD.Width = 125
        '
        'col_BranchCD
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle4.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.col_BranchCD.DefaultCellStyle = DataGridViewCellStyle4
        Me.col_BranchCD.Frozen = True
        Me.col_BranchCD.HeaderText = ""
        Me.col_BranchCD.Name = CELL_CHANGE_SYO_BRA_CD
        Me.col_BranchCD.ReadOnly = True
        Me.col_BranchCD.Width = 30
        '
        'col_SyohinName
        '
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.col_SyohinName.DefaultCellStyle = DataGridViewCellStyle5
        Me.col_SyohinName.Frozen = True
        Me.col_SyohinName.HeaderText = "商品名称"
        Me.col_SyohinName.Name = CELL_CHANGE_SYO_NAME
        Me.col_SyohinName.ReadOnly = True
        Me.col_SyohinName.Width = 200
        '
        'col_Price
        '
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.col_Price.DefaultCellStyle = DataGridViewCellStyle6
        Me.col_Price.Frozen = True
        Me.col_Price.HeaderText = "契約単価"
        Me.col_Price.MaxInputLength = 8
        Me.col_Price.Name = CELL_CHANGE_PRICE
        Me.col_Price.ReadOnly = True
        '
        'col_ChangePrice
        '
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle7.NullValue = "0"
        Me.col_ChangePrice.DefaultCellStyle = DataGridViewCellStyle7
        Me.col_ChangePrice.Frozen = True
        Me.col_ChangePrice.HeaderText = "変更単価"
        Me.col_ChangePrice.MaxInputLength = 6
        Me.col_ChangePrice.Name = CELL_CHANGE_PRICE_CHG
        '
        'col_Price_A
        '
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle8.Format = "C0"
        DataGridViewCellStyle8.NullValue = Nothing
        Me.col_Price_A.DefaultCellStyle = DataGridViewCellStyle8
        Me.col_Price_A.Frozen = True
        Me.col_Price_A.HeaderText = "加算額"
        Me.col_Price_A.MaxInputLength = 6
        Me.col_Price_A.Name = CELL_CHANGE_PRICE_A
        Me.col_Price_A.Visible = False
        Me.col_Price_A.Width = 90
        '
        'col_limitPrice
        '
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle9.Format = "C0"
        DataGridViewCellStyle9.NullValue = Nothing
        Me.col_limitPrice.DefaultCellStyle = DataGridViewCellStyle9
        Me.col_limitPrice.Frozen = True
        Me.col_limitPrice.HeaderText = "限度額"
        Me.col_limitPrice.MaxInputLength = 6
        Me.col_limitPrice.Name = CELL_CHANGE_LIMIT
        Me.col_limitPrice.Visible = False
        '
        'col_Exclamation
        '
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle10.ForeColor = System.Drawing.Color.Red
        Me.col_Exclamation.DefaultCellStyle = DataGridViewCellStyle10
        Me.col_Exclamation.Frozen = True
        Me.col_Exclamation.HeaderText = ""
        Me.col_Exclamation.Name = CELL_CHANGE_EXCLAMATION
        Me.col_Exclamation.ReadOnly = True
        Me.col_Exclamation.Width = 30
        '
        'pnl_SShop
        '
        Me.pnl_SShop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnl_SShop.BackColor = System.Drawing.Color.Lavender
        Me.pnl_SShop.Controls.Add(Me.lblShop)
        Me.pnl_SShop.Controls.Add(Me.btnLock)
        Me.pnl_SShop.Controls.Add(Me.cboShop)
        Me.pnl_SShop.Controls.Add(Me.lbl_Week)
        Me.pnl_SShop.Controls.Add(Me.Label6)
        Me.pnl_SShop.Controls.Add(Me.Mtxt_ChangeYMD)
        Me.pnl_SShop.Controls.Add(Me.Label7)
        Me.pnl_SShop.Location = New System.Drawing.Point(0, 0)
        Me.pnl_SShop.Name = "pnl_SShop"
        Me.pnl_SShop.Size = New System.Drawing.Size(960, 54)
        Me.pnl_SShop.TabIndex = 0
        '
        'lblShop
        '
        Me.lblShop.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblShop.Location = New System.Drawing.Point(296, 15)
        Me.lblShop.Name = "lblShop"
        Me.lblShop.Size = New System.Drawing.Size(91, 19)
        Me.lblShop.TabIndex = 650
        Me.lblShop.Text = "店舗選択"
        '
        'btnLock
        '
        Me.btnLock.ActiveBackColor = System.Drawing.SystemColors.ControlLight
        Me.btnLock.ActiveForeColor = System.Drawing.Color.Black
        Me.btnLock.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.btnLock.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnLock.Location = New System.Drawing.Point(724, 11)
        Me.btnLock.Name = "btnLock"
        Me.btnLock.Size = New System.Drawing.Size(97, 28)
        Me.btnLock.TabIndex = 652
        Me.btnLock.Text = "条件固定"
        Me.btnLock.UseVisualStyleBackColor = False
        '
        'cboShop
        '
        Me.cboShop.ActiveBackColor = System.Drawing.Color.Aqua
        Me.cboShop.ActiveForeColor = System.Drawing.Color.Black
        Me.cboShop.BackColor = System.Drawing.Color.White
        Me.cboShop.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboShop.Font = New System.Drawing.Font("MS UI Gothic", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cboShop.ForeColor = System.Drawing.Color.Black
        Me.cboShop.FormattingEnabled = True
        Me.cboShop.Location = New System.Drawing.Point(393, 13)
        Me.cboShop.MaxLength = 20
        Me.cboShop.Name = "cboShop"
        Me.cboShop.Size = New System.Drawing.Size(299, 27)
        Me.cboShop.TabIndex = 651
        Me.cboShop.TabStop = False
        Me.cboShop.Tag = ""
        '
        'lbl_Week
        '
        Me.lbl_Week.BackColor = System.Drawing.Color.Transparent
        Me.lbl_Week.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Week.Location = New System.Drawing.Point(241, 14)
        Me.lbl_Week.Name = "lbl_Week"
        Me.lbl_Week.Size = New System.Drawing.Size(19, 23)
        Me.lbl_Week.TabIndex = 580
        Me.lbl_Week.Text = "金"
        Me.lbl_Week.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.Location = New System.Drawing.Point(12, 18)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(99, 18)
        Me.Label6.TabIndex = 577
        Me.Label6.Text = "変更年月日"
        '
        'Mtxt_ChangeYMD
        '
        Me.Mtxt_ChangeYMD.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Mtxt_ChangeYMD.Location = New System.Drawing.Point(115, 15)
        Me.Mtxt_ChangeYMD.Mask = "0000/00/00"
        Me.Mtxt_ChangeYMD.Name = "Mtxt_ChangeYMD"
        Me.Mtxt_ChangeYMD.Size = New System.Drawing.Size(104, 23)
        Me.Mtxt_ChangeYMD.TabIndex = 10
        Me.Mtxt_ChangeYMD.Text = "20100816"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.Location = New System.Drawing.Point(224, 15)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(55, 23)
        Me.Label7.TabIndex = 579
        Me.Label7.Text = "（　　）"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_Delete
        '
        Me.btn_Delete.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_Delete.Location = New System.Drawing.Point(11, 449)
        Me.btn_Delete.Name = "btn_Delete"
        Me.btn_Delete.Size = New System.Drawing.Size(75, 29)
        Me.btn_Delete.TabIndex = 602
        Me.btn_Delete.TabStop = False
        Me.btn_Delete.Text = "削除"
        Me.btn_Delete.UseVisualStyleBackColor = True
        Me.btn_Delete.Visible = False
        '
        'lbl_F8
        '
        Me.lbl_F8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_F8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_F8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_F8.Location = New System.Drawing.Point(744, 522)
        Me.lbl_F8.Name = "lbl_F8"
        Me.lbl_F8.Size = New System.Drawing.Size(64, 17)
        Me.lbl_F8.TabIndex = 608
        Me.lbl_F8.Text = "F8"
        Me.lbl_F8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_F8
        '
        Me.btn_F8.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_F8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_F8.Location = New System.Drawing.Point(744, 542)
        Me.btn_F8.Name = "btn_F8"
        Me.btn_F8.Size = New System.Drawing.Size(64, 44)
        Me.btn_F8.TabIndex = 605
        Me.btn_F8.TabStop = False
        Me.btn_F8.Text = "帳票"
        Me.btn_F8.UseVisualStyleBackColor = True
        '
        'lbl_F12
        '
        Me.lbl_F12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_F12.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_F12.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_F12.Location = New System.Drawing.Point(884, 522)
        Me.lbl_F12.Name = "lbl_F12"
        Me.lbl_F12.Size = New System.Drawing.Size(64, 17)
        Me.lbl_F12.TabIndex = 607
        Me.lbl_F12.Text = "F12"
        Me.lbl_F12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_F9
        '
        Me.lbl_F9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lbl_F9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_F9.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_F9.Location = New System.Drawing.Point(814, 522)
        Me.lbl_F9.Name = "lbl_F9"
        Me.lbl_F9.Size = New System.Drawing.Size(64, 17)
        Me.lbl_F9.TabIndex = 606
        Me.lbl_F9.Text = "F9"
        Me.lbl_F9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_F12
        '
        Me.btn_F12.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_F12.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_F12.Location = New System.Drawing.Point(884, 542)
        Me.btn_F12.Name = "btn_F12"
        Me.btn_F12.Size = New System.Drawing.Size(64, 44)
        Me.btn_F12.TabIndex = 60
        Me.btn_F12.Text = "終了"
        Me.btn_F12.UseVisualStyleBackColor = True
        '
        'btn_F9
        '
        Me.btn_F9.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn_F9.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_F9.Location = New System.Drawing.Point(814, 542)
        Me.btn_F9.Name = "btn_F9"
        Me.btn_F9.Size = New System.Drawing.Size(64, 44)
        Me.btn_F9.TabIndex = 50
        Me.btn_F9.Text = "登録"
        Me.btn_F9.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Red
        Me.Label8.Location = New System.Drawing.Point(721, 109)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(239, 358)
        Me.Label8.TabIndex = 609
        Me.Label8.Text = "全顧客一律の単価変更額を" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "「加算額」に入力して下さい。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "また、「限度額」へ" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & """0""を入力した場合は" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "無制限となります。" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "値下げを行う場合は" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "マイナスになる事もあるので" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "注意して下さい。"
        Me.Label8.Visible = False
        '
        'pnlSyohinGrid
        '
        Me.pnlSyohinGrid.Controls.Add(Me.Label1)
        Me.pnlSyohinGrid.Controls.Add(Me.txtKagenGaku)
        Me.pnlSyohinGrid.Controls.Add(Me.lbl_Syohin)
        Me.pnlSyohinGrid.Controls.Add(Me.dgv_FromSyohinList)
        Me.pnlSyohinGrid.Controls.Add(Me.txt_SyohinCD)
        Me.pnlSyohinGrid.Controls.Add(Me.lbl_bar)
        Me.pnlSyohinGrid.Controls.Add(Me.txt_BranchCD)
        Me.pnlSyohinGrid.Controls.Add(Me.Label2)
        Me.pnlSyohinGrid.Controls.Add(Me.lblSyoName)
        Me.pnlSyohinGrid.Controls.Add(Me.Label3)
        Me.pnlSyohinGrid.Controls.Add(Me.btn_Delete)
        Me.pnlSyohinGrid.Controls.Add(Me.lblSyoPrice)
        Me.pnlSyohinGrid.Controls.Add(Me.btn_SetSyohin)
        Me.pnlSyohinGrid.Location = New System.Drawing.Point(0, 60)
        Me.pnlSyohinGrid.Name = "pnlSyohinGrid"
        Me.pnlSyohinGrid.Size = New System.Drawing.Size(721, 522)
        Me.pnlSyohinGrid.TabIndex = 610
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(401, 49)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(65, 17)
        Me.Label1.TabIndex = 604
        Me.Label1.Text = "加減額"
        '
        'txtKagenGaku
        '
        Me.txtKagenGaku.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtKagenGaku.Location = New System.Drawing.Point(470, 46)
        Me.txtKagenGaku.MaxLength = 5
        Me.txtKagenGaku.Name = "txtKagenGaku"
        Me.txtKagenGaku.Size = New System.Drawing.Size(102, 23)
        Me.txtKagenGaku.TabIndex = 32
        Me.txtKagenGaku.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'BackgroundWorker
        '
        '
        'FrmChangePrice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(962, 596)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlSyohinGrid)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lbl_F8)
        Me.Controls.Add(Me.btn_F8)
        Me.Controls.Add(Me.lbl_F12)
        Me.Controls.Add(Me.lbl_F9)
        Me.Controls.Add(Me.btn_F12)
        Me.Controls.Add(Me.btn_F9)
        Me.Controls.Add(Me.pnl_SShop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmChangePrice"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "単価変更機能"
        CType(Me.dgv_FromSyohinList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl_SShop.ResumeLayout(False)
        Me.pnl_SShop.PerformLayout()
        Me.pnlSyohinGrid.ResumeLayout(False)
        Me.pnlSyohinGrid.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
