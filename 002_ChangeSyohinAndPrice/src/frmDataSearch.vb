' Search dialog that lists rows from either a product master or a delivery course master in one
' grid and hands the user's choice back to the caller through DialogResult. The value of
' pstrTableName decides which column names, headers, widths, formats and hidden columns
' PS_Case_DataGridHeaderTitleSet applies. In multi-select mode a check column is added in front of
' the data columns. PS_KeyDownEvent maps function keys to the F3 criteria search, the F4
' clear-and-list, the F1/F2 and arrow row moves, the F5/F6 check-all actions, F9 confirm and F12
' leave. Both search paths remove the check column before re-querying, so it must exist whenever
' pblnMultiSelect is True.
Partial Public Class frmDataSearch
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Result grid shared by every method here; the column lookups below by name need the bound
    ''' source to supply exactly the column names held in the constants.
    ''' </summary>
    Friend WithEvents dtgDaityo As System.Windows.Forms.DataGridView
    ''' <summary>
    ''' The function-key handlers move focus to these buttons, and PS_F3, PS_F4 and the F9 branch
    ''' check their Enabled state, so disabling a button also disables its key.
    ''' </summary>
    Protected WithEvents btnF12 As ObbeMex.SVButton
    Protected WithEvents btnF9 As ObbeMex.SVButton
    Protected WithEvents btnF4 As ObbeMex.SVButton
    Protected WithEvents btnF3 As ObbeMex.SVButton
    Protected WithEvents btnF2 As ObbeMex.SVButton
    Protected WithEvents btnF1 As ObbeMex.SVButton
    ''' <summary>
    ''' The search combos also decide arrow-key handling: while any of them has focus,
    ''' PS_KeyDownEvent leaves Up and Down to the combo instead of moving the grid row.
    ''' </summary>
    Friend WithEvents cboSBunruiName As ObbeMex.SVCombo
    Friend WithEvents cboSupplierName As ObbeMex.SVCombo
    Friend WithEvents cboAssortName As ObbeMex.SVCombo
    Friend WithEvents cmbSearchWay As ObbeMex.SVCombo
    Friend WithEvents cmbTaxKubun As ObbeMex.SVCombo
    ''' <summary>
    ''' Pressing Enter in the search text box moves focus to cmbSearchWay, the first step of the
    ''' Enter focus chain in PS_KeyDownEvent.
    ''' </summary>
    Friend WithEvents txtSearchItem As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Enter in the branch-number box ends the Enter focus chain on btnF3, so a further Enter there
    ''' acts on the search button.
    ''' </summary>
    Friend WithEvents txtEdaNo As System.Windows.Forms.TextBox

    '//BNV1.1.3 Start#027
    Private Const COLUMN_CHECKBOX As String = "CheckColumn"

    ''' <summary>
    ''' These names are looked up through dtgDaityo.Columns(name); that indexer returns Nothing for
    ''' an unknown name, so the property set on the same line then fails with a null reference.
    ''' </summary>
    Private Const COLUMN_SYO_KEYID As String = "ID"                         '商品KeyID
    Private Const COLUMN_SYO_RECORD_ID As String = "Record_ID"              '商品履歴ID
    Private Const COLUMN_SYO_CD As String = "CD"
    Private Const COLUMN_SYO_BRANCH As String = "EdaCD"
    Private Const COLUMN_SYO_NM As String = "Name"
    Private Const COLUMN_SYO_KANA As String = "NameKana"
    Private Const COLUMN_SYO_NICKNAME As String = "NickName"
    Private Const COLUMN_SYO_S_BUNRUI_CD As String = "SBunruiCD"
    Private Const COLUMN_SYO_S_BUNRUI_NAME As String = "SBunruiName"
    Private Const COLUMN_SYO_BUNRUI_CD As String = "BunruiCD"
    Private Const COLUMN_SYO_BUNRUI_NAME As String = "BunruiName"
    Private Const COLUMN_SYO_SUP_CD As String = "SupplierCD"
    Private Const COLUMN_SYO_SUP_NAME As String = "SupplierName"
    Private Const COLUMN_SYO_UNIT As String = "Unit"
    Private Const COLUMN_SYO_SORT_NO As String = "SortNo"                  'ソート順序

    Private Const COLUMN_SYO_ENTER_CNT As String = "EnterCnt"
    Private Const COLUMN_SYO_ORDER_LOT As String = "OrderLot"
    Private Const COLUMN_SYO_ORDER_CD As String = "OrderCD"
    Private Const COLUMN_SYO_BARCODE As String = "Barcode"
    ''' <summary>
    ''' Unit price column, shown with the whole-number format set further down.
    ''' </summary>
    Private Const COLUMN_SYO_PRICE As String = "Syo_Price"                  '単価
    Private Const COLUMN_SYO_ENTER_UNIT_TAX_OUT As String = "EnterUnitTaxOut"
    Private Const COLUMN_SYO_DELI_UNIT_TAX_OUT As String = "DeliveryUnitTaxOut"
    Private Const COLUMN_SYO_BILL_PRINT_ON As String = "BillPrintOn"
    Private Const COLUMN_SYO_NOHIN_PRINT_ON As String = "NohinPrintOn"
    Private Const COLUMN_SYO_TAX_KUBUN As String = "TaxKubun"               '消費税区分
    Private Const COLUMN_SYO_SALES_CALC As String = "SalesCalc"
    Private Const COLUMN_SYO_JISSEKI_SAIYO As String = "JissekiSaiyo"
    Private Const COLUMN_SYO_POINT_CALC As String = "PointCalc"
    Private Const COLUMN_SYO_POINT_STANDARD As String = "PointStandard"
    Private Const COLUMN_SYO_POINT_CAMPAIGN As String = "PointCampaign"
    Private Const COLUMN_SYO_DELIVERY_DAY As String = "DeliveryDay"
    Private Const COLUMN_SYO_COMMENT As String = "Comment"
    ''' <summary>
    ''' Hidden in the grid but still carried in each row, together with the key and record IDs.
    ''' </summary>
    Private Const COLUMN_SYO_PARENT_ID As String = "ParentID"              '代表(親)商品ID
    '//BNV1.1.3 End#027

    '//BNV1.2.1.1 Start#052
    Private Const COLUMN_D_COURSE_ID As String = "Course_ID"
    ''' <summary>
    ''' Course constants are used only in the "MstDeliveryCourse" branch of the grid setup.
    ''' </summary>
    Private Const COLUMN_D_COURSE_SHOPCD As String = "Shop_CD"
    Private Const COLUMN_D_COURSE_CD As String = "Course_CD"
    Private Const COLUMN_D_COURSE_NAME As String = "Course_Name"
    Private Const COLUMN_D_COURSE_NICKNAME As String = "Course_NickName"
    Private Const COLUMN_D_COURSE_DAYNAME As String = "Course_NameDay"
    Private Const COLUMN_D_COURSE_MON As String = "Deli_Mon"
    Private Const COLUMN_D_COURSE_TUE As String = "Deli_Tue"
    Private Const COLUMN_D_COURSE_WED As String = "Deli_Wed"
    Private Const COLUMN_D_COURSE_THU As String = "Deli_Thu"
    Private Const COLUMN_D_COURSE_FRI As String = "Deli_Fri"
    Private Const COLUMN_D_COURSE_SAT As String = "Deli_Sat"
    Private Const COLUMN_D_COURSE_SUN As String = "Deli_Sun"
    Private Const COLUMN_D_COURSE_EMP_CD As String = "Emp_CD"
    Private Const COLUMN_D_COURSE_EMP_NM As String = "Emp_Name"
    Private Const COLUMN_D_COURSE_EMP_START As String = "Course_Emp_Start"
    Private Const COLUMN_D_COURSE_COMMENT As String = "Course_Comment"
    ''' <summary>
    ''' Only hidden, never given a header, width or read-only flag, so it keeps whatever the binding
    ''' gives it.
    ''' </summary>
    Private Const COLUMN_D_COURSE_H_ID As String = "HanbaitenID"
    '//BNV1.2.1.1 End#052


    '//BNV1.1.3 Start#027
    Private Const MSG_NOT_CHECK As String = "対象を選択してください。"
    '//BNV1.1.3 End#027

    Private pstrTableName As String
    ''' <summary>
    ''' With pstrTableName, this switches behaviour across the form: True adds a check column, makes
    ''' F9 need at least one checked row, and makes F3/F4 remove that column before searching.
    ''' </summary>
    Private pblnMultiSelect As Boolean
    ''' <summary>
    ''' When False, a product-master F4 listing is limited to branch code "00" rows.
    ''' </summary>
    Private pblnBranchNoVisibleFlg As Boolean

    '//BNV1.1.3 Start#027

    Private Sub PS_Case_DataGridHeaderTitleSet(Optional ByVal blnCheck As Boolean = False)
        '-----------------------
        ' 処理概要：データグリッドの諸設定実施
        ' 引数　　：Optional ByVal blnCheck As Boolean = False　-　チェックボックスセルは既に存在しているか
        ' 戻り値　：なし
        ' 備考　　：
        '-----------------------

        Dim cell As New System.Windows.Forms.DataGridViewCheckBoxColumn

        '引数blnCheck = Falseの場合、チェックボックス列を追加する。
        If pblnMultiSelect And blnCheck = False Then
            ' The check column reads and writes a data property with the same name as the column,
            ' so the source passed to the grid is expected to carry a "CheckColumn" field.
            With cell    ''チェックボックス
                .DataPropertyName = COLUMN_CHECKBOX
                .Name = COLUMN_CHECKBOX
                .HeaderText = "選択"
                dtgDaityo.Columns.Add(cell)
                ' Moves the column to the far left for display without changing its index in the
                ' Columns collection.
                dtgDaityo.Columns(COLUMN_CHECKBOX).DisplayIndex = 0 '順序：0番目
                dtgDaityo.Columns(COLUMN_CHECKBOX).ReadOnly = False ' データグリッドビューに追加した項目はReadOnlyプロパティがTrueであるため、Falseに設定
                dtgDaityo.Columns(COLUMN_CHECKBOX).Width = 50
            End With
        End If

        ' Each branch below assumes every named column is already in the grid; a table name
        ' outside the two cases only gets the optional check column.
        With dtgDaityo
            Select Case pstrTableName
                ' Product master: headers first, then widths, read-only, number formats and
                ' finally visibility; a column missing from the source breaks the whole sequence
                ' at its first mention.
                Case "MstSyohin"
                    .Columns(COLUMN_SYO_SORT_NO).HeaderText = "出力順"
                    .Columns(COLUMN_SYO_CD).HeaderText = "商品コード"
                    .Columns(COLUMN_SYO_BRANCH).HeaderText = "枝番"
                    .Columns(COLUMN_SYO_NM).HeaderText = "商品名"
                    .Columns(COLUMN_SYO_KANA).HeaderText = "商品名フリガナ"
                    .Columns(COLUMN_SYO_NICKNAME).HeaderText = "略称"
                    .Columns(COLUMN_SYO_S_BUNRUI_CD).HeaderText = "検索分類コード"
                    .Columns(COLUMN_SYO_S_BUNRUI_NAME).HeaderText = "検索分類名"
                    .Columns(COLUMN_SYO_BUNRUI_CD).HeaderText = "分類コード"
                    .Columns(COLUMN_SYO_BUNRUI_NAME).HeaderText = "分類名"
                    .Columns(COLUMN_SYO_SUP_CD).HeaderText = "仕入先コード"
                    .Columns(COLUMN_SYO_SUP_NAME).HeaderText = "仕入先名"
                    .Columns(COLUMN_SYO_UNIT).HeaderText = "単位"
                    .Columns(COLUMN_SYO_ENTER_CNT).HeaderText = "入数"
                    .Columns(COLUMN_SYO_ORDER_LOT).HeaderText = "発注ロット"
                    .Columns(COLUMN_SYO_ORDER_CD).HeaderText = "発注コード"
                    .Columns(COLUMN_SYO_BARCODE).HeaderText = "バーコード"
                    .Columns(COLUMN_SYO_PRICE).HeaderText = "単価"
                    .Columns(COLUMN_SYO_TAX_KUBUN).HeaderText = "消費税区分"
                    .Columns(COLUMN_SYO_ENTER_UNIT_TAX_OUT).HeaderText = "仕入単価税抜"
                    .Columns(COLUMN_SYO_DELI_UNIT_TAX_OUT).HeaderText = "配達単価税抜"
                    .Columns(COLUMN_SYO_BILL_PRINT_ON).HeaderText = "請求書印刷"
                    .Columns(COLUMN_SYO_NOHIN_PRINT_ON).HeaderText = "納品書印刷"
                    .Columns(COLUMN_SYO_JISSEKI_SAIYO).HeaderText = "実績採用"
                    .Columns(COLUMN_SYO_SALES_CALC).HeaderText = "数量集計対象"
                    .Columns(COLUMN_SYO_POINT_CALC).HeaderText = "ポイント計算対象"
                    .Columns(COLUMN_SYO_POINT_STANDARD).HeaderText = "ポイント通常基準値"
                    .Columns(COLUMN_SYO_POINT_CAMPAIGN).HeaderText = "ポイントキャンペーン基準値"
                    .Columns(COLUMN_SYO_DELIVERY_DAY).HeaderText = "メーカ納入日"
                    .Columns(COLUMN_SYO_COMMENT).HeaderText = "備考"
                    .Columns(COLUMN_SYO_KEYID).HeaderText = "商品KeyID"
                    .Columns(COLUMN_SYO_RECORD_ID).HeaderText = "商品履歴ID"
                    .Columns(COLUMN_SYO_PARENT_ID).HeaderText = "代表(親)商品ID"

                    '列幅設定
                    .Columns(COLUMN_SYO_SORT_NO).Width = 50
                    ' Widths are in pixels and hold only until the user drags a column, since
                    ' product columns stay resizable.
                    .Columns(COLUMN_SYO_CD).Width = 75
                    .Columns(COLUMN_SYO_BRANCH).Width = 35
                    .Columns(COLUMN_SYO_NM).Width = 220
                    .Columns(COLUMN_SYO_KANA).Width = 140
                    .Columns(COLUMN_SYO_NICKNAME).Width = 100
                    .Columns(COLUMN_SYO_S_BUNRUI_CD).Width = 75
                    .Columns(COLUMN_SYO_S_BUNRUI_NAME).Width = 180
                    .Columns(COLUMN_SYO_BUNRUI_CD).Width = 75
                    .Columns(COLUMN_SYO_BUNRUI_NAME).Width = 180
                    .Columns(COLUMN_SYO_SUP_CD).Width = 75
                    .Columns(COLUMN_SYO_SUP_NAME).Width = 180
                    .Columns(COLUMN_SYO_UNIT).Width = 80
                    .Columns(COLUMN_SYO_ENTER_CNT).Width = 75
                    .Columns(COLUMN_SYO_ORDER_LOT).Width = 110
                    .Columns(COLUMN_SYO_ORDER_CD).Width = 120
                    .Columns(COLUMN_SYO_BARCODE).Width = 110
                    .Columns(COLUMN_SYO_PRICE).Width = 80
                    .Columns(COLUMN_SYO_TAX_KUBUN).Width = 70
                    .Columns(COLUMN_SYO_ENTER_UNIT_TAX_OUT).Width = 135
                    .Columns(COLUMN_SYO_DELI_UNIT_TAX_OUT).Width = 135
                    .Columns(COLUMN_SYO_BILL_PRINT_ON).Width = 130
                    .Columns(COLUMN_SYO_NOHIN_PRINT_ON).Width = 130
                    .Columns(COLUMN_SYO_JISSEKI_SAIYO).Width = 130
                    .Columns(COLUMN_SYO_SALES_CALC).Width = 135
                    .Columns(COLUMN_SYO_POINT_CALC).Width = 160
                    .Columns(COLUMN_SYO_POINT_STANDARD).Width = 175
                    .Columns(COLUMN_SYO_POINT_CAMPAIGN).Width = 220
                    .Columns(COLUMN_SYO_DELIVERY_DAY).Width = 170
                    .Columns(COLUMN_SYO_COMMENT).Width = 80
                    .Columns(COLUMN_SYO_KEYID).Width = 125
                    .Columns(COLUMN_SYO_RECORD_ID).Width = 125
                    .Columns(COLUMN_SYO_PARENT_ID).Width = 125

                    '読み取り専用設定
                    .Columns(COLUMN_SYO_SORT_NO).ReadOnly = True
                    ' Every data column is locked, so in multi-select mode only the check column
                    ' can be edited.
                    .Columns(COLUMN_SYO_CD).ReadOnly = True
                    .Columns(COLUMN_SYO_BRANCH).ReadOnly = True
                    .Columns(COLUMN_SYO_NM).ReadOnly = True
                    .Columns(COLUMN_SYO_KANA).ReadOnly = True
                    .Columns(COLUMN_SYO_NICKNAME).ReadOnly = True
                    .Columns(COLUMN_SYO_BUNRUI_CD).ReadOnly = True
                    .Columns(COLUMN_SYO_BUNRUI_NAME).ReadOnly = True
                    .Columns(COLUMN_SYO_S_BUNRUI_CD).ReadOnly = True
                    .Columns(COLUMN_SYO_S_BUNRUI_NAME).ReadOnly = True
                    .Columns(COLUMN_SYO_SUP_CD).ReadOnly = True
                    .Columns(COLUMN_SYO_SUP_NAME).ReadOnly = True
                    .Columns(COLUMN_SYO_UNIT).ReadOnly = True
                    .Columns(COLUMN_SYO_ENTER_CNT).ReadOnly = True
                    .Columns(COLUMN_SYO_ORDER_LOT).ReadOnly = True
                    .Columns(COLUMN_SYO_ORDER_CD).ReadOnly = True
                    .Columns(COLUMN_SYO_BARCODE).ReadOnly = True
                    .Columns(COLUMN_SYO_PRICE).ReadOnly = True
                    .Columns(COLUMN_SYO_TAX_KUBUN).ReadOnly = True
                    .Columns(COLUMN_SYO_ENTER_UNIT_TAX_OUT).ReadOnly = True
                    .Columns(COLUMN_SYO_DELI_UNIT_TAX_OUT).ReadOnly = True
                    .Columns(COLUMN_SYO_BILL_PRINT_ON).ReadOnly = True
                    .Columns(COLUMN_SYO_NOHIN_PRINT_ON).ReadOnly = True
                    .Columns(COLUMN_SYO_JISSEKI_SAIYO).ReadOnly = True
                    .Columns(COLUMN_SYO_SALES_CALC).ReadOnly = True
                    .Columns(COLUMN_SYO_POINT_CALC).ReadOnly = True
                    .Columns(COLUMN_SYO_POINT_STANDARD).ReadOnly = True
                    .Columns(COLUMN_SYO_POINT_CAMPAIGN).ReadOnly = True
                    .Columns(COLUMN_SYO_DELIVERY_DAY).ReadOnly = True
                    .Columns(COLUMN_SYO_COMMENT).ReadOnly = True
                    .Columns(COLUMN_SYO_KEYID).ReadOnly = True
                    .Columns(COLUMN_SYO_RECORD_ID).ReadOnly = True
                    .Columns(COLUMN_SYO_PARENT_ID).ReadOnly = True

                    '表示書式設定
                    .Columns(COLUMN_SYO_PRICE).DefaultCellStyle.Format = "#,##0"
                    ' The "#,##0.00" pattern keeps two decimals with thousands separators: 1234.5
                    ' shows as "1,234.50" and 0 as "0.00"; the "#,##0" columns round, so 1234.5
                    ' shows as "1,235".
                    .Columns(COLUMN_SYO_ENTER_UNIT_TAX_OUT).DefaultCellStyle.Format = "#,##0.00"
                    .Columns(COLUMN_SYO_DELI_UNIT_TAX_OUT).DefaultCellStyle.Format = "#,##0.00"
                    .Columns(COLUMN_SYO_POINT_STANDARD).DefaultCellStyle.Format = "#,##0"
                    .Columns(COLUMN_SYO_POINT_CAMPAIGN).DefaultCellStyle.Format = "#,##0"

                    '非表示設定
                    .Columns(COLUMN_SYO_KEYID).Visible = False
                    ' Hidden columns stay in the row data, so a caller reading the selected row
                    ' can still get the key, record and parent IDs.
                    .Columns(COLUMN_SYO_RECORD_ID).Visible = False
                    .Columns(COLUMN_SYO_POINT_CALC).Visible = False
                    .Columns(COLUMN_SYO_POINT_STANDARD).Visible = False
                    .Columns(COLUMN_SYO_POINT_CAMPAIGN).Visible = False
                    .Columns(COLUMN_SYO_PARENT_ID).Visible = False
                    .Columns(COLUMN_SYO_UNIT).Visible = False
                    .Columns(COLUMN_SYO_ENTER_CNT).Visible = False
                    .Columns(COLUMN_SYO_ORDER_LOT).Visible = False
                    .Columns(COLUMN_SYO_ORDER_CD).Visible = False
                    .Columns(COLUMN_SYO_BARCODE).Visible = False

                    ' Kana name is hidden even though it gets a header and width above, so those
                    ' settings only matter if it is made visible again.
                    .Columns(COLUMN_SYO_KANA).Visible = False

                ' Delivery course master branch: same steps as the products, plus fixed column
                ' widths and a default current cell.
                Case "MstDeliveryCourse"
                    .Columns(COLUMN_D_COURSE_ID).HeaderText = "コースID"
                    .Columns(COLUMN_D_COURSE_CD).HeaderText = "コースコード"
                    .Columns(COLUMN_D_COURSE_SHOPCD).HeaderText = "店舗ID"
                    .Columns(COLUMN_D_COURSE_NAME).HeaderText = "コース名"
                    .Columns(COLUMN_D_COURSE_NICKNAME).HeaderText = "コース略称"
                    .Columns(COLUMN_D_COURSE_DAYNAME).HeaderText = "配達曜日"
                    .Columns(COLUMN_D_COURSE_MON).HeaderText = "月"
                    .Columns(COLUMN_D_COURSE_TUE).HeaderText = "火"
                    .Columns(COLUMN_D_COURSE_WED).HeaderText = "水"
                    .Columns(COLUMN_D_COURSE_THU).HeaderText = "木"
                    .Columns(COLUMN_D_COURSE_FRI).HeaderText = "金"
                    .Columns(COLUMN_D_COURSE_SAT).HeaderText = "土"
                    .Columns(COLUMN_D_COURSE_SUN).HeaderText = "日"
                    .Columns(COLUMN_D_COURSE_EMP_CD).HeaderText = "担当者コード"
                    .Columns(COLUMN_D_COURSE_EMP_NM).HeaderText = "担当者名"
                    .Columns(COLUMN_D_COURSE_EMP_START).HeaderText = "担当開始日"
                    .Columns(COLUMN_D_COURSE_COMMENT).HeaderText = "備考"

                    '列幅設定
                    .Columns(COLUMN_D_COURSE_ID).Width = 150
                    ' Course widths are wider than product widths because far fewer columns are
                    ' visible here.
                    .Columns(COLUMN_D_COURSE_CD).Width = 150
                    .Columns(COLUMN_D_COURSE_NAME).Width = 300
                    .Columns(COLUMN_D_COURSE_NICKNAME).Width = 150
                    .Columns(COLUMN_D_COURSE_DAYNAME).Width = 150
                    .Columns(COLUMN_D_COURSE_MON).Width = 100
                    .Columns(COLUMN_D_COURSE_TUE).Width = 100
                    .Columns(COLUMN_D_COURSE_WED).Width = 100
                    .Columns(COLUMN_D_COURSE_THU).Width = 100
                    .Columns(COLUMN_D_COURSE_FRI).Width = 100
                    .Columns(COLUMN_D_COURSE_SAT).Width = 100
                    .Columns(COLUMN_D_COURSE_SUN).Width = 100
                    .Columns(COLUMN_D_COURSE_EMP_CD).Width = 150
                    .Columns(COLUMN_D_COURSE_EMP_NM).Width = 150
                    .Columns(COLUMN_D_COURSE_EMP_START).Width = 150
                    .Columns(COLUMN_D_COURSE_COMMENT).Width = 150

                    '読み取り専用設定
                    .Columns(COLUMN_D_COURSE_ID).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_CD).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_SHOPCD).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_NAME).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_NICKNAME).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_DAYNAME).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_MON).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_TUE).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_WED).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_THU).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_FRI).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_SAT).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_SUN).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_EMP_CD).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_EMP_NM).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_EMP_START).ReadOnly = True
                    .Columns(COLUMN_D_COURSE_COMMENT).ReadOnly = True

                    '非表示のセルセット
                    .Columns(COLUMN_D_COURSE_ID).Visible = False
                    ' The seven weekday flag columns are hidden; the combined weekday name column
                    ' is the one left visible.
                    .Columns(COLUMN_D_COURSE_SHOPCD).Visible = False
                    .Columns(COLUMN_D_COURSE_H_ID).Visible = False
                    .Columns(COLUMN_D_COURSE_MON).Visible = False
                    .Columns(COLUMN_D_COURSE_TUE).Visible = False
                    .Columns(COLUMN_D_COURSE_WED).Visible = False
                    .Columns(COLUMN_D_COURSE_THU).Visible = False
                    .Columns(COLUMN_D_COURSE_FRI).Visible = False
                    .Columns(COLUMN_D_COURSE_SAT).Visible = False
                    .Columns(COLUMN_D_COURSE_SUN).Visible = False
                    .Columns(COLUMN_D_COURSE_NICKNAME).Visible = False

                    '桁数オーバーのデータは登録できないため
                    '列のサイズを手動変更を禁止する。
                    .Columns(COLUMN_D_COURSE_CD).Resizable = DataGridViewTriState.False
                    ' Nickname is locked against resizing even though it is hidden just above.
                    .Columns(COLUMN_D_COURSE_NAME).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_NICKNAME).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_DAYNAME).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_EMP_CD).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_EMP_NM).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_EMP_START).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_COMMENT).Resizable = DataGridViewTriState.False

                    ' Only the course branch sets a starting cell: if the binding left none and
                    ' rows exist, row 0's course code cell becomes current, so the row-move
                    ' methods and arrow keys have a position to start from.
                    If dtgDaityo.CurrentCell Is Nothing And dtgDaityo.RowCount > 0 Then
                        dtgDaityo.CurrentCell = dtgDaityo.Rows(0).Cells(COLUMN_D_COURSE_CD)
                    End If
            End Select

        End With

        '//BNV1.1.3 End#027
    End Sub

    ''' <summary>
    ''' Moves the cursor to the first row (blnValue True) or the last row (False) while keeping the
    ''' current column; e.g. with 10 rows and column 3 current, it goes to (3,0) or (3,9). The
    ''' indexer takes column before row.
    ''' </summary>
    Private Sub pis_GridCurrentPosMove(ByRef dtvObj As DataGridView, _
                                             ByVal blnValue As Boolean)
        ' An empty grid or no current cell leaves the position unchanged, because the target
        ' column comes from the current cell.
        If dtvObj.Rows.Count <= 0 Then Exit Sub

        '現在選択しているセルがあるかチェックし、なければ処理しない
        If dtvObj.CurrentCell Is Nothing Then
            Exit Sub
        End If

        If blnValue = True Then
            dtvObj.CurrentCell = dtvObj(dtvObj.CurrentCell.ColumnIndex, 0)
        Else
            dtvObj.CurrentCell = dtvObj(dtvObj.CurrentCell.ColumnIndex, dtvObj.Rows.Count - 1)
        End If
    End Sub

    ''' <summary>
    ''' F3 search: builds the WHERE criteria from the input controls, then re-queries the grid with
    ''' them.
    ''' </summary>
    Private Sub PS_F3()
        '品名検索/検索分類検索等は　前方一致検索にて検索を行う。
        '全ての検索処理においてSELECT文のLIKE句には、「%（パーセント）ワイルドカード」を使用する。
        '検索方法「前方一致検索」の場合、検索対象文字列の末尾に「%」を付記して対象のレコードに対して完全一致の判定を行えば良い。
        Dim chaGetData As String = ""

        ' Checking Enabled here stops the F3 key from searching while the button is disabled.
        If Not btnF3.Enabled Then Exit Sub

        '検索処理(Where分存在＝検索) パラメータに検索Where文をセットする
        chaGetData = PF_Case_SQLWhere()

        'チェックボックス列が存在しているならば、一度列を削除しておく
        If pblnMultiSelect Then dtgDaityo.Columns.Remove(COLUMN_CHECKBOX)

        ' The check column has already been removed, so the grid enters the search without it;
        ' PS_Case_DataGridHeaderTitleSet adds the column only when called with blnCheck False.
        PS_Case_Search(chaGetData, False)

    End Sub

    ''' <summary>
    ''' F4 clear: resets the search-way choice, and the tax combo when it is shown, then lists rows
    ''' with no user criteria.
    ''' </summary>
    Private Sub PS_F4()
        Dim strWhere As String = ""

        ' As with F3, a disabled button also disables the key.
        If Not btnF4.Enabled Then Exit Sub

        'クリア処理
        cmbSearchWay.SelectedIndex = 0
        ' The tax combo is reset only while visible, so a hidden combo keeps its old selection.
        If cmbTaxKubun.Visible Then cmbTaxKubun.SelectedIndex = 0

        'チェックボックス列が存在しているならば、一度列を削除しておく
        If pblnMultiSelect Then dtgDaityo.Columns.Remove(COLUMN_CHECKBOX)

        ' For the product master with branch numbers hidden, the listing is limited to branch code
        ' "00"; for other tables, or when branch numbers are shown, the criteria string stays
        ' empty.
        If pstrTableName = "MstSyohin" And pblnBranchNoVisibleFlg = False Then
            strWhere = " AND S.Branch_CD = '00'"
        End If

        '一覧検索
        PS_Case_Search(strWhere, False)

    End Sub

    ''' <summary>
    ''' F9 confirm: closes with OK so the caller's ShowDialog returns OK and the caller can read the
    ''' chosen rows from the grid.
    ''' </summary>
    Private Sub PS_F9()
        'チェックボックス列が存在しているならば、チェックされているか確認
        If pblnMultiSelect Then
            ' In multi-select mode a False result from the check-state helper shows MSG_NOT_CHECK
            ' and keeps the dialog open; in single-select mode any state is accepted, including no
            ' current row.
            If pifb_GridItemCheckedSelect(dtgDaityo, COLUMN_CHECKBOX) = False Then
                Mod_MSG.GS_OkOnlyInfoMSG(MSG_NOT_CHECK)
                Exit Sub
            End If
        End If

        '選択内容をもとに画面をとじる
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ' DialogResult is set before Close so the form does not close with its default result.
        Me.Close()

    End Sub

    ''' <summary>
    ''' F12 leave: closes with DialogResult.No, not Cancel, so a caller testing only for OK or
    ''' Cancel has to treat No as "nothing chosen".
    ''' </summary>
    Private Sub PS_F12()
        '選択せずに閉じる
        Me.DialogResult = System.Windows.Forms.DialogResult.No
        Me.Close()
    End Sub

    ''' <summary>
    ''' Central key router: each function key moves focus to its button before acting (F4, F5 and F6
    ''' do not), and Up, Down and Enter are routed by which control has focus.
    ''' </summary>
    Private Sub PS_KeyDownEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Select Case e.KeyCode
            ' F1 and F2 jump to the first and last row in the current column through
            ' pis_GridCurrentPosMove.
            Case Keys.F1
                btnF1.Focus()
                pis_GridCurrentPosMove(dtgDaityo, True)
            Case Keys.F2
                btnF2.Focus()
                pis_GridCurrentPosMove(dtgDaityo, False)
            Case Keys.F3
                btnF3.Focus()
                PS_F3()
            Case Keys.F4
                PS_F4()
            Case Keys.F5
                ' F5 and F6 pass the check column's name to set every row's check box on or off.
                PS_GridItemAllselect(dtgDaityo, COLUMN_CHECKBOX, True)  'checked
            Case Keys.F6
                PS_GridItemAllselect(dtgDaityo, COLUMN_CHECKBOX, False) 'unchecked
            Case Keys.F9
                ' Unlike F3 and F4, the Enabled check for F9 is made here, before focus moves to
                ' the button.
                If btnF9.Enabled = True Then
                    btnF9.Focus()
                    PS_F9()
                End If
            Case Keys.F12
                btnF12.Focus()
                PS_F12()
            Case Keys.Down
                ' Arrow keys move the grid row only when focus is outside the grid and the combos;
                ' those controls handle arrows themselves, and handling them here as well would
                ' move twice or change a combo choice.
                If dtgDaityo.Focused = False And
                   cmbSearchWay.Focused = False And
                   cboAssortName.Focused = False And
                   cboSupplierName.Focused = False And
                   cboSBunruiName.Focused = False And
                   cmbTaxKubun.Focused = False Then
                    PS_KeyDown()
                End If
            ' Same focus guard as Down, so typing in the text boxes can still step through grid
            ' rows.
            Case Keys.Up
                If dtgDaityo.Focused = False And
                   cmbSearchWay.Focused = False And
                   cboAssortName.Focused = False And
                   cboSupplierName.Focused = False And
                   cboSBunruiName.Focused = False And
                   cmbTaxKubun.Focused = False Then
                    PS_KeyUP()
                End If
            ' Enter steps through the inputs in a fixed chain: search text, search way, tax,
            ' supplier, assortment, search class, branch number, then the F3 button. The ElseIf
            ' order differs from the chain, but only one control has focus at a time, so only one
            ' branch runs.
            Case Keys.Enter
                If txtSearchItem.Focused = True Then
                    cmbSearchWay.Focus()
                ElseIf cmbSearchWay.Focused = True Then
                    cmbTaxKubun.Focus()
                ElseIf txtEdaNo.Focused = True Then
                    btnF3.Focus()
                ElseIf cmbTaxKubun.Focused = True Then
                    cboSupplierName.Focus()
                ElseIf cboSupplierName.Focused = True Then
                    cboAssortName.Focus()
                ElseIf cboSBunruiName.Focused = True Then
                    txtEdaNo.Focus()
                ElseIf cboAssortName.Focused = True Then
                    cboSBunruiName.Focus()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Moves one row up and keeps the column, so from row 5 it goes to row 4; at row 0 the check
    ''' fails and nothing moves.
    ''' </summary>
    Private Sub PS_KeyUP()
        Try
            ' With no current cell this line throws, and the catch below discards the error, so
            ' the key press does nothing.
            If dtgDaityo.CurrentCell.RowIndex - 1 >= 0 Then
                dtgDaityo.CurrentCell = dtgDaityo(dtgDaityo.CurrentCell.ColumnIndex, dtgDaityo.CurrentCell.RowIndex - 1)
            End If
        Catch ex As Exception
            ' Any exception from the move is dropped and the VB Err state is reset, so a failed
            ' move never reaches the user.
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Moves one row down and keeps the column; with 10 rows and row 9 current, 9 + 1 &lt; 10 is
    ''' False, so the cursor stays on the last row.
    ''' </summary>
    Private Sub PS_KeyDown()
        Try
            ' As in PS_KeyUP, a missing current cell throws here and the catch turns the key press
            ' into no action.
            If dtgDaityo.CurrentCell.RowIndex + 1 < dtgDaityo.Rows.Count Then
                dtgDaityo.CurrentCell = dtgDaityo(dtgDaityo.CurrentCell.ColumnIndex, dtgDaityo.CurrentCell.RowIndex + 1)
            End If
        Catch ex As Exception
            ' Errors are dropped the same way as in PS_KeyUP.
            Err.Clear()
        End Try
    End Sub

End Class
