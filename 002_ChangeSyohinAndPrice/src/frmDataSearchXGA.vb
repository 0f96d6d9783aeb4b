' Search dialog that lists either product master rows or delivery course rows in one DataGridView
' and returns the user's choice through DialogResult. pstrTableName picks which column layout
' PS_Case_DataGridHeaderTitleSet applies, and pblnMultiSelect decides whether a checkbox column is
' added for choosing several rows. Function keys drive the form: F1 and F2 jump to the first or
' last row, F3 searches with the WHERE fragment from PF_Case_SQLWhere, F4 resets some search
' controls and runs a default search, F5 and F6 tick or clear every checkbox, F9 confirms with OK
' and F12 closes with No. In multi-select mode F3 and F4 remove the checkbox column by name before
' searching, so that column must exist whenever pblnMultiSelect is True or Remove throws.
Partial Public Class frmDataSearchXGA
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Grid column name of the selection checkbox, used as both its Name and its DataPropertyName;
    ''' F3, F4, F5, F6 and F9 all look the column up by this value.
    ''' </summary>
    Private Const COLUMN_CHECKBOX As String = "CheckColumn" '選択チェックボックス
    ''' <summary>
    ''' Product grid column names. The header setup looks every column up by these strings, so each
    ''' one must match a column name the grid actually has or that lookup fails.
    ''' </summary>
    Private Const COLUMN_SYO_KEYID As String = "ID"                             '商品keyid
    Private Const COLUMN_SYO_RECORD_ID As String = "Record_ID"                  '商品record_id
    Private Const COLUMN_SYO_CD As String = "CD"                                '商品マスタ_商品コード
    Private Const COLUMN_SYO_BRANCH As String = "EdaCD"                         '商品マスタ_枝番
    Private Const COLUMN_SYO_NM As String = "Name"                              '商品マスタ_商品名
    Private Const COLUMN_SYO_KANA As String = "NameKana"                        '商品マスタ_商品名フリガナ
    Private Const COLUMN_SYO_NICKNAME As String = "NickName"                    '商品マスタ_商品略称
    Private Const COLUMN_SYO_S_BUNRUI_CD As String = "SBunruiCD"                '商品マスタ_検索分類コード
    Private Const COLUMN_SYO_S_BUNRUI_NAME As String = "SBunruiName"            '検索分類マスタ_検索分類名
    Private Const COLUMN_SYO_BUNRUI_CD As String = "BunruiCD"                   '商品マスタ_分類コード
    Private Const COLUMN_SYO_BUNRUI_NAME As String = "BunruiName"               '分類マスタ_分類名
    Private Const COLUMN_SYO_SUP_CD As String = "SupplierCD"                    '商品マスタ_仕入先コード
    Private Const COLUMN_SYO_SUP_NAME As String = "SupplierName"                '仕入先マスタ_仕入先名1
    Private Const COLUMN_SYO_UNIT As String = "Unit"                            '商品マスタ_単位
    Private Const COLUMN_SYO_SORT_NO As String = "SortNo"                       '商品マスタ_出力順
    Private Const COLUMN_SYO_ENTER_CNT As String = "EnterCnt"                   '商品マスタ_入数
    Private Const COLUMN_SYO_ORDER_LOT As String = "OrderLot"                   '商品マスタ_発注ロット
    Private Const COLUMN_SYO_ORDER_CD As String = "OrderCD"                     '商品マスタ_発注コード
    Private Const COLUMN_SYO_BARCODE As String = "Barcode"                      '商品マスタ_バーコード
    Private Const COLUMN_SYO_PRICE As String = "Syo_Price"                      '商品マスタ_単価
    Private Const COLUMN_SYO_ENTER_UNIT_TAX_OUT As String = "EnterUnitTaxOut"   '商品マスタ_仕入単価（税抜）
    Private Const COLUMN_SYO_DELI_UNIT_TAX_OUT As String = "DeliveryUnitTaxOut" '商品マスタ_配達単価（税抜）
    Private Const COLUMN_SYO_BILL_PRINT_ON As String = "BillPrintOn"            '商品マスタ_請求書印刷
    Private Const COLUMN_SYO_NOHIN_PRINT_ON As String = "NohinPrintOn"          '商品マスタ_納品書印刷
    Private Const COLUMN_SYO_TAX_KUBUN As String = "TaxKubun"                   '商品マスタ_消費税区分
    Private Const COLUMN_SYO_SALES_CALC As String = "SalesCalc"                 '商品マスタ_数量集計対象
    Private Const COLUMN_SYO_JISSEKI_SAIYO As String = "JissekiSaiyo"           '商品マスタ_実績採用
    Private Const COLUMN_SYO_POINT_CALC As String = "PointCalc"                 '商品マスタ_ポイント計算対象
    Private Const COLUMN_SYO_POINT_STANDARD As String = "PointStandard"         '商品マスタ_ポイント通常基準値
    Private Const COLUMN_SYO_POINT_CAMPAIGN As String = "PointCampaign"         '商品マスタ_ポイントキャンペーン基準値
    Private Const COLUMN_SYO_DELIVERY_DAY As String = "DeliveryDay"             '商品マスタ_メーカ納入日
    Private Const COLUMN_SYO_COMMENT As String = "Comment"                      '商品マスタ_コメント
    Private Const COLUMN_SYO_PARENT_ID As String = "ParentID"                   '商品マスタ_代表親ID

    ' カラム定数 D
    Private Const COLUMN_D_COURSE_ID As String = "Course_ID"                                        'コースマスタ_コースID
    ''' <summary>
    ''' Delivery course grid column names, used the same way as the product ones when pstrTableName
    ''' is "MstDeliveryCourse".
    ''' </summary>
    Private Const COLUMN_D_COURSE_SHOPCD As String = "Shop_CD"                                      'コースマスタ_店舗ID
    Private Const COLUMN_D_COURSE_CD As String = "Course_CD"                                        'コースマスタ_コースコード
    Private Const COLUMN_D_COURSE_NAME As String = "Course_Name"                                    'コースマスタ_コース名
    Private Const COLUMN_D_COURSE_NICKNAME As String = "Course_NickName"                            'コースマスタ_コース略称
    Private Const COLUMN_D_COURSE_DAYNAME As String = "Course_NameDay"                              'コースマスタ_配達曜日
    Private Const COLUMN_D_COURSE_MON As String = "Deli_Mon"                                        'コースマスタ_月
    Private Const COLUMN_D_COURSE_TUE As String = "Deli_Tue"                                        'コースマスタ_火
    Private Const COLUMN_D_COURSE_WED As String = "Deli_Wed"                                        'コースマスタ_水
    Private Const COLUMN_D_COURSE_THU As String = "Deli_Thu"                                        'コースマスタ_木
    Private Const COLUMN_D_COURSE_FRI As String = "Deli_Fri"                                        'コースマスタ_金
    Private Const COLUMN_D_COURSE_SAT As String = "Deli_Sat"                                        'コースマスタ_土
    Private Const COLUMN_D_COURSE_SUN As String = "Deli_Sun"                                        'コースマスタ_日
    Private Const COLUMN_D_COURSE_EMP_CD As String = "Emp_CD"                                       'コースマスタ_担当者コード
    Private Const COLUMN_D_COURSE_EMP_NM As String = "Emp_Name"                                     'コースマスタ_担当者名
    Private Const COLUMN_D_COURSE_EMP_START As String = "Course_Emp_Start"                          'コースマスタ_担当開始日
    Private Const COLUMN_D_COURSE_COMMENT As String = "Course_Comment"                              'コースマスタ_備考
    ''' <summary>
    ''' Gets no header, width or read-only setting; the header setup only hides it.
    ''' </summary>
    Private Const COLUMN_D_COURSE_H_ID As String = "HanbaitenID"


    ''' <summary>
    ''' Shown by F9 in multi-select mode when no row is ticked, and the dialog then stays open.
    ''' </summary>
    Private Const MSG_NOT_CHECK As String = "対象を選択してください。"

    ''' <summary>
    ''' Selects the grid layout: "MstSyohin" or "MstDeliveryCourse". Any other value leaves the
    ''' columns as the data source created them, apart from the checkbox. F4 also compares it to
    ''' "MstSyohin" to build its default condition.
    ''' </summary>
    Private pstrTableName As String
    ''' <summary>
    ''' When True, the grid gets an editable checkbox column and F9 refuses to close until at least
    ''' one row is ticked.
    ''' </summary>
    Private pblnMultiSelect As Boolean
    ''' <summary>
    ''' When False, F4's product search is limited to branch code '00', which keeps one row per
    ''' product code out of all its branches.
    ''' </summary>
    Private pblnBranchNoVisibleFlg As Boolean

    ''' <summary>
    ''' Result grid shared by every method here; its columns are named by the constants above.
    ''' </summary>
    Friend WithEvents dtgDaityo As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Function-key buttons. F3, F4 and F9 only act while their button is Enabled, and the key
    ''' handler moves focus to most of them before running the action.
    ''' </summary>
    Protected WithEvents btnF12 As ObbeMex.SVButton
    Protected WithEvents btnF9 As ObbeMex.SVButton
    Protected WithEvents btnF4 As ObbeMex.SVButton
    Protected WithEvents btnF3 As ObbeMex.SVButton
    Protected WithEvents btnF2 As ObbeMex.SVButton
    Protected WithEvents btnF1 As ObbeMex.SVButton
    Friend WithEvents cboSBunruiName As ObbeMex.SVCombo
    Friend WithEvents cboSupplierName As ObbeMex.SVCombo
    Friend WithEvents cboAssortName As ObbeMex.SVCombo
    Friend WithEvents cmbSearchWay As ObbeMex.SVCombo
    Friend WithEvents cmbTaxKubun As ObbeMex.SVCombo
    Friend WithEvents txtSearchItem As System.Windows.Forms.TextBox
    Friend WithEvents txtEdaNo As System.Windows.Forms.TextBox


    ''' <summary>
    ''' Sets header text, width, read-only state, number formats and visibility for the columns of
    ''' the current table, and adds the checkbox column first in multi-select mode. Passing True for
    ''' blnCheck skips the checkbox, so the column is not added a second time when it is already
    ''' present.
    ''' </summary>
    Private Sub PS_Case_DataGridHeaderTitleSet(Optional ByVal blnCheck As Boolean = False)

        Dim objColumnCheck As New DataGridViewCheckBoxColumn

        '複数選択の場合
        If pblnMultiSelect And (Not blnCheck) Then

            '項目設定
            objColumnCheck.DataPropertyName = COLUMN_CHECKBOX
            objColumnCheck.Name = COLUMN_CHECKBOX
            objColumnCheck.HeaderText = "選択"

            '項目追加
            dtgDaityo.Columns.Add(objColumnCheck)
            'カラムの表示順序(暫定)
            dtgDaityo.Columns(COLUMN_CHECKBOX).DisplayIndex = 0
            ' カラム編集可否
            dtgDaityo.Columns(COLUMN_CHECKBOX).ReadOnly = False
            ' カラム幅
            dtgDaityo.Columns(COLUMN_CHECKBOX).Width = 50

        End If

        With dtgDaityo

            ' Only the two listed tables are configured. Each branch addresses columns by name, so
            ' the data source must supply every column named in that branch.
            Select Case pstrTableName
                Case "MstSyohin"

                    ' カラムタイトル設定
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
                    ' The three ID columns get captions even though they are hidden further down.
                    .Columns(COLUMN_SYO_KEYID).HeaderText = "商品KeyID"
                    .Columns(COLUMN_SYO_RECORD_ID).HeaderText = "商品履歴ID"
                    .Columns(COLUMN_SYO_PARENT_ID).HeaderText = "代表(親)商品ID"

                    ' カラム幅
                    .Columns(COLUMN_SYO_SORT_NO).Width = 50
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
                    ' カラム編集可否
                    .Columns(COLUMN_SYO_SORT_NO).ReadOnly = True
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
                    '書式
                    .Columns(COLUMN_SYO_PRICE).DefaultCellStyle.Format = "#,##0"
                    .Columns(COLUMN_SYO_ENTER_UNIT_TAX_OUT).DefaultCellStyle.Format = "#,##0.00"
                    .Columns(COLUMN_SYO_DELI_UNIT_TAX_OUT).DefaultCellStyle.Format = "#,##0.00"
                    .Columns(COLUMN_SYO_POINT_STANDARD).DefaultCellStyle.Format = "#,##0"
                    .Columns(COLUMN_SYO_POINT_CAMPAIGN).DefaultCellStyle.Format = "#,##0"
                    ' 表示
                    .Columns(COLUMN_SYO_KEYID).Visible = False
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
                    .Columns(COLUMN_SYO_KANA).Visible = False '略称と名前は統合

                ' Course layout: the weekday flag columns and IDs are hidden, and only the summary
                ' columns are shown.
                Case "MstDeliveryCourse"

                    ' カラムタイトル設定
                    .Columns(COLUMN_D_COURSE_ID).HeaderText = "コースID"
                    .Columns(COLUMN_D_COURSE_CD).HeaderText = "コースコード"
                    ' The shop column gets a caption but no width; it is hidden below.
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
                    ' カラム幅
                    .Columns(COLUMN_D_COURSE_ID).Width = 150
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
                    ' カラム編集可否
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
                    ' 表示
                    .Columns(COLUMN_D_COURSE_ID).Visible = False
                    .Columns(COLUMN_D_COURSE_SHOPCD).Visible = False
                    ' Its cells are still filled by the data source even though the column is
                    ' never shown.
                    .Columns(COLUMN_D_COURSE_H_ID).Visible = False '表示しないが必要
                    .Columns(COLUMN_D_COURSE_MON).Visible = False
                    .Columns(COLUMN_D_COURSE_TUE).Visible = False
                    .Columns(COLUMN_D_COURSE_WED).Visible = False
                    .Columns(COLUMN_D_COURSE_THU).Visible = False
                    .Columns(COLUMN_D_COURSE_FRI).Visible = False
                    .Columns(COLUMN_D_COURSE_SAT).Visible = False
                    .Columns(COLUMN_D_COURSE_SUN).Visible = False
                    .Columns(COLUMN_D_COURSE_NICKNAME).Visible = False '略称と名前は統合
                    ' リサイズ不可
                    .Columns(COLUMN_D_COURSE_CD).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_NAME).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_NICKNAME).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_DAYNAME).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_EMP_CD).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_EMP_NM).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_EMP_START).Resizable = DataGridViewTriState.False
                    .Columns(COLUMN_D_COURSE_COMMENT).Resizable = DataGridViewTriState.False


                    '初回にカレントセル設定
                    If .CurrentCell Is Nothing And .RowCount > 0 Then

                        .CurrentCell = .Rows(0).Cells(COLUMN_D_COURSE_CD)

                    End If
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Moves the current cell to the first row (blnValue True, key F1) or the last row (False, key
    ''' F2) while keeping the current column. With 10 rows and the cursor in column 3, False moves
    ''' it to column 3, row 9.
    ''' </summary>
    Private Sub pis_GridCurrentPosMove(ByRef dtvObj As DataGridView, ByVal blnValue As Boolean)

        '行数が0の時、処理を行わない
        If dtvObj.Rows.Count <= 0 Then

            Exit Sub

        End If

        ' Without a current cell there is no column to keep, so no move is made.
        If dtvObj.CurrentCell Is Nothing Then

            Exit Sub

        End If


        If blnValue Then

            dtvObj.CurrentCell = dtvObj(dtvObj.CurrentCell.ColumnIndex, 0)

        Else

            dtvObj.CurrentCell = dtvObj(dtvObj.CurrentCell.ColumnIndex, dtvObj.Rows.Count - 1)

        End If

    End Sub

    ''' <summary>
    ''' F3 search. It builds the condition from the search controls, drops the checkbox column in
    ''' multi-select mode, then hands the condition to PS_Case_Search.
    ''' </summary>
    Private Sub PS_F3()

        Dim strWhere As String = ""
        Dim intColIndex As Integer = 0

        ' The F3 key calls this directly, so this check is what stops the key from working while
        ' the button is disabled.
        If btnF3.Enabled = False Then
            Exit Sub
        End If

        ' The condition is read from the controls before the grid is changed.
        strWhere = PF_Case_SQLWhere()

        'チェックカラム削除
        If pblnMultiSelect = True Then

            ' Removing by name throws when the column is absent, so this depends on the checkbox
            ' having been added before.
            dtgDaityo.Columns.Remove(COLUMN_CHECKBOX)

        End If

        PS_Case_Search(strWhere, False)

    End Sub

    ''' <summary>
    ''' F4 reset: puts the search method and the tax category back to their first entries, drops the
    ''' checkbox column, then searches with only the default condition. The text box, the supplier,
    ''' assortment and search category combos, and the branch box are not cleared here.
    ''' </summary>
    Private Sub PS_F4()

        Dim strDefaultWhere As String = ""

        If btnF4.Enabled = False Then
            Exit Sub
        End If

        cmbSearchWay.SelectedIndex = 0
        '検索項目初期化
        If cmbTaxKubun.Visible Then
            cmbTaxKubun.SelectedIndex = 0
        End If

        'チェックカラム削除
        If pblnMultiSelect = True Then

            dtgDaityo.Columns.Remove(COLUMN_CHECKBOX)

        End If

        '検索する
        '枝番なしも表示しない状態で商品検索の場合
        If pstrTableName = "MstSyohin" And pblnBranchNoVisibleFlg = False Then

            ' The fragment begins with " AND ", so it is added after conditions the search already
            ' has. It keeps only rows whose S.Branch_CD is '00'; for the course table the
            ' condition stays empty.
            strDefaultWhere = " AND S.Branch_CD = '00'"

        End If
        PS_Case_Search(strDefaultWhere, False)

    End Sub

    ''' <summary>
    ''' F9 confirm. In multi-select mode at least one ticked row is required; otherwise the form
    ''' closes with OK. This method does not check btnF9.Enabled itself; the key handler checks it
    ''' before calling.
    ''' </summary>
    Private Sub PS_F9()

        'チェックカラム選択
        If pblnMultiSelect = True Then

            ' When the check helper does not return True, a message is shown and the dialog stays
            ' open with no DialogResult set.
            If Not pifb_GridItemCheckedSelect(dtgDaityo, COLUMN_CHECKBOX) = True Then

                'メッセージボックス表示
                Call GS_OkOnlyInfoMSG(MSG_NOT_CHECK)
                Exit Sub

            End If

        End If

        ' DialogResult is set before Close so the caller of ShowDialog receives OK.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' F12 cancel. It returns No rather than Cancel, so callers must test for No, and no Enabled
    ''' check applies.
    ''' </summary>
    Private Sub PS_F12()

        'フォームを閉じるが木場戻り値のみNoとする
        Me.DialogResult = System.Windows.Forms.DialogResult.No
        Me.Close()

    End Sub

#Region "キーダウンイベント"
    ''' <summary>
    ''' Central key handler that maps function, arrow and Enter keys onto the actions above. For F1,
    ''' F2, F3, F9 and F12 it moves focus to the matching button before acting; F4, F5 and F6 leave
    ''' focus where it is.
    ''' </summary>
    Private Sub PS_KeyDownEvent(ByVal sender As Object, ByVal e As KeyEventArgs)

        Select Case e.KeyCode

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

                ' F5 ticks and F6 clears the checkbox column on every row, passing the checkbox
                ' column name to the helper.
                PS_GridItemAllselect(dtgDaityo, COLUMN_CHECKBOX, True)

            Case Keys.F6

                PS_GridItemAllselect(dtgDaityo, COLUMN_CHECKBOX, False)

            Case Keys.F9

                ' PS_F9 has no Enabled check of its own, so this test is what keeps a disabled F9
                ' button from confirming through the key.
                If btnF9.Enabled Then

                    btnF9.Focus()
                    PS_F9()

                End If

            Case Keys.F12

                btnF12.Focus()
                PS_F12()

            ' Down moves the grid row only when neither the grid nor any combo has focus, because
            ' those controls already use the arrow keys; handling the key here too would move
            ' twice or change a combo's selection.
            Case Keys.Down

                'グリッド、コンボボックス両方から、かつ最終行要の処理
                If dtgDaityo.Focused = False And cmbSearchWay.Focused = False And cboAssortName.Focused = False And cboSupplierName.Focused = False And cboSBunruiName.Focused = False And cmbTaxKubun.Focused = False Then
                    PS_KeyDown()

                End If

            Case Keys.Up

                'グリッド、コンボボックス両方から、かつ最終行要の処理
                If dtgDaityo.Focused = False And cmbSearchWay.Focused = False And cboAssortName.Focused = False And cboSupplierName.Focused = False And cboSBunruiName.Focused = False And cmbTaxKubun.Focused = False Then
                    'テーブルのカレント移動処理
                    PS_KeyUP()

                End If

            ' Enter steps focus through the search controls in this order: search text, search
            ' method, tax category, supplier, assortment, search category, branch number, then the
            ' F3 button. Because this is an ElseIf chain, one Enter moves exactly one step;
            ' separate Ifs would pass focus along the whole chain at once.
            Case Keys.Enter

                If txtSearchItem.Focused Then
                    '検索区分に移動
                    cmbSearchWay.Focus()

                ElseIf cmbSearchWay.Focused Then
                    '消費税区分に移動
                    cmbTaxKubun.Focus()

                ElseIf txtEdaNo.Focused Then
                    btnF3.Focus()

                ElseIf cmbTaxKubun.Focused Then
                    '仕入先区分に移動
                    cboSupplierName.Focus()

                ElseIf cboSupplierName.Focused Then
                    'アソート区分に移動
                    cboAssortName.Focus()

                ElseIf cboSBunruiName.Focused Then
                    '枝番に移動
                    txtEdaNo.Focus()

                ElseIf cboAssortName.Focused Then
                    '検索分類区分に移動
                    cboSBunruiName.Focus()
                    Exit Select

                End If
        End Select

    End Sub
#End Region

    ''' <summary>
    ''' Moves the current cell up one row in the same column and stays put on the first row. When no
    ''' cell is current, reading RowIndex throws, and the Catch swallows that so the key does
    ''' nothing.
    ''' </summary>
    Private Sub PS_KeyUP()
        'カレントセルを１つ上の行へ移動します。

        Try
            If dtgDaityo.CurrentCell.RowIndex - 1 >= 0 Then
                dtgDaityo.CurrentCell = dtgDaityo(dtgDaityo.CurrentCell.ColumnIndex, dtgDaityo.CurrentCell.RowIndex - 1)
            End If
        Catch exp As Exception
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Moves the current cell down one row in the same column. With 5 rows and the cursor on row 4,
    ''' 4 + 1 is not below 5, so it stays on the last row. A missing current cell is swallowed by
    ''' the Catch, as in PS_KeyUP.
    ''' </summary>
    Private Sub PS_KeyDown()
        'カレントセルを１つ下の行へ移動します。

        Try
            If dtgDaityo.CurrentCell.RowIndex + 1 < dtgDaityo.Rows.Count Then
                dtgDaityo.CurrentCell = dtgDaityo(dtgDaityo.CurrentCell.ColumnIndex, dtgDaityo.CurrentCell.RowIndex + 1)
            End If
        Catch exp As Exception
            Err.Clear()
        End Try

    End Sub

End Class
