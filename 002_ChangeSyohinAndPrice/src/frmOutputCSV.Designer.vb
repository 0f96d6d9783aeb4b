<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmOutputCSV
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
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmOutputCSV))
        Me.btn_SetSyohin = New System.Windows.Forms.Button
        Me.lbl_SyohinName = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txt_BranchCD = New System.Windows.Forms.TextBox
        Me.lbl_bar = New System.Windows.Forms.Label
        Me.txt_SyohinCD = New System.Windows.Forms.TextBox
        Me.lbl_Syohin = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.lbl_ReportDetail = New System.Windows.Forms.Label
        Me.lbl_ReportTitle = New System.Windows.Forms.Label
        Me.lbl_ReportLine = New System.Windows.Forms.Label
        Me.pnl_Delivery = New System.Windows.Forms.Panel
        Me.dgv_DeliveryInfo = New System.Windows.Forms.DataGridView
        Me.col_Deli_ShopID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_Deli_DelCheck = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.col_Deli_CourseID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_Deli_CourseCD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_Deli_CourseName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.txt_DeliveryCD = New System.Windows.Forms.TextBox
        Me.lbl_DeliveryCD = New System.Windows.Forms.Label
        Me.btn_Deli_Delete = New System.Windows.Forms.Button
        Me.pnl_Kaiyaku = New System.Windows.Forms.Panel
        Me.Label4 = New System.Windows.Forms.Label
        Me.lbl_Line = New System.Windows.Forms.Label
        Me.rdo_Kaiyaku_OUT = New System.Windows.Forms.RadioButton
        Me.rdo_Kaiyaku_IN = New System.Windows.Forms.RadioButton
        Me.pbl_Contract = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.rdo_SpotSyohin = New System.Windows.Forms.RadioButton
        Me.rdo_NormalSyohin = New System.Windows.Forms.RadioButton
        Me.rdo_Course_Select = New System.Windows.Forms.RadioButton
        Me.rdo_Course_All = New System.Windows.Forms.RadioButton
        Me.lbl_F8 = New System.Windows.Forms.Label
        Me.btn_F8 = New System.Windows.Forms.Button
        Me.lbl_F12 = New System.Windows.Forms.Label
        Me.lbl_F9 = New System.Windows.Forms.Label
        Me.btn_F12 = New System.Windows.Forms.Button
        Me.btn_F9 = New System.Windows.Forms.Button
        Me.SaveFileDialog = New System.Windows.Forms.SaveFileDialog
        Me.dgv_FromSyohinList = New System.Windows.Forms.DataGridView
        Me.col_ChkDelete = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.col_SyohinID = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.col_SyohinCD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_BranchCD = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_SyohinName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.col_Price = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.pnl_MShop = New System.Windows.Forms.Panel
        Me.rdo_SelectShop = New System.Windows.Forms.RadioButton
        Me.rdo_AllShop = New System.Windows.Forms.RadioButton
        Me.txt_ShopCD = New System.Windows.Forms.TextBox
        Me.cbo_ShopName = New ObbeMex.SVCombo
        Me.lbl_ChangeYMD = New System.Windows.Forms.Label
        Me.lbl_Week_M = New System.Windows.Forms.Label
        Me.Mtxt_ChangeYMD_M = New System.Windows.Forms.MaskedTextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.pnl_SShop = New System.Windows.Forms.Panel
        Me.lbl_Week_S = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Mtxt_ChangeYMD_S = New System.Windows.Forms.MaskedTextBox
        Me.btn_Delete = New System.Windows.Forms.Button
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.rdo_NotChangeClient = New System.Windows.Forms.RadioButton
        Me.rdo_MultipleClient = New System.Windows.Forms.RadioButton
        Me.rdo_ChangeClient = New System.Windows.Forms.RadioButton
        Me.rdo_PriceClient = New System.Windows.Forms.RadioButton
        Me.lbl_SyohinPrice = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.pnl_Delivery.SuspendLayout()
        CType(Me.dgv_DeliveryInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl_Kaiyaku.SuspendLayout()
        Me.pbl_Contract.SuspendLayout()
        CType(Me.dgv_FromSyohinList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl_MShop.SuspendLayout()
        Me.pnl_SShop.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btn_SetSyohin
        '
        Me.btn_SetSyohin.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_SetSyohin.Location = New System.Drawing.Point(401, 212)
        Me.btn_SetSyohin.Name = "btn_SetSyohin"
        Me.btn_SetSyohin.Size = New System.Drawing.Size(111, 24)
        Me.btn_SetSyohin.TabIndex = 330
        Me.btn_SetSyohin.Text = "商品追加"
        Me.btn_SetSyohin.UseVisualStyleBackColor = True
        '
        'lbl_SyohinName
        '
        Me.lbl_SyohinName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_SyohinName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_SyohinName.Location = New System.Drawing.Point(116, 212)
        Me.lbl_SyohinName.Name = "lbl_SyohinName"
        Me.lbl_SyohinName.Size = New System.Drawing.Size(279, 24)
        Me.lbl_SyohinName.TabIndex = 588
        Me.lbl_SyohinName.Text = "ＷＷＷＷＷＷＷＷＷＷＷＷ"
        Me.lbl_SyohinName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 217)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 17)
        Me.Label2.TabIndex = 585
        Me.Label2.Text = "商品名称"
        '
        'txt_BranchCD
        '
        Me.txt_BranchCD.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt_BranchCD.Location = New System.Drawing.Point(200, 177)
        Me.txt_BranchCD.MaxLength = 2
        Me.txt_BranchCD.Name = "txt_BranchCD"
        Me.txt_BranchCD.Size = New System.Drawing.Size(33, 23)
        Me.txt_BranchCD.TabIndex = 320
        Me.txt_BranchCD.Text = "00"
        Me.txt_BranchCD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lbl_bar
        '
        Me.lbl_bar.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_bar.Location = New System.Drawing.Point(184, 180)
        Me.lbl_bar.Name = "lbl_bar"
        Me.lbl_bar.Size = New System.Drawing.Size(15, 17)
        Me.lbl_bar.TabIndex = 583
        Me.lbl_bar.Text = "-"
        '
        'txt_SyohinCD
        '
        Me.txt_SyohinCD.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt_SyohinCD.Location = New System.Drawing.Point(116, 177)
        Me.txt_SyohinCD.MaxLength = 5
        Me.txt_SyohinCD.Name = "txt_SyohinCD"
        Me.txt_SyohinCD.Size = New System.Drawing.Size(67, 23)
        Me.txt_SyohinCD.TabIndex = 310
        Me.txt_SyohinCD.Text = "00000"
        Me.txt_SyohinCD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lbl_Syohin
        '
        Me.lbl_Syohin.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Syohin.Location = New System.Drawing.Point(12, 180)
        Me.lbl_Syohin.Name = "lbl_Syohin"
        Me.lbl_Syohin.Size = New System.Drawing.Size(100, 17)
        Me.lbl_Syohin.TabIndex = 582
        Me.lbl_Syohin.Text = "商品コード"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lbl_ReportDetail)
        Me.GroupBox1.Controls.Add(Me.lbl_ReportTitle)
        Me.GroupBox1.Controls.Add(Me.lbl_ReportLine)
        Me.GroupBox1.Controls.Add(Me.pnl_Delivery)
        Me.GroupBox1.Controls.Add(Me.pnl_Kaiyaku)
        Me.GroupBox1.Controls.Add(Me.pbl_Contract)
        Me.GroupBox1.Controls.Add(Me.rdo_Course_Select)
        Me.GroupBox1.Controls.Add(Me.rdo_Course_All)
        Me.GroupBox1.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(518, 57)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(430, 441)
        Me.GroupBox1.TabIndex = 400
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "条件選択"
        '
        'lbl_ReportDetail
        '
        Me.lbl_ReportDetail.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_ReportDetail.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lbl_ReportDetail.Location = New System.Drawing.Point(22, 311)
        Me.lbl_ReportDetail.Name = "lbl_ReportDetail"
        Me.lbl_ReportDetail.Size = New System.Drawing.Size(386, 111)
        Me.lbl_ReportDetail.TabIndex = 703
        '
        'lbl_ReportTitle
        '
        Me.lbl_ReportTitle.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_ReportTitle.ForeColor = System.Drawing.Color.SteelBlue
        Me.lbl_ReportTitle.Location = New System.Drawing.Point(22, 279)
        Me.lbl_ReportTitle.Name = "lbl_ReportTitle"
        Me.lbl_ReportTitle.Size = New System.Drawing.Size(356, 22)
        Me.lbl_ReportTitle.TabIndex = 702
        '
        'lbl_ReportLine
        '
        Me.lbl_ReportLine.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_ReportLine.Location = New System.Drawing.Point(6, 269)
        Me.lbl_ReportLine.Name = "lbl_ReportLine"
        Me.lbl_ReportLine.Size = New System.Drawing.Size(418, 166)
        Me.lbl_ReportLine.TabIndex = 701
        '
        'pnl_Delivery
        '
        Me.pnl_Delivery.Controls.Add(Me.dgv_DeliveryInfo)
        Me.pnl_Delivery.Controls.Add(Me.txt_DeliveryCD)
        Me.pnl_Delivery.Controls.Add(Me.lbl_DeliveryCD)
        Me.pnl_Delivery.Controls.Add(Me.btn_Deli_Delete)
        Me.pnl_Delivery.Location = New System.Drawing.Point(6, 69)
        Me.pnl_Delivery.Name = "pnl_Delivery"
        Me.pnl_Delivery.Size = New System.Drawing.Size(418, 185)
        Me.pnl_Delivery.TabIndex = 500
        '
        'dgv_DeliveryInfo
        '
        Me.dgv_DeliveryInfo.AllowUserToAddRows = False
        Me.dgv_DeliveryInfo.AllowUserToDeleteRows = False
        Me.dgv_DeliveryInfo.AllowUserToResizeRows = False
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle5.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv_DeliveryInfo.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle5
        Me.dgv_DeliveryInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_DeliveryInfo.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.col_Deli_ShopID, Me.col_Deli_DelCheck, Me.col_Deli_CourseID, Me.col_Deli_CourseCD, Me.col_Deli_CourseName})
        Me.dgv_DeliveryInfo.Location = New System.Drawing.Point(16, 32)
        Me.dgv_DeliveryInfo.Name = "dgv_DeliveryInfo"
        Me.dgv_DeliveryInfo.RowHeadersVisible = False
        DataGridViewCellStyle6.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.dgv_DeliveryInfo.RowsDefaultCellStyle = DataGridViewCellStyle6
        Me.dgv_DeliveryInfo.RowTemplate.Height = 26
        Me.dgv_DeliveryInfo.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_DeliveryInfo.Size = New System.Drawing.Size(356, 120)
        Me.dgv_DeliveryInfo.TabIndex = 2
        '
        'col_Deli_ShopID
        '
        Me.col_Deli_ShopID.Frozen = True
        Me.col_Deli_ShopID.HeaderText = "店舗ID"
        Me.col_Deli_ShopID.Name = "col_Deli_ShopID"
        Me.col_Deli_ShopID.ReadOnly = True
        Me.col_Deli_ShopID.Visible = False
        '
        'col_Deli_DelCheck
        '
        Me.col_Deli_DelCheck.Frozen = True
        Me.col_Deli_DelCheck.HeaderText = ""
        Me.col_Deli_DelCheck.Name = "col_Deli_DelCheck"
        Me.col_Deli_DelCheck.Width = 30
        '
        'col_Deli_CourseID
        '
        Me.col_Deli_CourseID.Frozen = True
        Me.col_Deli_CourseID.HeaderText = "配達コースID"
        Me.col_Deli_CourseID.Name = "col_Deli_CourseID"
        Me.col_Deli_CourseID.ReadOnly = True
        Me.col_Deli_CourseID.Visible = False
        '
        'col_Deli_CourseCD
        '
        Me.col_Deli_CourseCD.Frozen = True
        Me.col_Deli_CourseCD.HeaderText = "ｺｰｽｺｰﾄﾞ"
        Me.col_Deli_CourseCD.Name = "col_Deli_CourseCD"
        Me.col_Deli_CourseCD.ReadOnly = True
        '
        'col_Deli_CourseName
        '
        Me.col_Deli_CourseName.Frozen = True
        Me.col_Deli_CourseName.HeaderText = "配達コース名称"
        Me.col_Deli_CourseName.Name = "col_Deli_CourseName"
        Me.col_Deli_CourseName.ReadOnly = True
        Me.col_Deli_CourseName.Width = 200
        '
        'txt_DeliveryCD
        '
        Me.txt_DeliveryCD.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt_DeliveryCD.Location = New System.Drawing.Point(157, 3)
        Me.txt_DeliveryCD.MaxLength = 4
        Me.txt_DeliveryCD.Name = "txt_DeliveryCD"
        Me.txt_DeliveryCD.Size = New System.Drawing.Size(100, 23)
        Me.txt_DeliveryCD.TabIndex = 510
        '
        'lbl_DeliveryCD
        '
        Me.lbl_DeliveryCD.AutoSize = True
        Me.lbl_DeliveryCD.Location = New System.Drawing.Point(31, 6)
        Me.lbl_DeliveryCD.Name = "lbl_DeliveryCD"
        Me.lbl_DeliveryCD.Size = New System.Drawing.Size(120, 16)
        Me.lbl_DeliveryCD.TabIndex = 4
        Me.lbl_DeliveryCD.Text = "配達コースコード"
        '
        'btn_Deli_Delete
        '
        Me.btn_Deli_Delete.Location = New System.Drawing.Point(16, 153)
        Me.btn_Deli_Delete.Name = "btn_Deli_Delete"
        Me.btn_Deli_Delete.Size = New System.Drawing.Size(75, 29)
        Me.btn_Deli_Delete.TabIndex = 5
        Me.btn_Deli_Delete.TabStop = False
        Me.btn_Deli_Delete.Text = "削除"
        Me.btn_Deli_Delete.UseVisualStyleBackColor = True
        '
        'pnl_Kaiyaku
        '
        Me.pnl_Kaiyaku.Controls.Add(Me.Label4)
        Me.pnl_Kaiyaku.Controls.Add(Me.lbl_Line)
        Me.pnl_Kaiyaku.Controls.Add(Me.rdo_Kaiyaku_OUT)
        Me.pnl_Kaiyaku.Controls.Add(Me.rdo_Kaiyaku_IN)
        Me.pnl_Kaiyaku.Enabled = False
        Me.pnl_Kaiyaku.Location = New System.Drawing.Point(301, 385)
        Me.pnl_Kaiyaku.Name = "pnl_Kaiyaku"
        Me.pnl_Kaiyaku.Size = New System.Drawing.Size(123, 50)
        Me.pnl_Kaiyaku.TabIndex = 700
        Me.pnl_Kaiyaku.Visible = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(13, 26)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(110, 16)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "顧客成約状態"
        '
        'lbl_Line
        '
        Me.lbl_Line.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_Line.Location = New System.Drawing.Point(14, 17)
        Me.lbl_Line.Name = "lbl_Line"
        Me.lbl_Line.Size = New System.Drawing.Size(373, 5)
        Me.lbl_Line.TabIndex = 2
        '
        'rdo_Kaiyaku_OUT
        '
        Me.rdo_Kaiyaku_OUT.Appearance = System.Windows.Forms.Appearance.Button
        Me.rdo_Kaiyaku_OUT.Location = New System.Drawing.Point(207, 48)
        Me.rdo_Kaiyaku_OUT.Name = "rdo_Kaiyaku_OUT"
        Me.rdo_Kaiyaku_OUT.Size = New System.Drawing.Size(180, 40)
        Me.rdo_Kaiyaku_OUT.TabIndex = 720
        Me.rdo_Kaiyaku_OUT.Text = "解約者を含まない"
        Me.rdo_Kaiyaku_OUT.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rdo_Kaiyaku_OUT.UseVisualStyleBackColor = True
        '
        'rdo_Kaiyaku_IN
        '
        Me.rdo_Kaiyaku_IN.Appearance = System.Windows.Forms.Appearance.Button
        Me.rdo_Kaiyaku_IN.Location = New System.Drawing.Point(14, 48)
        Me.rdo_Kaiyaku_IN.Name = "rdo_Kaiyaku_IN"
        Me.rdo_Kaiyaku_IN.Size = New System.Drawing.Size(180, 40)
        Me.rdo_Kaiyaku_IN.TabIndex = 710
        Me.rdo_Kaiyaku_IN.Text = "解約者を含む"
        Me.rdo_Kaiyaku_IN.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rdo_Kaiyaku_IN.UseVisualStyleBackColor = True
        '
        'pbl_Contract
        '
        Me.pbl_Contract.Controls.Add(Me.Label1)
        Me.pbl_Contract.Controls.Add(Me.rdo_SpotSyohin)
        Me.pbl_Contract.Controls.Add(Me.rdo_NormalSyohin)
        Me.pbl_Contract.Enabled = False
        Me.pbl_Contract.Location = New System.Drawing.Point(301, 353)
        Me.pbl_Contract.Name = "pbl_Contract"
        Me.pbl_Contract.Size = New System.Drawing.Size(123, 26)
        Me.pbl_Contract.TabIndex = 600
        Me.pbl_Contract.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "対象契約形態"
        '
        'rdo_SpotSyohin
        '
        Me.rdo_SpotSyohin.Appearance = System.Windows.Forms.Appearance.Button
        Me.rdo_SpotSyohin.Location = New System.Drawing.Point(207, 29)
        Me.rdo_SpotSyohin.Name = "rdo_SpotSyohin"
        Me.rdo_SpotSyohin.Size = New System.Drawing.Size(180, 40)
        Me.rdo_SpotSyohin.TabIndex = 620
        Me.rdo_SpotSyohin.Text = "スポット配達商品"
        Me.rdo_SpotSyohin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rdo_SpotSyohin.UseVisualStyleBackColor = True
        '
        'rdo_NormalSyohin
        '
        Me.rdo_NormalSyohin.Appearance = System.Windows.Forms.Appearance.Button
        Me.rdo_NormalSyohin.Location = New System.Drawing.Point(14, 29)
        Me.rdo_NormalSyohin.Name = "rdo_NormalSyohin"
        Me.rdo_NormalSyohin.Size = New System.Drawing.Size(180, 40)
        Me.rdo_NormalSyohin.TabIndex = 610
        Me.rdo_NormalSyohin.Text = "定期配達商品"
        Me.rdo_NormalSyohin.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rdo_NormalSyohin.UseVisualStyleBackColor = True
        '
        'rdo_Course_Select
        '
        Me.rdo_Course_Select.AutoSize = True
        Me.rdo_Course_Select.Location = New System.Drawing.Point(20, 48)
        Me.rdo_Course_Select.Name = "rdo_Course_Select"
        Me.rdo_Course_Select.Size = New System.Drawing.Size(133, 20)
        Me.rdo_Course_Select.TabIndex = 420
        Me.rdo_Course_Select.Text = "配達コース指定"
        Me.rdo_Course_Select.UseVisualStyleBackColor = True
        '
        'rdo_Course_All
        '
        Me.rdo_Course_All.AutoSize = True
        Me.rdo_Course_All.Location = New System.Drawing.Point(20, 22)
        Me.rdo_Course_All.Name = "rdo_Course_All"
        Me.rdo_Course_All.Size = New System.Drawing.Size(116, 20)
        Me.rdo_Course_All.TabIndex = 410
        Me.rdo_Course_All.Text = "全コース指定"
        Me.rdo_Course_All.UseVisualStyleBackColor = True
        '
        'lbl_F8
        '
        Me.lbl_F8.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_F8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_F8.Location = New System.Drawing.Point(744, 516)
        Me.lbl_F8.Name = "lbl_F8"
        Me.lbl_F8.Size = New System.Drawing.Size(64, 17)
        Me.lbl_F8.TabIndex = 597
        Me.lbl_F8.Text = "F8"
        Me.lbl_F8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_F8
        '
        Me.btn_F8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_F8.Location = New System.Drawing.Point(744, 536)
        Me.btn_F8.Name = "btn_F8"
        Me.btn_F8.Size = New System.Drawing.Size(64, 44)
        Me.btn_F8.TabIndex = 1100
        Me.btn_F8.Text = "戻る"
        Me.btn_F8.UseVisualStyleBackColor = True
        '
        'lbl_F12
        '
        Me.lbl_F12.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_F12.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_F12.Location = New System.Drawing.Point(884, 516)
        Me.lbl_F12.Name = "lbl_F12"
        Me.lbl_F12.Size = New System.Drawing.Size(64, 17)
        Me.lbl_F12.TabIndex = 595
        Me.lbl_F12.Text = "F12"
        Me.lbl_F12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_F9
        '
        Me.lbl_F9.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_F9.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_F9.Location = New System.Drawing.Point(814, 516)
        Me.lbl_F9.Name = "lbl_F9"
        Me.lbl_F9.Size = New System.Drawing.Size(64, 17)
        Me.lbl_F9.TabIndex = 593
        Me.lbl_F9.Text = "F9"
        Me.lbl_F9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btn_F12
        '
        Me.btn_F12.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_F12.Location = New System.Drawing.Point(884, 536)
        Me.btn_F12.Name = "btn_F12"
        Me.btn_F12.Size = New System.Drawing.Size(64, 44)
        Me.btn_F12.TabIndex = 1200
        Me.btn_F12.Text = "終了"
        Me.btn_F12.UseVisualStyleBackColor = True
        '
        'btn_F9
        '
        Me.btn_F9.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_F9.Location = New System.Drawing.Point(814, 536)
        Me.btn_F9.Name = "btn_F9"
        Me.btn_F9.Size = New System.Drawing.Size(64, 44)
        Me.btn_F9.TabIndex = 1000
        Me.btn_F9.Text = "ﾌﾟﾚﾋﾞｭ"
        Me.btn_F9.UseVisualStyleBackColor = True
        '
        'dgv_FromSyohinList
        '
        Me.dgv_FromSyohinList.AllowUserToAddRows = False
        Me.dgv_FromSyohinList.AllowUserToDeleteRows = False
        Me.dgv_FromSyohinList.AllowUserToResizeRows = False
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.dgv_FromSyohinList.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.dgv_FromSyohinList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv_FromSyohinList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.col_ChkDelete, Me.col_SyohinID, Me.col_SyohinCD, Me.col_BranchCD, Me.col_SyohinName, Me.col_Price})
        Me.dgv_FromSyohinList.Location = New System.Drawing.Point(12, 242)
        Me.dgv_FromSyohinList.Name = "dgv_FromSyohinList"
        Me.dgv_FromSyohinList.RowHeadersVisible = False
        DataGridViewCellStyle8.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.dgv_FromSyohinList.RowsDefaultCellStyle = DataGridViewCellStyle8
        Me.dgv_FromSyohinList.RowTemplate.Height = 26
        Me.dgv_FromSyohinList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgv_FromSyohinList.Size = New System.Drawing.Size(500, 256)
        Me.dgv_FromSyohinList.TabIndex = 598
        Me.dgv_FromSyohinList.TabStop = False
        '
        'col_ChkDelete
        '
        Me.col_ChkDelete.Frozen = True
        Me.col_ChkDelete.HeaderText = ""
        Me.col_ChkDelete.Name = "col_ChkDelete"
        Me.col_ChkDelete.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.col_ChkDelete.Width = 30
        '
        'col_SyohinID
        '
        Me.col_SyohinID.HeaderText = "商品ID"
        Me.col_SyohinID.Name = "col_SyohinID"
        Me.col_SyohinID.Visible = False
        '
        'col_SyohinCD
        '
        Me.col_SyohinCD.Frozen = True
        Me.col_SyohinCD.HeaderText = "商品コード"
        Me.col_SyohinCD.Name = "col_SyohinCD"
        Me.col_SyohinCD.ReadOnly = True
        Me.col_SyohinCD.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.col_SyohinCD.Width = 125
        '
        'col_BranchCD
        '
        Me.col_BranchCD.Frozen = True
        Me.col_BranchCD.HeaderText = ""
        Me.col_BranchCD.Name = "col_BranchCD"
        Me.col_BranchCD.ReadOnly = True
        Me.col_BranchCD.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.col_BranchCD.Width = 40
        '
        'col_SyohinName
        '
        Me.col_SyohinName.HeaderText = "商品名称"
        Me.col_SyohinName.Name = "col_SyohinName"
        Me.col_SyohinName.ReadOnly = True
        Me.col_SyohinName.Width = 200
        '
        'col_Price
        '
        Me.col_Price.HeaderText = "単価"
        Me.col_Price.Name = "col_Price"
        Me.col_Price.ReadOnly = True
        Me.col_Price.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.col_Price.Visible = False
        Me.col_Price.Width = 80
        '
        'pnl_MShop
        '
        Me.pnl_MShop.Controls.Add(Me.rdo_SelectShop)
        Me.pnl_MShop.Controls.Add(Me.rdo_AllShop)
        Me.pnl_MShop.Controls.Add(Me.txt_ShopCD)
        Me.pnl_MShop.Controls.Add(Me.cbo_ShopName)
        Me.pnl_MShop.Controls.Add(Me.lbl_ChangeYMD)
        Me.pnl_MShop.Controls.Add(Me.lbl_Week_M)
        Me.pnl_MShop.Controls.Add(Me.Mtxt_ChangeYMD_M)
        Me.pnl_MShop.Controls.Add(Me.Label5)
        Me.pnl_MShop.Location = New System.Drawing.Point(0, 9)
        Me.pnl_MShop.Name = "pnl_MShop"
        Me.pnl_MShop.Size = New System.Drawing.Size(911, 42)
        Me.pnl_MShop.TabIndex = 100
        Me.pnl_MShop.Visible = False
        '
        'rdo_SelectShop
        '
        Me.rdo_SelectShop.AutoSize = True
        Me.rdo_SelectShop.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_SelectShop.Location = New System.Drawing.Point(116, 12)
        Me.rdo_SelectShop.Name = "rdo_SelectShop"
        Me.rdo_SelectShop.Size = New System.Drawing.Size(94, 20)
        Me.rdo_SelectShop.TabIndex = 106
        Me.rdo_SelectShop.Text = "店舗選択"
        Me.rdo_SelectShop.UseVisualStyleBackColor = True
        '
        'rdo_AllShop
        '
        Me.rdo_AllShop.AutoSize = True
        Me.rdo_AllShop.Checked = True
        Me.rdo_AllShop.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_AllShop.Location = New System.Drawing.Point(15, 12)
        Me.rdo_AllShop.Name = "rdo_AllShop"
        Me.rdo_AllShop.Size = New System.Drawing.Size(94, 20)
        Me.rdo_AllShop.TabIndex = 105
        Me.rdo_AllShop.TabStop = True
        Me.rdo_AllShop.Text = "全店選択"
        Me.rdo_AllShop.UseVisualStyleBackColor = True
        '
        'txt_ShopCD
        '
        Me.txt_ShopCD.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txt_ShopCD.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.txt_ShopCD.Location = New System.Drawing.Point(216, 10)
        Me.txt_ShopCD.MaxLength = 3
        Me.txt_ShopCD.Multiline = True
        Me.txt_ShopCD.Name = "txt_ShopCD"
        Me.txt_ShopCD.Size = New System.Drawing.Size(42, 24)
        Me.txt_ShopCD.TabIndex = 110
        Me.txt_ShopCD.Text = "001"
        Me.txt_ShopCD.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'cbo_ShopName
        '
        Me.cbo_ShopName.ActiveBackColor = System.Drawing.Color.Aqua
        Me.cbo_ShopName.ActiveForeColor = System.Drawing.Color.Black
        Me.cbo_ShopName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbo_ShopName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cbo_ShopName.FormattingEnabled = True
        Me.cbo_ShopName.Items.AddRange(New Object() {"あり", "なし"})
        Me.cbo_ShopName.Location = New System.Drawing.Point(216, 10)
        Me.cbo_ShopName.Name = "cbo_ShopName"
        Me.cbo_ShopName.Size = New System.Drawing.Size(302, 24)
        Me.cbo_ShopName.TabIndex = 586
        Me.cbo_ShopName.TabStop = False
        Me.cbo_ShopName.Tag = "MstEmployee"
        '
        'lbl_ChangeYMD
        '
        Me.lbl_ChangeYMD.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_ChangeYMD.Location = New System.Drawing.Point(535, 14)
        Me.lbl_ChangeYMD.Name = "lbl_ChangeYMD"
        Me.lbl_ChangeYMD.Size = New System.Drawing.Size(98, 18)
        Me.lbl_ChangeYMD.TabIndex = 1
        Me.lbl_ChangeYMD.Text = "基準年月日"
        '
        'lbl_Week_M
        '
        Me.lbl_Week_M.BackColor = System.Drawing.Color.Transparent
        Me.lbl_Week_M.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Week_M.Location = New System.Drawing.Point(767, 11)
        Me.lbl_Week_M.Name = "lbl_Week_M"
        Me.lbl_Week_M.Size = New System.Drawing.Size(19, 23)
        Me.lbl_Week_M.TabIndex = 576
        Me.lbl_Week_M.Text = "金"
        Me.lbl_Week_M.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Mtxt_ChangeYMD_M
        '
        Me.Mtxt_ChangeYMD_M.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Mtxt_ChangeYMD_M.Location = New System.Drawing.Point(639, 11)
        Me.Mtxt_ChangeYMD_M.Mask = "0000/00/00"
        Me.Mtxt_ChangeYMD_M.Name = "Mtxt_ChangeYMD_M"
        Me.Mtxt_ChangeYMD_M.Size = New System.Drawing.Size(104, 23)
        Me.Mtxt_ChangeYMD_M.TabIndex = 120
        Me.Mtxt_ChangeYMD_M.Text = "20100816"
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.Location = New System.Drawing.Point(750, 12)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(55, 23)
        Me.Label5.TabIndex = 575
        Me.Label5.Text = "（　　）"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnl_SShop
        '
        Me.pnl_SShop.Controls.Add(Me.lbl_Week_S)
        Me.pnl_SShop.Controls.Add(Me.Label7)
        Me.pnl_SShop.Controls.Add(Me.Label6)
        Me.pnl_SShop.Controls.Add(Me.Mtxt_ChangeYMD_S)
        Me.pnl_SShop.Location = New System.Drawing.Point(8, 9)
        Me.pnl_SShop.Name = "pnl_SShop"
        Me.pnl_SShop.Size = New System.Drawing.Size(292, 42)
        Me.pnl_SShop.TabIndex = 100
        '
        'lbl_Week_S
        '
        Me.lbl_Week_S.BackColor = System.Drawing.Color.Transparent
        Me.lbl_Week_S.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_Week_S.Location = New System.Drawing.Point(236, 11)
        Me.lbl_Week_S.Name = "lbl_Week_S"
        Me.lbl_Week_S.Size = New System.Drawing.Size(19, 23)
        Me.lbl_Week_S.TabIndex = 580
        Me.lbl_Week_S.Text = "金"
        Me.lbl_Week_S.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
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
        Me.Label6.Text = "基準年月日"
        '
        'Mtxt_ChangeYMD_S
        '
        Me.Mtxt_ChangeYMD_S.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Mtxt_ChangeYMD_S.Location = New System.Drawing.Point(108, 11)
        Me.Mtxt_ChangeYMD_S.Mask = "0000/00/00"
        Me.Mtxt_ChangeYMD_S.Name = "Mtxt_ChangeYMD_S"
        Me.Mtxt_ChangeYMD_S.Size = New System.Drawing.Size(104, 23)
        Me.Mtxt_ChangeYMD_S.TabIndex = 110
        Me.Mtxt_ChangeYMD_S.Text = "20100816"
        '
        'btn_Delete
        '
        Me.btn_Delete.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btn_Delete.Location = New System.Drawing.Point(12, 504)
        Me.btn_Delete.Name = "btn_Delete"
        Me.btn_Delete.Size = New System.Drawing.Size(75, 29)
        Me.btn_Delete.TabIndex = 600
        Me.btn_Delete.TabStop = False
        Me.btn_Delete.Text = "削除"
        Me.btn_Delete.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.rdo_NotChangeClient)
        Me.Panel1.Controls.Add(Me.rdo_MultipleClient)
        Me.Panel1.Controls.Add(Me.rdo_ChangeClient)
        Me.Panel1.Controls.Add(Me.rdo_PriceClient)
        Me.Panel1.Location = New System.Drawing.Point(8, 57)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(504, 111)
        Me.Panel1.TabIndex = 200
        '
        'rdo_NotChangeClient
        '
        Me.rdo_NotChangeClient.Appearance = System.Windows.Forms.Appearance.Button
        Me.rdo_NotChangeClient.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_NotChangeClient.Location = New System.Drawing.Point(256, 60)
        Me.rdo_NotChangeClient.Name = "rdo_NotChangeClient"
        Me.rdo_NotChangeClient.Size = New System.Drawing.Size(243, 44)
        Me.rdo_NotChangeClient.TabIndex = 240
        Me.rdo_NotChangeClient.Text = "変更対象外顧客契約リスト"
        Me.rdo_NotChangeClient.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rdo_NotChangeClient.UseVisualStyleBackColor = True
        '
        'rdo_MultipleClient
        '
        Me.rdo_MultipleClient.Appearance = System.Windows.Forms.Appearance.Button
        Me.rdo_MultipleClient.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_MultipleClient.Location = New System.Drawing.Point(256, 10)
        Me.rdo_MultipleClient.Name = "rdo_MultipleClient"
        Me.rdo_MultipleClient.Size = New System.Drawing.Size(243, 44)
        Me.rdo_MultipleClient.TabIndex = 220
        Me.rdo_MultipleClient.Text = "対象商品が複数あり対象商品を複数契約している顧客リスト"
        Me.rdo_MultipleClient.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rdo_MultipleClient.UseVisualStyleBackColor = True
        '
        'rdo_ChangeClient
        '
        Me.rdo_ChangeClient.Appearance = System.Windows.Forms.Appearance.Button
        Me.rdo_ChangeClient.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_ChangeClient.Location = New System.Drawing.Point(7, 62)
        Me.rdo_ChangeClient.Name = "rdo_ChangeClient"
        Me.rdo_ChangeClient.Size = New System.Drawing.Size(243, 43)
        Me.rdo_ChangeClient.TabIndex = 230
        Me.rdo_ChangeClient.Text = "対象商品を基準年月日以降に変更している顧客リスト"
        Me.rdo_ChangeClient.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rdo_ChangeClient.UseVisualStyleBackColor = True
        '
        'rdo_PriceClient
        '
        Me.rdo_PriceClient.Appearance = System.Windows.Forms.Appearance.Button
        Me.rdo_PriceClient.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.rdo_PriceClient.Location = New System.Drawing.Point(7, 10)
        Me.rdo_PriceClient.Name = "rdo_PriceClient"
        Me.rdo_PriceClient.Size = New System.Drawing.Size(243, 44)
        Me.rdo_PriceClient.TabIndex = 210
        Me.rdo_PriceClient.Text = "対象商品契約顧客リスト"
        Me.rdo_PriceClient.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.rdo_PriceClient.UseVisualStyleBackColor = True
        '
        'lbl_SyohinPrice
        '
        Me.lbl_SyohinPrice.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbl_SyohinPrice.Enabled = False
        Me.lbl_SyohinPrice.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lbl_SyohinPrice.Location = New System.Drawing.Point(301, 176)
        Me.lbl_SyohinPrice.Name = "lbl_SyohinPrice"
        Me.lbl_SyohinPrice.Size = New System.Drawing.Size(94, 24)
        Me.lbl_SyohinPrice.TabIndex = 603
        Me.lbl_SyohinPrice.Text = "\1,000,000"
        Me.lbl_SyohinPrice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lbl_SyohinPrice.Visible = False
        '
        'Label3
        '
        Me.Label3.Enabled = False
        Me.Label3.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label3.Location = New System.Drawing.Point(247, 180)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 17)
        Me.Label3.TabIndex = 602
        Me.Label3.Text = "単価"
        Me.Label3.Visible = False
        '
        'frmOutputCSV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(962, 596)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbl_SyohinPrice)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btn_Delete)
        Me.Controls.Add(Me.pnl_SShop)
        Me.Controls.Add(Me.dgv_FromSyohinList)
        Me.Controls.Add(Me.lbl_F8)
        Me.Controls.Add(Me.btn_F8)
        Me.Controls.Add(Me.lbl_F12)
        Me.Controls.Add(Me.lbl_F9)
        Me.Controls.Add(Me.btn_F12)
        Me.Controls.Add(Me.btn_F9)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btn_SetSyohin)
        Me.Controls.Add(Me.lbl_SyohinName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txt_BranchCD)
        Me.Controls.Add(Me.lbl_bar)
        Me.Controls.Add(Me.txt_SyohinCD)
        Me.Controls.Add(Me.lbl_Syohin)
        Me.Controls.Add(Me.pnl_MShop)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOutputCSV"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "帳票出力"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnl_Delivery.ResumeLayout(False)
        Me.pnl_Delivery.PerformLayout()
        CType(Me.dgv_DeliveryInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl_Kaiyaku.ResumeLayout(False)
        Me.pnl_Kaiyaku.PerformLayout()
        Me.pbl_Contract.ResumeLayout(False)
        Me.pbl_Contract.PerformLayout()
        CType(Me.dgv_FromSyohinList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl_MShop.ResumeLayout(False)
        Me.pnl_MShop.PerformLayout()
        Me.pnl_SShop.ResumeLayout(False)
        Me.pnl_SShop.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btn_SetSyohin As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txt_BranchCD As System.Windows.Forms.TextBox
    Friend WithEvents lbl_bar As System.Windows.Forms.Label
    Friend WithEvents txt_SyohinCD As System.Windows.Forms.TextBox
    Friend WithEvents lbl_Syohin As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lbl_F8 As System.Windows.Forms.Label
    Friend WithEvents btn_F8 As System.Windows.Forms.Button
    Friend WithEvents lbl_F12 As System.Windows.Forms.Label
    Friend WithEvents lbl_F9 As System.Windows.Forms.Label
    Friend WithEvents btn_F12 As System.Windows.Forms.Button
    Friend WithEvents btn_F9 As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents dgv_FromSyohinList As System.Windows.Forms.DataGridView
    Friend WithEvents pnl_MShop As System.Windows.Forms.Panel
    Friend WithEvents pnl_SShop As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lbl_Week_S As System.Windows.Forms.Label
    Friend WithEvents Mtxt_ChangeYMD_S As System.Windows.Forms.MaskedTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txt_ShopCD As System.Windows.Forms.TextBox
    Friend WithEvents lbl_ChangeYMD As System.Windows.Forms.Label
    Friend WithEvents lbl_Week_M As System.Windows.Forms.Label
    Friend WithEvents Mtxt_ChangeYMD_M As System.Windows.Forms.MaskedTextBox
    Friend WithEvents btn_Delete As System.Windows.Forms.Button
    Friend WithEvents rdo_Course_Select As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_Course_All As System.Windows.Forms.RadioButton
    Friend WithEvents dgv_DeliveryInfo As System.Windows.Forms.DataGridView
    Friend WithEvents lbl_DeliveryCD As System.Windows.Forms.Label
    Friend WithEvents txt_DeliveryCD As System.Windows.Forms.TextBox
    Friend WithEvents col_Deli_ShopID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_Deli_DelCheck As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents col_Deli_CourseID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_Deli_CourseCD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_Deli_CourseName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btn_Deli_Delete As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rdo_MultipleClient As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_ChangeClient As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_PriceClient As System.Windows.Forms.RadioButton
    Friend WithEvents pnl_Kaiyaku As System.Windows.Forms.Panel
    Friend WithEvents pbl_Contract As System.Windows.Forms.Panel
    Friend WithEvents rdo_SpotSyohin As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_NormalSyohin As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_Kaiyaku_OUT As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_Kaiyaku_IN As System.Windows.Forms.RadioButton
    Friend WithEvents lbl_Line As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pnl_Delivery As System.Windows.Forms.Panel
    Friend WithEvents lbl_SyohinPrice As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lbl_SyohinName As System.Windows.Forms.Label
    Friend WithEvents cbo_ShopName As ObbeMex.SVCombo
    Friend WithEvents lbl_ReportLine As System.Windows.Forms.Label
    Friend WithEvents lbl_ReportDetail As System.Windows.Forms.Label
    Friend WithEvents lbl_ReportTitle As System.Windows.Forms.Label
    Friend WithEvents rdo_SelectShop As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_AllShop As System.Windows.Forms.RadioButton
    Friend WithEvents rdo_NotChangeClient As System.Windows.Forms.RadioButton
    Friend WithEvents col_ChkDelete As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents col_SyohinID As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents col_SyohinCD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_BranchCD As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_SyohinName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents col_Price As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
