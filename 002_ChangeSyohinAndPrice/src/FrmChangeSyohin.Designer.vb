Partial Class FrmChangeSyohin
    Inherits System.Windows.Forms.Form

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmChangeSyohin))
        Me.dgv_FromSyohinList = New System.Windows.Forms.DataGridView
        Me.col_ChkDelete = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.col_SyohinID = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.col_SyohinCD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_BranchCD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_SyohinName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_Price = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.lbl_Syohin = New System.Windows.Forms.Label
        Me.txt_SyohinCD = New System.Windows.Forms.TextBox
        Me.lbl_bar = New System.Windows.Forms.Label
        Me.txt_BranchCD = New System.Windows.Forms.TextBox
        Me.pctArrow = New System.Windows.Forms.PictureBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.rdo_UseClient = New System.Windows.Forms.RadioButton
        Me.rdo_UseMaster = New System.Windows.Forms.RadioButton
        Me.lbl_SyohinPrice_A = New System.Windows.Forms.Label
        Me.lbl_Title_Price = New System.Windows.Forms.Label
        Me.lbl_SyohinName_A = New System.Windows.Forms.Label
        Me.lbl_Title_Syohin = New System.Windows.Forms.Label
        Me.txt_BranchCD_After = New System.Windows.Forms.TextBox
        Me.lbl_bar_After = New System.Windows.Forms.Label
        Me.txt_SyohinCD_After = New System.Windows.Forms.TextBox
        Me.lbl_Syohin_After = New System.Windows.Forms.Label
        Me.btn_F9 = New System.Windows.Forms.Button
        Me.btn_F12 = New System.Windows.Forms.Button
        Me.lbl_F9 = New System.Windows.Forms.Label
        Me.lbl_F12 = New System.Windows.Forms.Label
        Me.lbl_F8 = New System.Windows.Forms.Label
        Me.btn_F8 = New System.Windows.Forms.Button
        Me.lbl_SyohinName_B = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lbl_SyohinPrice_B = New System.Windows.Forms.Label
        Me.btn_SetSyohin = New System.Windows.Forms.Button
        Me.pnl_SShop = New System.Windows.Forms.Panel
        Me.txtEmployee = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboEmployee = New ObbeMex.SVCombo
        Me.lbl_Week = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Mtxt_ChangeYMD = New System.Windows.Forms.MaskedTextBox
        Me.btn_Delete = New System.Windows.Forms.Button
        CType(Me.dgv_FromSyohinList, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctArrow, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.pnl_SShop.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgv_FromSyohinList
        '
        Me.dgv_FromSyohinList.AllowUserToAddRows = False
        Me.dgv_FromSyohinList.AllowUserToDeleteRows = False
        Me.dgv_FromSyohinList.AllowUserToResizeRows = False
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv_FromSyohinList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.dgv_FromSyohinList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_FromSyohinList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.col_ChkDelete, Me.col_SyohinID, Me.col_SyohinCD, Me.col_BranchCD, Me.col_SyohinName, Me.col_Price})
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle6.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.dgv_FromSyohinList.DefaultCellStyle = DataGridViewCellStyle6
        Me.dgv_FromSyohinList.Location = New System.Drawing.Point(12, 138)
        Me.dgv_FromSyohinList.Name = "dgv_FromSyohinList"
        Me.dgv_FromSyohinList.RowHeadersVisible = False
        Me.dgv_FromSyohinList.RowTemplate.Height = 21
        Me.dgv_FromSyohinList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_FromSyohinList.Size = New System.Drawing.Size(500, 360)
        Me.dgv_FromSyohinList.TabIndex = 500
        Me.dgv_FromSyohinList.TabStop = False
        '
        'col_ChkDelete
        '
        Me.col_ChkDelete.Frozen = True
        Me.col_ChkDelete.HeaderText = ""
        Me.col_ChkDelete.Name = CELL_SYOHIN_DEL
        Me.col_ChkDelete.Width = 30
        '
        'col_SyohinID
        '
        Me.col_SyohinID.HeaderText = "商品ID"
        Me.col_SyohinID.Name = CELL_SYOHIN_SYO_ID
        Me.col_SyohinID.Visible = False
        '
        'col_SyohinCD
        '
        Me.col_SyohinCD.Frozen = True
        Me.col_SyohinCD.HeaderText = "商品コード"
        Me.col_SyohinCD.Name = CELL_SYOHIN_SYO_CD
        Me.col_SyohinCD.ReadOnly = True
        Me.col_SyohinCD.Width = 125
        '
        'col_BranchCD
        '
        Me.col_BranchCD.Frozen = True
        Me.col_BranchCD.HeaderText = ""
        Me.col_BranchCD.Name = CELL_SYOHIN_BRA_CD
        Me.col_BranchCD.ReadOnly = True
        Me.col_BranchCD.Width = 40
        '
        'col_SyohinName
        '
        Me.col_SyohinName.HeaderText = "商品名称"
        Me.col_SyohinName.Name = CELL_SYOHIN_SYO_NAME
        Me.col_SyohinName.ReadOnly = True
        Me.col_SyohinName.Width = 200
        '
        'col_Price
        '
        Me.col_Price.HeaderText = "単価"
        Me.col_Price.Name = CELL_SYOHIN_SYO_PRICE
        Me.col_Price.ReadOnly = True
        Me.col_Price.Width = 80
        '
        'lbl_Syohin
        '
        Me.lbl_Syohin.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Syohin.Location = New System.Drawing.Point(12, 68)
        Me.lbl_Syohin.Name = "lbl_Syohin"
        Me.lbl_Syohin.Size = New System.Drawing.Size(100, 17)
        Me.lbl_Syohin.TabIndex = 11
        Me.lbl_Syohin.Text = "商品コード"
        '
        'txt_SyohinCD
        '
        Me.txt_SyohinCD.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt_SyohinCD.Location = New System.Drawing.Point(116, 65)
        Me.txt_SyohinCD.MaxLength = 5
        Me.txt_SyohinCD.Name = "txt_SyohinCD"
        Me.txt_SyohinCD.Size = New System.Drawing.Size(67, 23)
        Me.txt_SyohinCD.TabIndex = 20
        Me.txt_SyohinCD.Text = "00000"
        Me.txt_SyohinCD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lbl_bar
        '
        Me.lbl_bar.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_bar.Location = New System.Drawing.Point(184, 68)
        Me.lbl_bar.Name = "lbl_bar"
        Me.lbl_bar.Size = New System.Drawing.Size(15, 17)
        Me.lbl_bar.TabIndex = 13
        Me.lbl_bar.Text = "-"
        '
        'txt_BranchCD
        '
        Me.txt_BranchCD.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt_BranchCD.Location = New System.Drawing.Point(200, 65)
        Me.txt_BranchCD.MaxLength = 2
        Me.txt_BranchCD.Name = "txt_BranchCD"
        Me.txt_BranchCD.Size = New System.Drawing.Size(33, 23)
        Me.txt_BranchCD.TabIndex = 30
        Me.txt_BranchCD.Text = "00"
        Me.txt_BranchCD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'pctArrow
        '
        Me.pctArrow.Image = CType(resources.GetObject("pctArrow.Image"), System.Drawing.Image)
        Me.pctArrow.Location = New System.Drawing.Point(518, 274)
        Me.pctArrow.Name = "pctArrow"
        Me.pctArrow.Size = New System.Drawing.Size(68, 54)
        Me.pctArrow.TabIndex = 561
        Me.pctArrow.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.rdo_UseClient)
        Me.GroupBox1.Controls.Add(Me.rdo_UseMaster)
        Me.GroupBox1.Controls.Add(Me.lbl_SyohinPrice_A)
        Me.GroupBox1.Controls.Add(Me.lbl_Title_Price)
        Me.GroupBox1.Controls.Add(Me.lbl_SyohinName_A)
        Me.GroupBox1.Controls.Add(Me.lbl_Title_Syohin)
        Me.GroupBox1.Controls.Add(Me.txt_BranchCD_After)
        Me.GroupBox1.Controls.Add(Me.lbl_bar_After)
        Me.GroupBox1.Controls.Add(Me.txt_SyohinCD_After)
        Me.GroupBox1.Controls.Add(Me.lbl_Syohin_After)
        Me.GroupBox1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(592, 138)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(356, 356)
        Me.GroupBox1.TabIndex = 40
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "切替後商品情報"
        '
        'rdo_UseClient
        '
        Me.rdo_UseClient.AutoSize = True
        Me.rdo_UseClient.Checked = True
        Me.rdo_UseClient.Location = New System.Drawing.Point(13, 263)
        Me.rdo_UseClient.Name = "rdo_UseClient"
        Me.rdo_UseClient.Size = New System.Drawing.Size(179, 20)
        Me.rdo_UseClient.TabIndex = 52
        Me.rdo_UseClient.TabStop = True
        Me.rdo_UseClient.Text = "既存の単価を引き継ぐ"
        Me.rdo_UseClient.UseVisualStyleBackColor = True
        '
        'rdo_UseMaster
        '
        Me.rdo_UseMaster.AutoSize = True
        Me.rdo_UseMaster.Location = New System.Drawing.Point(13, 289)
        Me.rdo_UseMaster.Name = "rdo_UseMaster"
        Me.rdo_UseMaster.Size = New System.Drawing.Size(194, 20)
        Me.rdo_UseMaster.TabIndex = 51
        Me.rdo_UseMaster.Text = "商品マスタの単価で統一"
        Me.rdo_UseMaster.UseVisualStyleBackColor = True
        '
        'lbl_SyohinPrice_A
        '
        Me.lbl_SyohinPrice_A.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_SyohinPrice_A.Location = New System.Drawing.Point(13, 197)
        Me.lbl_SyohinPrice_A.Name = "lbl_SyohinPrice_A"
        Me.lbl_SyohinPrice_A.Size = New System.Drawing.Size(94, 24)
        Me.lbl_SyohinPrice_A.TabIndex = 22
        Me.lbl_SyohinPrice_A.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_Title_Price
        '
        Me.lbl_Title_Price.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Title_Price.Location = New System.Drawing.Point(15, 173)
        Me.lbl_Title_Price.Name = "lbl_Title_Price"
        Me.lbl_Title_Price.Size = New System.Drawing.Size(100, 17)
        Me.lbl_Title_Price.TabIndex = 21
        Me.lbl_Title_Price.Text = "単価"
        '
        'lbl_SyohinName_A
        '
        Me.lbl_SyohinName_A.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_SyohinName_A.Location = New System.Drawing.Point(13, 135)
        Me.lbl_SyohinName_A.Name = "lbl_SyohinName_A"
        Me.lbl_SyohinName_A.Size = New System.Drawing.Size(290, 24)
        Me.lbl_SyohinName_A.TabIndex = 20
        Me.lbl_SyohinName_A.Text = "ＷＷＷＷＷＷＷＷＷＷＷＷ"
        Me.lbl_SyohinName_A.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbl_Title_Syohin
        '
        Me.lbl_Title_Syohin.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Title_Syohin.Location = New System.Drawing.Point(15, 111)
        Me.lbl_Title_Syohin.Name = "lbl_Title_Syohin"
        Me.lbl_Title_Syohin.Size = New System.Drawing.Size(100, 17)
        Me.lbl_Title_Syohin.TabIndex = 19
        Me.lbl_Title_Syohin.Text = "商品名称"
        '
        'txt_BranchCD_After
        '
        Me.txt_BranchCD_After.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt_BranchCD_After.Location = New System.Drawing.Point(102, 68)
        Me.txt_BranchCD_After.MaxLength = 2
        Me.txt_BranchCD_After.Name = "txt_BranchCD_After"
        Me.txt_BranchCD_After.Size = New System.Drawing.Size(33, 23)
        Me.txt_BranchCD_After.TabIndex = 50
        Me.txt_BranchCD_After.Text = "00"
        Me.txt_BranchCD_After.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lbl_bar_After
        '
        Me.lbl_bar_After.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_bar_After.Location = New System.Drawing.Point(86, 71)
        Me.lbl_bar_After.Name = "lbl_bar_After"
        Me.lbl_bar_After.Size = New System.Drawing.Size(15, 17)
        Me.lbl_bar_After.TabIndex = 17
        Me.lbl_bar_After.Text = "-"
        '
        'txt_SyohinCD_After
        '
        Me.txt_SyohinCD_After.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt_SyohinCD_After.Location = New System.Drawing.Point(18, 68)
        Me.txt_SyohinCD_After.MaxLength = 5
        Me.txt_SyohinCD_After.Name = "txt_SyohinCD_After"
        Me.txt_SyohinCD_After.Size = New System.Drawing.Size(67, 23)
        Me.txt_SyohinCD_After.TabIndex = 40
        Me.txt_SyohinCD_After.Text = "00000"
        Me.txt_SyohinCD_After.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lbl_Syohin_After
        '
        Me.lbl_Syohin_After.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Syohin_After.Location = New System.Drawing.Point(15, 37)
        Me.lbl_Syohin_After.Name = "lbl_Syohin_After"
        Me.lbl_Syohin_After.Size = New System.Drawing.Size(100, 17)
        Me.lbl_Syohin_After.TabIndex = 15
        Me.lbl_Syohin_After.Text = "商品コード"
        '
        'btn_F9
        '
        Me.btn_F9.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_F9.Location = New System.Drawing.Point(814, 536)
        Me.btn_F9.Name = "btn_F9"
        Me.btn_F9.Size = New System.Drawing.Size(64, 44)
        Me.btn_F9.TabIndex = 100
        Me.btn_F9.Text = "登録"
        Me.btn_F9.UseVisualStyleBackColor = True
        '
        'btn_F12
        '
        Me.btn_F12.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_F12.Location = New System.Drawing.Point(884, 536)
        Me.btn_F12.Name = "btn_F12"
        Me.btn_F12.Size = New System.Drawing.Size(64, 44)
        Me.btn_F12.TabIndex = 110
        Me.btn_F12.Text = "終了"
        Me.btn_F12.UseVisualStyleBackColor = True
        '
        'lbl_F9
        '
        Me.lbl_F9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_F9.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_F9.Location = New System.Drawing.Point(814, 516)
        Me.lbl_F9.Name = "lbl_F9"
        Me.lbl_F9.Size = New System.Drawing.Size(64, 17)
        Me.lbl_F9.TabIndex = 565
        Me.lbl_F9.Text = "F9"
        Me.lbl_F9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_F12
        '
        Me.lbl_F12.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_F12.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_F12.Location = New System.Drawing.Point(884, 516)
        Me.lbl_F12.Name = "lbl_F12"
        Me.lbl_F12.Size = New System.Drawing.Size(64, 17)
        Me.lbl_F12.TabIndex = 566
        Me.lbl_F12.Text = "F12"
        Me.lbl_F12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_F8
        '
        Me.lbl_F8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_F8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_F8.Location = New System.Drawing.Point(744, 516)
        Me.lbl_F8.Name = "lbl_F8"
        Me.lbl_F8.Size = New System.Drawing.Size(64, 17)
        Me.lbl_F8.TabIndex = 574
        Me.lbl_F8.Text = "F8"
        Me.lbl_F8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_F8
        '
        Me.btn_F8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_F8.Location = New System.Drawing.Point(744, 536)
        Me.btn_F8.Name = "btn_F8"
        Me.btn_F8.Size = New System.Drawing.Size(64, 44)
        Me.btn_F8.TabIndex = 120
        Me.btn_F8.TabStop = False
        Me.btn_F8.Text = "戻る"
        Me.btn_F8.UseVisualStyleBackColor = True
        '
        'lbl_SyohinName_B
        '
        Me.lbl_SyohinName_B.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_SyohinName_B.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_SyohinName_B.Location = New System.Drawing.Point(116, 100)
        Me.lbl_SyohinName_B.Name = "lbl_SyohinName_B"
        Me.lbl_SyohinName_B.Size = New System.Drawing.Size(279, 24)
        Me.lbl_SyohinName_B.TabIndex = 24
        Me.lbl_SyohinName_B.Text = "ＷＷＷＷＷＷＷＷＷＷＷＷ"
        Me.lbl_SyohinName_B.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 105)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 17)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "商品名称"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(242, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 17)
        Me.Label3.TabIndex = 23
        Me.Label3.Text = "単価"
        '
        'lbl_SyohinPrice_B
        '
        Me.lbl_SyohinPrice_B.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_SyohinPrice_B.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_SyohinPrice_B.Location = New System.Drawing.Point(301, 64)
        Me.lbl_SyohinPrice_B.Name = "lbl_SyohinPrice_B"
        Me.lbl_SyohinPrice_B.Size = New System.Drawing.Size(94, 24)
        Me.lbl_SyohinPrice_B.TabIndex = 23
        Me.lbl_SyohinPrice_B.Text = "\1,000,000"
        Me.lbl_SyohinPrice_B.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btn_SetSyohin
        '
        Me.btn_SetSyohin.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_SetSyohin.Location = New System.Drawing.Point(401, 100)
        Me.btn_SetSyohin.Name = "btn_SetSyohin"
        Me.btn_SetSyohin.Size = New System.Drawing.Size(111, 24)
        Me.btn_SetSyohin.TabIndex = 40
        Me.btn_SetSyohin.Text = "商品追加"
        Me.btn_SetSyohin.UseVisualStyleBackColor = True
        '
        'pnl_SShop
        '
        Me.pnl_SShop.Controls.Add(Me.txtEmployee)
        Me.pnl_SShop.Controls.Add(Me.Label1)
        Me.pnl_SShop.Controls.Add(Me.cboEmployee)
        Me.pnl_SShop.Controls.Add(Me.lbl_Week)
        Me.pnl_SShop.Controls.Add(Me.Label7)
        Me.pnl_SShop.Controls.Add(Me.Label6)
        Me.pnl_SShop.Controls.Add(Me.Mtxt_ChangeYMD)
        Me.pnl_SShop.Location = New System.Drawing.Point(8, 9)
        Me.pnl_SShop.Name = "pnl_SShop"
        Me.pnl_SShop.Size = New System.Drawing.Size(942, 42)
        Me.pnl_SShop.TabIndex = 0
        '
        'txtEmployee
        '
        Me.txtEmployee.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtEmployee.Location = New System.Drawing.Point(394, 11)
        Me.txtEmployee.MaxLength = 4
        Me.txtEmployee.Multiline = True
        Me.txtEmployee.Name = "txtEmployee"
        Me.txtEmployee.Size = New System.Drawing.Size(50, 24)
        Me.txtEmployee.TabIndex = 584
        Me.txtEmployee.Text = "000"
        Me.txtEmployee.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(290, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(98, 18)
        Me.Label1.TabIndex = 583
        Me.Label1.Text = "変更担当者"
        '
        'cboEmployee
        '
        Me.cboEmployee.ActiveBackColor = System.Drawing.Color.Aqua
        Me.cboEmployee.ActiveForeColor = System.Drawing.Color.Black
        Me.cboEmployee.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboEmployee.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cboEmployee.FormattingEnabled = True
        Me.cboEmployee.Items.AddRange(New Object() {"あり", "なし"})
        Me.cboEmployee.Location = New System.Drawing.Point(394, 11)
        Me.cboEmployee.Name = "cboEmployee"
        Me.cboEmployee.Size = New System.Drawing.Size(176, 24)
        Me.cboEmployee.TabIndex = 582
        Me.cboEmployee.TabStop = False
        Me.cboEmployee.Tag = "MstEmployee"
        '
        'lbl_Week
        '
        Me.lbl_Week.BackColor = System.Drawing.Color.Transparent
        Me.lbl_Week.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Week.Location = New System.Drawing.Point(236, 11)
        Me.lbl_Week.Name = "lbl_Week"
        Me.lbl_Week.Size = New System.Drawing.Size(19, 23)
        Me.lbl_Week.TabIndex = 580
        Me.lbl_Week.Text = "金"
        Me.lbl_Week.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.Location = New System.Drawing.Point(219, 12)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(55, 23)
        Me.Label7.TabIndex = 579
        Me.Label7.Text = "（　　）"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.Location = New System.Drawing.Point(4, 14)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(98, 18)
        Me.Label6.TabIndex = 577
        Me.Label6.Text = "切替年月日"
        '
        'Mtxt_ChangeYMD
        '
        Me.Mtxt_ChangeYMD.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Mtxt_ChangeYMD.Location = New System.Drawing.Point(108, 11)
        Me.Mtxt_ChangeYMD.Mask = "0000/00/00"
        Me.Mtxt_ChangeYMD.Name = "Mtxt_ChangeYMD"
        Me.Mtxt_ChangeYMD.Size = New System.Drawing.Size(104, 23)
        Me.Mtxt_ChangeYMD.TabIndex = 10
        Me.Mtxt_ChangeYMD.Text = "20100816"
        '
        'btn_Delete
        '
        Me.btn_Delete.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_Delete.Location = New System.Drawing.Point(12, 504)
        Me.btn_Delete.Name = "btn_Delete"
        Me.btn_Delete.Size = New System.Drawing.Size(75, 29)
        Me.btn_Delete.TabIndex = 579
        Me.btn_Delete.TabStop = False
        Me.btn_Delete.Text = "削除"
        Me.btn_Delete.UseVisualStyleBackColor = True
        '
        'FrmChangeSyohin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(962, 596)
        Me.ControlBox = False
        Me.Controls.Add(Me.btn_Delete)
        Me.Controls.Add(Me.pnl_SShop)
        Me.Controls.Add(Me.btn_SetSyohin)
        Me.Controls.Add(Me.lbl_SyohinPrice_B)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lbl_SyohinName_B)
        Me.Controls.Add(Me.lbl_F8)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btn_F8)
        Me.Controls.Add(Me.lbl_F12)
        Me.Controls.Add(Me.lbl_F9)
        Me.Controls.Add(Me.btn_F12)
        Me.Controls.Add(Me.btn_F9)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.pctArrow)
        Me.Controls.Add(Me.txt_BranchCD)
        Me.Controls.Add(Me.lbl_bar)
        Me.Controls.Add(Me.txt_SyohinCD)
        Me.Controls.Add(Me.lbl_Syohin)
        Me.Controls.Add(Me.dgv_FromSyohinList)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmChangeSyohin"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "一括商品切替機能"
        CType(Me.dgv_FromSyohinList, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctArrow, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnl_SShop.ResumeLayout(False)
        Me.pnl_SShop.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
