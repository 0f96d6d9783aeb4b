' Collects the conditions for four customer-list reports and sends them to clsPrintReportsMain for
' preview. The user picks a report kind, a base date, a shop (only when g_MltiBasedFlg is set),
' optional delivery courses and one or more products. Products and courses go into two
' DataGridViews, either by typing a code that is looked up with an ODBC query (PS_SearchSyohin,
' PS_SearchDelivery) or by picking several rows in frmDataSearchXGA. Typed product lookups leave
' their result in p_SyohinInfo, which the add button then copies into the grid. intInputYMD holds
' the last accepted base date: it is the fallback when a date entry is invalid and the date sent
' with the report. PS_JokenSet, reached from F9 or its button, checks that the lists are not empty
' and copies the grid IDs into a ReportPrintInfo before calling PrintOut.
Imports System.Math
Imports System.Data.SqlClient
Imports System.Text.Encoding
''' <summary>
''' 帳票出力
''' </summary>
Public Class frmOutputCSV

    '------------------------------------------------------------------------------
    '　機能：定数定義
    '------------------------------------------------------------------------------
    ''抽出条件ボタン
    Private Const BTN_LEFT As String = "対象商品契約顧客リスト"         ''対象商品を契約している顧客
    ''' <summary>
    ''' These texts serve two purposes: they are the radio button captions set in frmOutputCSV_Load,
    ''' and they are the report titles written to lbl_ReportTitle when a button is checked.
    ''' </summary>
    Private Const BTN_CENTER As String = "切替後修正が必要な顧客リスト"     ''対象商品を変更している顧客
    ''' <summary>
    ''' BTN_RIGHT contains a line break so the radio caption wraps, which is why
    ''' rdo_CSV_CheckedChanged writes the same title as a one-line literal.
    ''' </summary>
    Private Const BTN_RIGHT As String = "対象商品を複数契約している" & vbNewLine & "顧客リスト"         ''対象商品が複数
    Private Const BTN_NO_UP_CLIENT As String = "切替処理対象外顧客リスト"  ''変更対象外リスト

    '対象商品リスト（列名）
    Private Const CELL_SYOHIN_DEL As String = "col_ChkDelete"    '削除
    ''' <summary>
    ''' Each CELL_ constant is a DataGridView column name, and rows are read and written through
    ''' Cells(name). Renaming a grid column therefore also needs this constant changed.
    ''' </summary>
    Private Const CELL_SYOHIN_SYO_ID As String = "col_SyohinID"    '対象商品ID
    Private Const CELL_SYOHIN_SYO_CD As String = "col_SyohinCD"    '対象商品コード
    Private Const CELL_SYOHIN_BRA_CD As String = "col_BranchCD"     '枝番
    Private Const CELL_SYOHIN_SYO_NAME As String = "col_SyohinName"    '商品名
    ''' <summary>
    ''' The report only uses the product ID column; code, branch, name and price cells are for
    ''' display.
    ''' </summary>
    Private Const CELL_SYOHIN_SYO_PRICE As String = "col_Price"        '商品単価

    '配達コースリスト（列名）
    Private Const CELL_DELIVERY_DEL As String = "col_Deli_DelCheck" '削除
    ''' <summary>
    ''' PF_DoubleCheck_Course and PS_JokenSet read back only the course ID column.
    ''' </summary>
    Private Const CELL_DELIVERY_DELI_ID As String = "col_Deli_CourseID"     '配達コースID
    Private Const CELL_DELIVERY_DELI_CD As String = "col_Deli_CourseCD"   '配達コースコード
    Private Const CELL_DELIVERY_DELI_NAME As String = "col_Deli_CourseName"    '配達コース名
    Private Const CELL_DELIVERY_DELI_SHOP_ID As String = "col_Deli_ShopID"    '店舗ID

    '------------------------------------------------------------------------------
    '　機能：構造体定義
    '------------------------------------------------------------------------------

    ''商品情報に関する構造体
    Private Structure SyohinInfo
        ''' <summary>
        ''' Result of one product lookup. An empty instance (ID 0, strings Nothing) means no product
        ''' was found, and txt_Syohin_Leave tells the cases apart with intSyohinID &gt; 0.
        ''' </summary>
        Dim intSyohinID As Integer      '対象商品ID
        Dim strSyohinCD As String       '商品CD
        Dim strBranchCD As String       '商品枝番
        Dim strSyohinName As String    '商品名
        Dim intShopID As Integer        '店舗ID
        Dim intPrice As Integer        '商品単価
    End Structure

    ''配達コースに関する構造体
    Private Structure DeliveryInfo
        ''' <summary>
        ''' Result of one course lookup by PS_SearchDelivery; only ID, code and name are filled.
        ''' </summary>
        Dim intDeliveryID As Integer    '配達コースID
        Dim strDeliveryCD As String     '配達コースコード
        Dim strDeliveryName As String    '配達コース名
        Dim intShopID As Integer        '店舗ID
    End Structure

    '基準年月日
    Private intInputYMD As Integer                  '入力された基準日（退避用）

    ''' <summary>
    ''' Last product looked up from the code and branch boxes. btn_SetSyohin_Click adds this value
    ''' without querying again, so txt_Syohin_Leave must have refreshed it before the button is
    ''' used.
    ''' </summary>
    Private p_SyohinInfo As SyohinInfo           '商品情報
    Private p_DeliveryInfo As DeliveryInfo         '配達コース情報
    ''' <summary>
    ''' Text a control held when it gained focus, saved by txt_Enter; txt_Syohin_Leave puts it back
    ''' when a code or branch box is left blank.
    ''' </summary>
    Private p_strTemp As String = ""
    ''' <summary>
    ''' Filled by frmDataSearchXGA with the products the user picked, then walked once to add the
    ''' ones not yet listed.
    ''' </summary>
    Private p_SyohinInfo_Search() As frmDataSearchXGA.usrSearchResultSyohin  'データ検索画面用
    ''' <summary>
    ''' Course picks from the search dialog; set back to Nothing after they have been added to the
    ''' grid.
    ''' </summary>
    Private p_CourseInfo_Search() As frmDataSearchXGA.usrSearchResultCourse  'データ検索画面用

#Region "フォームロード"
    '------------------------------------------------------------------------------
    '　機能：フォームロード時初期処理
    '　引数：なし
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub frmOutputCSV_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '-------------------------------------------------------------------------
        '　初期処理
        '-------------------------------------------------------------------------
        Text = Text & " [ " & gstrShopName & " ] "      'ヘッダーバーへの表示
        ' In the data-source mode tested here the F8 button and label are hidden. The key handler
        ' and btn_F8_Click test the same literal, so F8 cannot close the form in that mode.
        If g_strDataSource = "DMC For Access" Then          'ACCESS時はF8非表示
            lbl_F8.Visible = False
            btn_F8.Visible = False
        End If


        '-------------------------------------------------------------------------
        '　画面初期化
        '-------------------------------------------------------------------------
        '全店モードの時は店舗選択付きのパネルを表示する（それ以外は基準年月日のみ）
        If g_MltiBasedFlg = True Then
            ' Only one of the two panels is shown. g_MltiBasedFlg also decides which date box (_M
            ' or _S) is the visible one, which PS_MoveReturn relies on.
            pnl_MShop.Visible = True
            pnl_SShop.Visible = False
        Else
            pnl_MShop.Visible = False
            pnl_SShop.Visible = True
        End If

        ''本日の日付を基準年月日として使用する。
        If g_MltiBasedFlg = True Then
            ' The base date starts as today. intInputYMD keeps its integer form so that an invalid
            ' edit can later be rolled back through GF_IntToDate.
            Mtxt_ChangeYMD_M.Text = Format(Now, "yyyy/MM/dd")
            intInputYMD = GF_DateToInt(Mtxt_ChangeYMD_M.Text, enuChangeYMD.ChangeYYYYMMDD) 'データチェク用に保管
        Else
            Mtxt_ChangeYMD_S.Text = Format(Now, "yyyy/MM/dd")
            intInputYMD = GF_DateToInt(Mtxt_ChangeYMD_S.Text, enuChangeYMD.ChangeYYYYMMDD) 'データチェク用に保管
        End If

        ' PS_SetWeekName parses both date boxes, not only the visible one, because it updates both
        ' weekday labels.
        PS_SetWeekName()   '曜日の表示

        ''オプションボタンの説明を設定する
        rdo_PriceClient.Text = BTN_LEFT
        ' Captions come from the BTN_ constants, so they match the titles shown when each button
        ' is checked.
        rdo_ChangeClient.Text = BTN_CENTER
        rdo_MultipleClient.Text = BTN_RIGHT
        rdo_NotChangeClient.Text = BTN_NO_UP_CLIENT

        ' Passes cbo_ShopName and MST_SHOP to the shared master helper. PS_JokenSet later reads
        ' the selected item's "Shop_ID" column, and the shop code handlers use its "Shop_CD"
        ' column.
        GF_Get_MstInfoWithCD(enuMstName.MST_SHOP, cbo_ShopName, 1, False, 0)
        ''新しく設定した条件を表示する。
        PS_Init()


    End Sub

#End Region

#Region "フォームイベント"

    '------------------------------------------------------------------------------
    '　機能：入力コントロールフォーカス取得時の処理
    '　引数：1.sender     :トリガーオブジェクト
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub txt_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_DeliveryCD.Enter, txt_BranchCD.Enter, txt_ShopCD.Enter, txt_SyohinCD.Enter, Mtxt_ChangeYMD_S.Enter, Mtxt_ChangeYMD_M.Enter

        '-------------------------------------------------------------------------
        '　日付変更時にデータチェック用に退避
        '-------------------------------------------------------------------------
        p_strTemp = sender.text

        '-------------------------------------------------------------------------
        '　処理開始
        '-------------------------------------------------------------------------

        ''set backcolor 
        txt_SyohinCD.BackColor = Color.White
        ' Every entry box is reset to white and the focused one is then painted aqua, so only the
        ' current field stays highlighted even though most Leave handlers leave their colour
        ' alone.
        txt_BranchCD.BackColor = Color.White
        txt_ShopCD.BackColor = Color.White
        txt_DeliveryCD.BackColor = Color.White
        Mtxt_ChangeYMD_S.BackColor = Color.White
        Mtxt_ChangeYMD_M.BackColor = Color.White

        ''make target color
        sender.BackColor = Color.Aqua

        '-------------------------------------------------------------------------
        '　基準年月日の場合
        '-------------------------------------------------------------------------
        If sender.name = "Mtxt_ChangeYMD_M" Then
            '日付のテキストボックスの場合はデータチェック用に基準日を退避
            intInputYMD = GF_DateToInt(Mtxt_ChangeYMD_M.Text, enuChangeYMD.ChangeYYYYMMDD)
        End If

        ' For either date box, the date held on entry becomes the fallback that the Leave and
        ' Validating handlers restore if the edited text is not a date.
        If sender.name = "Mtxt_ChangeYMD_S" Then
            '日付のテキストボックスの場合はデータチェック用に基準日を退避
            intInputYMD = GF_DateToInt(Mtxt_ChangeYMD_S.Text, enuChangeYMD.ChangeYYYYMMDD)
        End If

        ''すべて選択状態にする
        sender.SelectAll()

    End Sub

    '------------------------------------------------------------------------------
    '　機能：フォーム全体でのキー押下時の処理
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub FrmChangeSyohin_KeyDown(ByVal sender As System.Object, _
                                        ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        '-------------------------------------------------------------------------
        '　F*押下時処理
        '-------------------------------------------------------------------------
        'ファンクションキー押下判定
        Select Case e.KeyCode
            ' Each function key first moves focus to its footer button. The field being edited
            ' then loses focus, so its Leave and Validating handlers run before the action.
            Case Keys.F8 '戻る
                btn_F8.Focus()
                ' The focus move still happens in this data-source mode, but closing is skipped,
                ' matching the hidden F8 button.
                If g_strDataSource = "DMC For Access" Then  'ACCESS時はF8無効とする
                    Exit Sub
                End If
                Me.Close()
            ' F9 follows the same path as the preview button.
            Case Keys.F9 'プレビュー
                btn_F9.Focus()
                PS_JokenSet()
            Case Keys.F12 '終了
                btn_F12.Focus()
                '閉じる
                Me.DialogResult = System.Windows.Forms.DialogResult.Abort
                ' F12 sets the dialog result to Abort and disposes the form directly, the same as
                ' btn_F12_Click.
                Me.Dispose()
        End Select

    End Sub

#End Region

#Region " フッター部ボタン押下処理 "

    '------------------------------------------------------------------------------
    '　機能：画面を閉じる
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub btn_F8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_F8.Click
        ' Same data-source test as the F8 key, so this button never closes the form in that mode.
        If g_strDataSource = "DMC For Access" Then  'ACCESS時はF8無効とする
            Exit Sub
        End If
        Me.Close()
    End Sub

    '------------------------------------------------------------------------------
    '　機能：出力条件を設定してプレビューを行う
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub btn_F9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_F9.Click
        ' All checks and report setup are in PS_JokenSet, which the F9 key also calls.
        PS_JokenSet()
    End Sub

    '------------------------------------------------------------------------------
    '　機能：閉じる
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub btn_F12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_F12.Click
        ' When the form was opened with ShowDialog, the caller receives Abort as the result.
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.Dispose()
    End Sub

#End Region

#Region " ラジオボタン関連処理 "
    '------------------------------------------------------------------------------
    '　機能：radioボタンのチェンジ
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub rdo_Shop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_SelectShop.CheckedChanged, _
                                                                                                           rdo_AllShop.CheckedChanged
        ''全店にチェックが入っている時はコンボとCDテキストを入力不可にする
        ''店舗未指定はデータエラーになる
        If rdo_AllShop.Checked Then
            ' With all shops selected, the shop code and combo are disabled, and PS_JokenSet sends
            ' -1 as the shop ID instead of reading the combo.
            txt_ShopCD.Enabled = False
            cbo_ShopName.Enabled = False
        Else
            txt_ShopCD.Enabled = True
            cbo_ShopName.Enabled = True
        End If

    End Sub

    '------------------------------------------------------------------------------
    '　機能：radioボタンのチェンジ
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub rdo_CSV_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_PriceClient.CheckedChanged, _
                                                                                                           rdo_ChangeClient.CheckedChanged, _
                                                                                                           rdo_MultipleClient.CheckedChanged, _
                                                                                                           rdo_NotChangeClient.CheckedChanged

        ''背景色一旦ノーマルにする
        rdo_PriceClient.BackColor = SystemColors.Control
        ' All four report buttons return to the normal colour before the sender is painted, so at
        ' most one of them is highlighted.
        rdo_ChangeClient.BackColor = SystemColors.Control
        rdo_MultipleClient.BackColor = SystemColors.Control
        rdo_NotChangeClient.BackColor = SystemColors.Control

        ''条件によって
        ''チェックされたオブジェクトを見定めて、色と名称(タイトルコメントとコメントの代入）を変える
        Select Case sender.name
            ' Each case sets the highlight, the title and a multi-line description. For this
            ' report the description limits output to contracts not yet stopped at the base date.
            Case "rdo_PriceClient"
                rdo_PriceClient.BackColor = Color.SkyBlue
                lbl_ReportTitle.Text = BTN_LEFT
                lbl_ReportDetail.Text = vbNewLine & _
                                        "対象商品を契約している顧客を出力します。" & vbNewLine & _
                                        "ただし、基準年月日時点で停止されていない" & vbNewLine & _
                                        "契約が対象です。" & vbNewLine & _
                                        vbNewLine & vbNewLine

            ' The change list covers customers whose contracts change on a date after the base
            ' date.
            Case "rdo_ChangeClient"
                rdo_ChangeClient.BackColor = Color.SkyBlue
                lbl_ReportTitle.Text = BTN_CENTER
                lbl_ReportDetail.Text = vbNewLine & _
                                        "切替処理により本数が変更されている" & vbNewLine & _
                                        "可能性がある顧客です。" & vbNewLine & _
                                        "基準日より未来の日付で契約を変更している顧客が" & vbNewLine & _
                                        "表示されますので、ご確認下さい。" & vbNewLine & _
                                        vbNewLine

            Case "rdo_MultipleClient"
                rdo_MultipleClient.BackColor = Color.SkyBlue
                ' Uses the one-line wording of BTN_RIGHT because that constant carries a line
                ' break for the radio caption.
                lbl_ReportTitle.Text = "対象商品を複数契約している顧客リスト"

                lbl_ReportDetail.Text = vbNewLine & _
                                        "対象商品を複数指定しており、対象商品を" & vbNewLine & _
                                        "複数契約している顧客を出力します。" & vbNewLine & _
                                        vbNewLine & _
                                        vbNewLine & _
                                        vbNewLine

            ' This is the only report for which PS_JokenSet sets blnAfterCheck to True.
            Case "rdo_NotChangeClient"
                rdo_NotChangeClient.BackColor = Color.SkyBlue
                lbl_ReportTitle.Text = BTN_NO_UP_CLIENT
                lbl_ReportDetail.Text = vbNewLine & _
                                        "配達方法が「隔週」、「週指定」、「二週飛び」、" & vbNewLine & _
                                        "「三週飛び」、「四週飛び」で商品を契約している顧客" & vbNewLine & _
                                        "及び　スポット品を契約している顧客を出力します。" & vbNewLine & _
                                        vbNewLine & _
                                        vbNewLine

            ' Any other sender clears both the title and the description.
            Case Else
                lbl_ReportTitle.Text = ""
                lbl_ReportDetail.Text = ""
        End Select


    End Sub

    '------------------------------------------------------------------------------
    '　機能：radioボタンのチェンジ
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub rdo_Syohin_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_NormalSyohin.CheckedChanged, _
                                                                                                              rdo_SpotSyohin.CheckedChanged
        ''背景色一旦ノーマルにする
        rdo_NormalSyohin.BackColor = SystemColors.Control
        ' Light green marks whichever of the two product-type buttons raised the event, after both
        ' are reset.
        rdo_SpotSyohin.BackColor = SystemColors.Control

        ''条件によって
        ''チェックされたオブジェクトを見定めて、色を変える
        Select Case sender.name
            Case "rdo_NormalSyohin"
                rdo_NormalSyohin.BackColor = Color.LightGreen

            Case "rdo_SpotSyohin"
                rdo_SpotSyohin.BackColor = Color.LightGreen
        End Select
    End Sub

    '------------------------------------------------------------------------------
    '　機能：radioボタンのチェンジ
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub rdo_Kaiyaku_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_Kaiyaku_IN.CheckedChanged, _
                                                                                                              rdo_Kaiyaku_OUT.CheckedChanged
        ''背景色一旦ノーマルにする
        rdo_Kaiyaku_IN.BackColor = SystemColors.Control
        ' Light cyan marks whichever of the two buttons raised the event, after both are reset.
        rdo_Kaiyaku_OUT.BackColor = SystemColors.Control

        ''条件によって
        ''チェックされたオブジェクトを見定めて、色を変える
        Select Case sender.name
            Case "rdo_Kaiyaku_IN"
                rdo_Kaiyaku_IN.BackColor = Color.LightCyan

            Case "rdo_Kaiyaku_OUT"
                rdo_Kaiyaku_OUT.BackColor = Color.LightCyan
        End Select
    End Sub

    ''' <summary>
    ''' Shows the course entry panel only when specific courses are chosen. The grid keeps its rows
    ''' while the panel is hidden, but PS_JokenSet sends no course IDs while rdo_Course_All is
    ''' checked.
    ''' </summary>
    Private Sub rdo_CourseSelect_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_Course_All.CheckedChanged, _
                                                                                                                    rdo_Course_Select.CheckedChanged
        Select Case sender.name
            Case "rdo_Course_All"
                pnl_Delivery.Visible = False
            Case "rdo_Course_Select"
                pnl_Delivery.Visible = True

        End Select
    End Sub

    ''' <summary>
    ''' Keeps the three report buttons mutually exclusive by hand: all three are cleared and the
    ''' clicked one is checked again. This raises CheckedChanged and refreshes the title and
    ''' description. rdo_NotChangeClient is not part of this handler.
    ''' </summary>
    Private Sub rdo_PriceClient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdo_PriceClient.Click, rdo_MultipleClient.Click, rdo_ChangeClient.Click
        rdo_PriceClient.Checked = False
        rdo_MultipleClient.Checked = False
        rdo_ChangeClient.Checked = False
        sender.checked = True
    End Sub

#End Region

#Region " テキスト関連処理 "
    '------------------------------------------------------------------------------
    '　機能：フォーカス外れた時の処理(店舗CD用)
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub txt_ShopCD_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_ShopCD.Leave
        ' The highlight is cleared when leaving this box. The shared helper receives the code box,
        ' the combo, the "Shop_CD" column and the "000" format.
        sender.BackColor = Color.White                                                                  'Set BackColor
        GS_TextBoxLeave(txt_ShopCD, cbo_ShopName, "Shop_CD", "000")        '共通ルーチン
    End Sub


    '------------------------------------------------------------------------------
    '　機能：店舗コンボ選択変更時の処理
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub cbo_ShopName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbo_ShopName.SelectedIndexChanged
        ' Uses the same "Shop_CD" column name as txt_ShopCD_Leave for the shared helper.
        GS_ComboSelectIndexChange(txt_ShopCD, cbo_ShopName, "Shop_CD")     '共通ルーチン
    End Sub

    '------------------------------------------------------------------------------
    '　機能：対象商品ダブルクリック
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub txt_Syohin_DoubleClick(ByVal sender As Object, _
                                      ByVal e As System.EventArgs) _
    Handles txt_BranchCD.DoubleClick, txt_SyohinCD.DoubleClick
        ' Opens the product search dialog from either code box. On OK, the picked products come
        ' back as an array, each one not yet listed is appended, and skipped duplicates are
        ' reported once after the dialog is disposed.
        Dim DataSearch As New frmDataSearchXGA
        Dim i As Integer = 0
        Dim blnDoubleCheck As Boolean = False

        '-------------------------------------------------------------------------
        '　検索画面立ち上げ
        '-------------------------------------------------------------------------
        If DataSearch.ShowDialog("MstSyohin", True, 1, "", True) = Windows.Forms.DialogResult.OK Then
            '選択された内容をテキストコントロールに反映する
            DataSearch.GF_Case_GetMultiSyohinSelectItem(p_SyohinInfo_Search)

            '-------------------------------------------------------------------------
            '　データがあった場合
            '-------------------------------------------------------------------------
            For i = 0 To p_SyohinInfo_Search.Length - 1

                ''ダブルクリックチェック
                If PF_DoubleCheck(p_SyohinInfo_Search(i).intSyohinID) = True Then
                    dgv_FromSyohinList.Rows.Add()
                    With dgv_FromSyohinList.Rows(dgv_FromSyohinList.RowCount - 1)
                        .Cells(CELL_SYOHIN_SYO_ID).Value = p_SyohinInfo_Search(i).intSyohinID       '商品ID
                        .Cells(CELL_SYOHIN_SYO_CD).Value = p_SyohinInfo_Search(i).strSyohinCD       '商品コード
                        .Cells(CELL_SYOHIN_SYO_NAME).Value = p_SyohinInfo_Search(i).strSyohinName     '商品名
                        .Cells(CELL_SYOHIN_BRA_CD).Value = p_SyohinInfo_Search(i).strSyohinBranchCD       '商品
                        ' Price is shown with a leading backslash, which displays as the yen sign
                        ' in Japanese fonts, and with thousands separators: 1200 becomes \1,200.
                        .Cells(CELL_SYOHIN_SYO_PRICE).Value = "\" & Format(p_SyohinInfo_Search(i).intPrice, "#,##0") '商品単価
                    End With
                Else
                    blnDoubleCheck = True
                End If
            Next
            '--------------------------------------------------------------------------
            PS_Init(False)
            ' PS_Init(False) has just cleared only the code, branch, name and price fields,
            ' keeping both grids and all options. Focus returns to the code box for the next
            ' entry.
            txt_SyohinCD.Focus()
        End If
        DataSearch.Dispose()

        If blnDoubleCheck Then
            GS_OkOnlyInfoMSG("既にリストに存在している商品の追加はスキップされました。")
        End If

    End Sub

    '------------------------------------------------------------------------------
    '　機能：商品追加ボタンにフォーカスが来ている時のEnterキー押下処理
    '　　　：商品コードが正常に入力されているかをチェックし、入力されていれば
    '　　　：検索処理を行う
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub btn_SetSyohin_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btn_SetSyohin.KeyDown
        Dim i As Integer = 0
        ''エンターが押されたら。。
        If e.KeyCode = Keys.Return Then
            ''商品名が入っていれば次の動作へ
            If Trim(lbl_SyohinName.Text) <> "" Then

                ' Enter on the add button runs the lookup again from the current boxes, so the
                ' added row matches the code and branch shown rather than an older p_SyohinInfo.
                PS_SearchSyohin(txt_SyohinCD.Text, txt_BranchCD.Text, p_SyohinInfo)

                ''もし既にリストの中に追加されていれば追加しない
                For i = 0 To dgv_FromSyohinList.RowCount - 1
                    ' The loop uses i as a found flag. Exit For leaves i at -1, while a loop that
                    ' runs out leaves i at RowCount: with two rows and no match, i ends as 2 and
                    ' the row is added.
                    If dgv_FromSyohinList.Rows(i).Cells(CELL_SYOHIN_SYO_ID).Value = p_SyohinInfo.intSyohinID Then
                        i = -1
                        Exit For
                    End If
                Next
                If i <> -1 Then
                    dgv_FromSyohinList.Rows.Add()


                    With dgv_FromSyohinList.Rows(dgv_FromSyohinList.RowCount - 1)
                        .Cells(CELL_SYOHIN_SYO_ID).Value = p_SyohinInfo.intSyohinID       '商品ID
                        .Cells(CELL_SYOHIN_SYO_CD).Value = p_SyohinInfo.strSyohinCD       '商品コード
                        .Cells(CELL_SYOHIN_SYO_NAME).Value = p_SyohinInfo.strSyohinName     '商品名
                        .Cells(CELL_SYOHIN_BRA_CD).Value = p_SyohinInfo.strBranchCD       '商品
                        .Cells(CELL_SYOHIN_SYO_PRICE).Value = "\" & Format(p_SyohinInfo.intPrice, "#,##0") '商品単価
                    End With
                End If

                ' Only the entry fields are cleared, including when the product was already listed
                ' and nothing was added.
                PS_Init(False)

                txt_SyohinCD.Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The click path adds p_SyohinInfo as last set by txt_Syohin_Leave, without querying again. An
    ''' empty name label counts as no product, and a listed product ID is refused with a message.
    ''' </summary>
    Private Sub btn_SetSyohin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_SetSyohin.Click
        '''''商品名称が入っていなければメッセージを表示する
        If Trim(lbl_SyohinName.Text) = "" Then
            GS_OkOnlyInfoMSG("商品が入力されていません。")
            txt_SyohinCD.Focus()
            Exit Sub
            '''''もし既にリストの中に追加されていれば追加しない
        ElseIf PF_DoubleCheck(p_SyohinInfo.intSyohinID) = False Then

            GS_OkOnlyInfoMSG("同じ商品が既に追加されています。")
            txt_SyohinCD.Focus()
            Exit Sub
        End If


        dgv_FromSyohinList.Rows.Add()
        With dgv_FromSyohinList.Rows(dgv_FromSyohinList.RowCount - 1)
            ' The delete checkbox starts unchecked, so btn_Deli_Delete_Click finds a Boolean in
            ' it.
            .Cells(CELL_SYOHIN_DEL).Value = False 'チェック
            .Cells(CELL_SYOHIN_SYO_ID).Value = p_SyohinInfo.intSyohinID       '商品ID
            .Cells(CELL_SYOHIN_SYO_CD).Value = p_SyohinInfo.strSyohinCD       '商品コード
            .Cells(CELL_SYOHIN_BRA_CD).Value = p_SyohinInfo.strBranchCD       '枝番
            .Cells(CELL_SYOHIN_SYO_NAME).Value = p_SyohinInfo.strSyohinName     '商品名称
            .Cells(CELL_SYOHIN_SYO_PRICE).Value = p_SyohinInfo.intPrice '商品単価
        End With

        PS_Init(False)

        txt_SyohinCD.Focus()

    End Sub

    ''' <summary>
    ''' Course version of txt_Syohin_DoubleClick: picked courses not yet listed are added,
    ''' duplicates are reported once, and the pick array is reset to Nothing after the loop.
    ''' </summary>
    Private Sub txt_DeliveryCD_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_DeliveryCD.DoubleClick
        Dim DataSearch As New frmDataSearchXGA
        Dim i As Integer = 0
        Dim blnDoubleCheck As Boolean = False

        '-------------------------------------------------------------------------
        '　検索画面立ち上げ
        '-------------------------------------------------------------------------
        If DataSearch.ShowDialog("MstDeliveryCourse", True, 1, "", True) = Windows.Forms.DialogResult.OK Then
            DataSearch.GF_Case_GetMultiCourseSelectItem(p_CourseInfo_Search)

            For i = 0 To p_CourseInfo_Search.Length - 1

                If PF_DoubleCheck_Course(p_CourseInfo_Search(i).intDeliveryID) = True Then
                    dgv_DeliveryInfo.Rows.Add()
                    With dgv_DeliveryInfo.Rows(dgv_DeliveryInfo.RowCount - 1)
                        .Cells(CELL_DELIVERY_DELI_ID).Value = p_CourseInfo_Search(i).intDeliveryID       '配達コースID
                        .Cells(CELL_DELIVERY_DELI_CD).Value = p_CourseInfo_Search(i).strDeliveryCD       '配達コースコード
                        .Cells(CELL_DELIVERY_DELI_NAME).Value = p_CourseInfo_Search(i).strDeliveryName     '配達コース名
                    End With

                Else
                    blnDoubleCheck = True
                End If
            Next

            p_CourseInfo_Search = Nothing

        End If
        DataSearch.Dispose()
        If blnDoubleCheck Then
            GS_OkOnlyInfoMSG("既にリストに存在している配達コースの追加はスキップされました。")
        End If
    End Sub

    ''' <summary>
    ''' Marking Enter as an input key lets it reach txt_KeyDown, which moves focus to the grid and
    ''' back to trigger this box's Leave lookup.
    ''' </summary>
    Private Sub txt_DeliveryCD_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles txt_DeliveryCD.PreviewKeyDown
        If e.KeyCode = Keys.Enter Then
            e.IsInputKey = True
        End If
    End Sub

    ''' <summary>
    ''' Adds the course for the typed code when the box loses focus. Non-numeric text is cleared
    ''' with a message, and numbers are padded to four digits. The course is added only when
    ''' PS_SearchDelivery finds it and it is not already listed; the code stays in the box
    ''' afterwards.
    ''' </summary>
    Private Sub txt_DeliveryCD_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txt_DeliveryCD.Leave
        ''入力されていれば。。
        If Trim(sender.text) <> "" Then
            If IsNumeric(sender.text) = False Then
                GS_OkOnlyInfoMSG("数字以外のものは入力できません。")
                sender.text = ""

                Exit Sub
            End If
            ' Converting to Integer drops leading zeros before padding, so "12" and "0012" both
            ' become "0012".
            sender.text = Format(CType(sender.text, Integer), "0000")
            ''配達コードから情報があるかを探し、無ければデータバインドは行わない
            If PS_SearchDelivery(txt_DeliveryCD.Text, p_DeliveryInfo) = True Then

                ' A course that is already listed is skipped without a message here, unlike the
                ' search dialog path.
                If PF_DoubleCheck_Course(p_DeliveryInfo.intDeliveryID) = True Then
                    dgv_DeliveryInfo.Rows.Add()

                    With dgv_DeliveryInfo.Rows(dgv_DeliveryInfo.RowCount - 1)
                        .Cells(CELL_DELIVERY_DELI_ID).Value = p_DeliveryInfo.intDeliveryID       '配達コースID
                        .Cells(CELL_DELIVERY_DELI_CD).Value = p_DeliveryInfo.strDeliveryCD       '配達コース
                        .Cells(CELL_DELIVERY_DELI_NAME).Value = p_DeliveryInfo.strDeliveryName     '配達コース名
                    End With
                End If

            End If
        End If

    End Sub

    '------------------------------------------------------------------------------
    '　機能：基準年月日が適切かどうか
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub Mtxt_ChangeYMD_Validating(ByVal sender As Object, _
                                          ByVal e As System.ComponentModel.CancelEventArgs) _
    Handles Mtxt_ChangeYMD_M.Validating, Mtxt_ChangeYMD_S.Validating

        ' One handler serves both date boxes, so both are checked whichever raised the event. An
        ' invalid box is reset to the date held in intInputYMD, and e.Cancel keeps focus in the
        ' control.
        If IsDate(Mtxt_ChangeYMD_M.Text) = False Then
            GS_OkOnlyInfoMSG("入力された日付は存在しません。" & vbNewLine & "もう一度確認してから入力をお願いします。")
            Mtxt_ChangeYMD_M.Text = GF_IntToDate(intInputYMD)
            e.Cancel = True
        End If
        If IsDate(Mtxt_ChangeYMD_S.Text) = False Then
            GS_OkOnlyInfoMSG("入力された日付は存在しません。" & vbNewLine & "もう一度確認してから入力をお願いします。")
            Mtxt_ChangeYMD_S.Text = GF_IntToDate(intInputYMD)
            e.Cancel = True
        End If
        ''曜日表示
        PS_SetWeekName()
    End Sub


    '------------------------------------------------------------------------------
    '　機能：数値のみ入力可
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub txt_Box_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt_BranchCD.KeyPress, txt_SyohinCD.KeyPress, txt_DeliveryCD.KeyPress
        ''数値のみを許可する
        e.KeyChar = GF_ChkNumOnly(e.KeyChar)
    End Sub

    '------------------------------------------------------------------------------
    '　機能：フォーカス外れた時の処理
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub Mtxt_ChangeYMD_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Mtxt_ChangeYMD_M.Leave, _
                                                                                                        Mtxt_ChangeYMD_S.Leave

        ' On a valid date, intInputYMD becomes the new fallback and the date PS_JokenSet will
        ' send. On an invalid one, the saved date is restored and focus is requested again.
        If IsDate(sender.text) = False Then
            GS_OkOnlyInfoMSG("日付を入力してください。")
            sender.text = GF_IntToDate(intInputYMD)
            sender.focus()
            Exit Sub
        Else
            intInputYMD = GF_DateToInt(sender.text, enuChangeYMD.ChangeYYYYMMDD)
            sender.text = intInputYMD
        End If
    End Sub

    '------------------------------------------------------------------------------
    '　機能：フォーカス外れた時の処理
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub txt_Syohin_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles txt_SyohinCD.Leave, txt_BranchCD.Leave

        ''未入力なら元の値に戻す
        If Trim(sender.text) = "" Then
            ' A blank code or branch box gets back the text it had on entry, and no lookup runs.
            sender.text = p_strTemp
            Exit Sub
        End If

        ' Each box is normalised before the lookup by parsing it as an Integer and zero-padding
        ' it: code "123" becomes "00123" and branch "5" becomes "05". Non-numeric code text is
        ' cleared and non-numeric branch text is reset to "00".
        Select Case sender.Name
            Case "txt_SyohinCD"

                ''商品コードであれば、対象商品の商品名等を表示する。
                '数字以外の文字を許可しない
                If IsNumeric(sender.text) = False Then
                    GS_OkOnlyInfoMSG("数字以外のものは入力できません。")
                    sender.text = ""
                    Exit Sub

                End If
                'SENDER.TextをString"00000"型に指定して書式設定を代入
                sender.text = Format(CType(sender.text, Integer), "00000")

            Case "txt_BranchCD"

                ''商品枝番であれば枝番の表示を行う。
                ''ただし商品枝番は商品コードとセットで入っていればデータを引き出してくる。
                If IsNumeric(sender.text) = False Then
                    GS_OkOnlyInfoMSG("数字以外のものは入力できません。")
                    sender.text = "00"
                    Exit Sub

                End If
                'SENDER.TextをString"00"型に指定して書式設定を代入
                sender.text = Format(CType(sender.text, Integer), "00")
        End Select

        '対象商品画面からフォーカスが外れた場合
        If Trim(txt_SyohinCD.Text) <> "" And Trim(txt_BranchCD.Text) <> "" Then
            ' The lookup runs only when both boxes have text, and its result overwrites both
            ' boxes. A code with no matching product therefore empties the code, branch and name
            ' fields. If the database cannot be opened, the previous p_SyohinInfo is shown again.
            PS_SearchSyohin(txt_SyohinCD.Text, txt_BranchCD.Text, p_SyohinInfo)

            ''見つかった値をテキストに代入していく
            txt_SyohinCD.Text = p_SyohinInfo.strSyohinCD
            txt_BranchCD.Text = p_SyohinInfo.strBranchCD
            lbl_SyohinName.Text = p_SyohinInfo.strSyohinName

            ' intSyohinID is 0 for an empty result, which is how a miss is told apart from a hit;
            ' the price label stays blank on a miss.
            If p_SyohinInfo.intSyohinID > 0 Then
                lbl_SyohinPrice.Text = "\" & Format(p_SyohinInfo.intPrice, "#,##0")
            Else
                lbl_SyohinPrice.Text = ""
            End If
        End If

    End Sub

    ''' <summary>
    ''' One handler serves both delete buttons. The sender's name chooses the grid, and rows whose
    ''' delete checkbox is True are removed.
    ''' </summary>
    Private Sub btn_Deli_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Delete.Click, btn_Deli_Delete.Click
        Dim i As Integer = 0 'カウンター
        '''''削除ボタンが押されたら。。
        Select Case sender.Name
            ' Rows are visited from last to first so that removing row i does not shift the rows
            ' still to be checked. A forward loop would skip the row after each removed one.
            Case "btn_Delete"
                ''リストの行数回シフトする
                For i = dgv_FromSyohinList.RowCount - 1 To 0 Step -1
                    ''チェックがつけられていれば。。
                    If dgv_FromSyohinList.Rows(i).Cells(CELL_SYOHIN_DEL).Value = True Then

                        ''削除
                        dgv_FromSyohinList.Rows.Remove(dgv_FromSyohinList.Rows(i))
                    End If
                Next

            Case "btn_Deli_Delete"
                ''リストの行数回シフトする
                For i = dgv_DeliveryInfo.RowCount - 1 To 0 Step -1
                    ''チェックがつけられていれば。。
                    If dgv_DeliveryInfo.Rows(i).Cells(CELL_DELIVERY_DEL).Value = True Then

                        ''削除
                        dgv_DeliveryInfo.Rows.Remove(dgv_DeliveryInfo.Rows(i))
                    End If
                Next
        End Select

    End Sub


    ''' <summary>
    ''' Enter becomes an input key for these buttons so that KeyDown receives it;
    ''' btn_SetSyohin_KeyDown depends on this.
    ''' </summary>
    Private Sub btn_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) _
        Handles btn_F8.PreviewKeyDown, btn_F9.PreviewKeyDown, btn_F12.PreviewKeyDown, btn_SetSyohin.PreviewKeyDown, btn_Delete.PreviewKeyDown
        If e.KeyCode = Keys.Enter Then
            e.IsInputKey = True
        End If

    End Sub

    '------------------------------------------------------------------------------
    '　機能：Enterキー押下時のフォーカス移動
    '　引数：1.sender     :トリガーオブジェクト
    '　　　：2.e          :イベントパラメータ
    '　戻値：なし
    '------------------------------------------------------------------------------
    Private Sub txt_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_BranchCD.KeyDown, txt_SyohinCD.KeyDown, txt_DeliveryCD.KeyDown, txt_ShopCD.KeyDown, Mtxt_ChangeYMD_M.KeyDown, Mtxt_ChangeYMD_S.KeyDown
        'エンターキーを押され、シフトは押されていないなら。。
        If e.KeyCode = Keys.Enter Then
            ' Enter moves forward and Shift+Enter moves back; the control name picks the target in
            ' PS_MoveNext or PS_MoveReturn.
            If e.Shift = False Then
                PS_MoveNext(sender.name)            '次の項目へ
            Else
                PS_MoveReturn(sender.name)
            End If
        End If
    End Sub

#End Region

#Region " プライベートのサブルーチン "

    ''' <summary>
    ''' Builds a ReportPrintInfo from the screen and previews it. Each early Exit Sub leaves without
    ''' printing: with a message when the course or product list is empty, and silently when no
    ''' report or course option is checked.
    ''' </summary>
    Private Sub PS_JokenSet()

        Dim cls_Prt As New clsPrintReportsMain    '帳票制御用クラス
        Dim i As Integer = 0
        Dim strMessage As String = ""                   '警告メッセージ

        '帳票出力に必要な構造体の宣言と初期化処理
        Dim prp As clsPrintReportsMain.ReportPrintInfo
        ' The base date is taken from intInputYMD, not from the date box text, so it is the last
        ' date accepted by the Enter or Leave handlers. It is converted back to a date and sent as
        ' an eight-digit yyyyMMdd string.
        prp = New clsPrintReportsMain.ReportPrintInfo

        '印刷に必要な情報を構造体に代入
        prp.strBaseDay = Format(GF_IntToDate(intInputYMD), "yyyyMMdd")
        prp.enuPrintMode = clsPrintReportsMain.PrintMode.Preview   'ﾌﾟﾚﾋﾞｭ

        ''帳票タイプの設定
        If Me.rdo_PriceClient.Checked Then
            ' The first checked report button, in this order, decides the report kind.
            prp.enuPrintKind = clsPrintReportsMain.ReportPrintKind.ClientList_Price
        ElseIf Me.rdo_ChangeClient.Checked Then
            prp.enuPrintKind = clsPrintReportsMain.ReportPrintKind.ClientList_Change
        ElseIf Me.rdo_MultipleClient.Checked Then
            prp.enuPrintKind = clsPrintReportsMain.ReportPrintKind.ClientList_Multiple
        ElseIf Me.rdo_NotChangeClient.Checked Then
            prp.enuPrintKind = clsPrintReportsMain.ReportPrintKind.ClientList_NotChange
        Else
            Exit Sub
        End If

        ''店舗設定
        If g_MltiBasedFlg Then
            ' The shop ID is -1 for all shops in multi-shop mode, the Shop_ID column of the
            ' selected combo item for a single chosen shop, and 1 in single-shop mode.
            If rdo_AllShop.Checked Then
                prp.intShopID = -1
            Else
                prp.intShopID = cbo_ShopName.SelectedItem("Shop_ID")
            End If

        Else
            prp.intShopID = 1                   '単一店モード
        End If

        ''配達コース指定
        If rdo_Course_All.Checked Then
            ' With all courses chosen, the course array stays Nothing and rows in the hidden
            ' course grid are not sent.
            prp.intHaitatsuCourseId = Nothing
        ElseIf rdo_Course_Select.Checked Then
            ''もし配達コースが一件も選択されていなければ
            If dgv_DeliveryInfo.RowCount < 1 Then
                GS_OkOnlyInfoMSG("配達コースが選択されていません。")
                txt_DeliveryCD.Focus()
                Exit Sub
            Else
                For i = 0 To dgv_DeliveryInfo.RowCount - 1
                    ' The array grows by one element per row with ReDim Preserve, so three rows
                    ' give indexes 0 to 2 holding the course IDs in grid order.
                    ReDim Preserve prp.intHaitatsuCourseId(i)
                    prp.intHaitatsuCourseId(i) = dgv_DeliveryInfo.Rows(i).Cells(CELL_DELIVERY_DELI_ID).Value
                Next
            End If
        Else
            ' Reached only when neither course option is checked.
            Exit Sub
        End If
        ''商品
        If dgv_FromSyohinList.RowCount < 1 Then
            GS_OkOnlyInfoMSG("商品が選択されていません。")
            txt_SyohinCD.Focus()
            Exit Sub

        Else
            For i = 0 To dgv_FromSyohinList.RowCount - 1
                ReDim Preserve prp.intSyohinID(i)
                ' Product IDs are copied in grid order in the same way; codes, names and prices
                ' are not sent.
                prp.intSyohinID(i) = dgv_FromSyohinList.Rows(i).Cells(CELL_SYOHIN_SYO_ID).Value
            Next
        End If

        ''成約状態
        If rdo_NotChangeClient.Checked Then
            prp.blnAfterCheck = True        '変更対象外の時に解約者のチェックを行う

        Else
            prp.blnAfterCheck = False        '変更対象外の時に解約者のチェックを行わない
        End If

        '----------------
        ''すべてスポット品設定
        prp.blnSpotOnly = False

        ' The wait cursor is shown while PrintOut runs and set back to the arrow afterwards.
        Me.Cursor = Cursors.WaitCursor

        cls_Prt.PrintOut(prp)

        Me.Cursor = Cursors.Arrow

    End Sub

    '------------------------------------------------------------------------------
    '　機能：次の項目へ移動をする(Enter)
    '　引数：1.String             ：コントロール名
    '　戻り：なし
    '------------------------------------------------------------------------------
    Private Sub PS_MoveNext(ByVal strCtrlName As String)
        ' Maps the current control's name to the next control for Enter; any other name leaves
        ' focus where it is.
        Select Case strCtrlName
            Case "txt_SyohinCD"
                ''対象商品エリア
                txt_BranchCD.Focus()                                                        ''商品枝番へ
            Case "txt_ShopCD"
                Mtxt_ChangeYMD_M.Focus()     ''基準年月日へ
            Case "txt_BranchCD"
                btn_SetSyohin.Focus()                                                        ''商品追加へ
            Case "Mtxt_ChangeYMD_S"
                txt_SyohinCD.Focus()
            Case "Mtxt_ChangeYMD_M"
                txt_SyohinCD.Focus()
            Case "txt_DeliveryCD"
                ' Moving focus to the grid and straight back makes txt_DeliveryCD raise Leave,
                ' which looks up and adds the typed course, while the cursor stays in the code box
                ' for the next one.
                dgv_DeliveryInfo.Focus()
                txt_DeliveryCD.Focus()


        End Select
    End Sub

    '------------------------------------------------------------------------------
    '　機能：前の項目へ移動をする(Enter+Shift)
    '　引数：1.String             ：コントロール名
    '　戻り：なし
    '------------------------------------------------------------------------------
    Private Sub PS_MoveReturn(ByVal strCtrlName As String)

        ' Reverse order for Shift+Enter. From the product code box, the target is whichever date
        ' box the current shop mode shows.
        Select Case strCtrlName
            Case "txt_SyohinCD"
                ''対象商品エリア
                If g_MltiBasedFlg = True Then
                    Mtxt_ChangeYMD_M.Focus()                                                    ''基準年月日へ
                Else
                    Mtxt_ChangeYMD_S.Focus()                                                    ''基準年月日へ
                End If
            Case "txt_ShopCD"
                ' From the shop code box, and from the single-shop date box below, Shift+Enter
                ' goes back to the preview button.
                btn_F9.Focus()     ''プレビューへ
            Case "txt_BranchCD"
                txt_SyohinCD.Focus()                                                        ''商品コードへ
            Case "Mtxt_ChangeYMD_S"
                btn_F9.Focus()
            Case "Mtxt_ChangeYMD_M"
                txt_ShopCD.Focus()
            Case "txt_DeliveryCD"
                txt_SyohinCD.Focus()


        End Select
    End Sub

    '------------------------------------------------------------------------------
    '　機能：入力文字chk
    '　引数：1.chrKeyCode         ：入力されたキー
    '　戻り：許可するキーならそのまま、それ以外は空文字
    '------------------------------------------------------------------------------
    Public Function GF_ChkNumOnly(ByVal chrKeyCode As Char) As Char
        ''''-------------------------------------------------------------------------
        ''''　変数の宣言
        ''''-------------------------------------------------------------------------
        Dim chrReturn As Char       '入力されたキーデータ

        ''''-------------------------------------------------------------------------
        ''''　変数の初期化
        ''''-------------------------------------------------------------------------
        chrReturn = chrKeyCode

        ''''-------------------------------------------------------------------------
        ''''　処理開始
        ''''-------------------------------------------------------------------------
        ''''Backspaceキー,[0]-[9]であればOK
        If (Asc(chrKeyCode) < 48 Or Asc(chrKeyCode) > 57) And Asc(chrKeyCode) <> 8 Then
            ' Any key other than '0' to '9' (codes 48 to 57) or Backspace (8) returns Nothing, the
            ' null Char, which txt_Box_KeyPress writes back into e.KeyChar. The Leave handlers
            ' still check IsNumeric separately.
            Return Nothing
        End If

        Return chrReturn
    End Function

    '------------------------------------------------------------------------------
    '　機能：update a week's Japanese name for screen
    '　　　：
    '　引数：なし
    '　戻り：なし
    '------------------------------------------------------------------------------
    Private Sub PS_SetWeekName()
        '条件分岐を使用し、出力内容を選択 
        Select Case Weekday(CDate(Mtxt_ChangeYMD_M.Text), FirstDayOfWeek.Sunday)
            ' Weekday with FirstDayOfWeek.Sunday gives 1 for Sunday through 7 for Saturday. Sunday
            ' is drawn red, Saturday blue and the other days black.
            Case 1
                lbl_Week_M.Text = "日"
                lbl_Week_M.ForeColor = Color.Red
            Case 2
                lbl_Week_M.Text = "月"
                lbl_Week_M.ForeColor = Color.Black
            Case 3
                lbl_Week_M.ForeColor = Color.Black
                lbl_Week_M.Text = "火"
            Case 4
                lbl_Week_M.Text = "水"
                lbl_Week_M.ForeColor = Color.Black
            Case 5
                lbl_Week_M.Text = "木"
                lbl_Week_M.ForeColor = Color.Black
            Case 6
                lbl_Week_M.Text = "金"
                lbl_Week_M.ForeColor = Color.Black
            Case 7
                lbl_Week_M.Text = "土"
                lbl_Week_M.ForeColor = Color.Blue
        End Select

        '条件分岐を使用し、出力内容を選択 
        Select Case Weekday(CDate(Mtxt_ChangeYMD_S.Text), FirstDayOfWeek.Sunday)
            ' Same mapping for the single-shop label. CDate throws if this box does not hold a
            ' date, so both boxes must hold valid dates whenever this runs.
            Case 1
                lbl_Week_S.Text = "日"
                lbl_Week_S.ForeColor = Color.Red
            Case 2
                lbl_Week_S.Text = "月"
                lbl_Week_S.ForeColor = Color.Black
            Case 3
                lbl_Week_S.ForeColor = Color.Black
                lbl_Week_S.Text = "火"
            Case 4
                lbl_Week_S.Text = "水"
                lbl_Week_S.ForeColor = Color.Black
            Case 5
                lbl_Week_S.Text = "木"
                lbl_Week_S.ForeColor = Color.Black
            Case 6
                lbl_Week_S.Text = "金"
                lbl_Week_S.ForeColor = Color.Black
            Case 7
                lbl_Week_S.Text = "土"
                lbl_Week_S.ForeColor = Color.Blue
        End Select
    End Sub

    '------------------------------------------------------------------------------
    '　機能：初期設定内容をセットする
    '　引数：なし
    '　戻り：なし
    '------------------------------------------------------------------------------
    Private Sub PS_Init(Optional ByVal blnCheck As Boolean = True)

        ''基準年月日は今日の日付を入れる
        If blnCheck Then
            ' A full reset (blnCheck True, used at load) puts today in both date boxes, empties
            ' both grids and checks the default options. Checking the defaults raises their
            ' CheckedChanged handlers, which refresh colours, title and description.
            Mtxt_ChangeYMD_S.Text = Format(Now, "yyyy/MM/dd")
            Mtxt_ChangeYMD_M.Text = Format(Now, "yyyy/MM/dd")

            '見た目を初期化に戻す
            txt_DeliveryCD.Text = ""
            dgv_DeliveryInfo.RowCount = 0

            rdo_PriceClient.Checked = True
            rdo_Course_All.Checked = True
            rdo_NormalSyohin.Checked = True
            rdo_Kaiyaku_IN.Checked = True

            ' p_SyohinInfo is emptied together with the name label below, so no earlier product is
            ' left for the add button.
            p_SyohinInfo = New SyohinInfo
            dgv_FromSyohinList.RowCount = 0
        End If


        '見た目を初期化に戻す
        txt_SyohinCD.Text = ""
        ' Runs for both kinds of reset: the code box is emptied and the branch box is set to "00".
        txt_BranchCD.Text = "00"
        lbl_SyohinName.Text = ""
        lbl_SyohinPrice.Text = ""

    End Sub

    '------------------------------------------------------------------------------
    '　機能：商品情報を取得する
    '　引数：1.String             ：検索商品コード
    '     ：2.String             ：検索商品枝番
    '     ：3.ref sttInfo        ：検索結果
    '　戻り：なし
    '------------------------------------------------------------------------------
    Private Sub PS_SearchSyohin(ByVal strCD As String, _
                                ByVal strSubCD As String, _
                                ByRef sttInfo As SyohinInfo)

        ''''-------------------------------------------------------------------------
        ''''　変数の宣言
        ''''-------------------------------------------------------------------------
        Dim strSQL As String = ""               'SQL文
        Dim cls_DB As New clsDB                  'データアクセス用クラス
        Dim dr_SyohinInfo As System.Data.Odbc.OdbcDataReader = Nothing      'データリーダー

        ''''-------------------------------------------------------------------------
        ''''　商品マスタから対象商品を抜き出す
        ''''-------------------------------------------------------------------------
        strSQL = "SELECT Syo_ShopID, Syo_ID, Syo_CD, Branch_CD, Syo_Name, Syo_Price "
        ' Looks up one non-deleted product by code and branch for gintHanbaitenId. Single quotes
        ' in the inputs are doubled so they stay inside the SQL string literals.
        strSQL = strSQL & " FROM MstSyohin "
        strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND DEL_FLG = 0 "
        strSQL = strSQL & " AND Syo_CD = '" & Replace(strCD, "'", "''") & "' "
        strSQL = strSQL & " AND Branch_CD = '" & Replace(strSubCD, "'", "''") & "' "

        ''DBのオープン
        If cls_DB.GF_DBOpen() = False Then
            ' If the connection cannot be opened, sttInfo is returned unchanged, so callers keep
            ' whatever product they had before.
            Exit Sub
        End If

        ''SQL実行
        If cls_DB.GF_DBReader(strSQL, dr_SyohinInfo, CType(-1, CommandBehavior)) = False Then
            ''クローズ
            cls_DB.GS_DBClose()
            ' A failed query also leaves sttInfo unchanged, after closing the connection.
            Exit Sub
        End If

        ''データがある場合とない場合

        If dr_SyohinInfo.HasRows Then

            ''データがある場合変数に代入
            dr_SyohinInfo.Read()
            ' Only the first row is read, so if several rows match, the later ones are ignored.
            sttInfo.intSyohinID = dr_SyohinInfo("Syo_ID")
            sttInfo.strSyohinCD = dr_SyohinInfo("Syo_CD")
            sttInfo.strBranchCD = dr_SyohinInfo("Branch_CD")
            sttInfo.strSyohinName = dr_SyohinInfo("Syo_Name")
            sttInfo.intPrice = dr_SyohinInfo("Syo_Price")

        Else
            ''データがない場合空のデータを返す
            sttInfo = New SyohinInfo
        End If

        ''''-------------------------------------------------------------------------
        ''''　処理終了
        ''''-------------------------------------------------------------------------
        'クローズ
        cls_DB.GS_DRClose(dr_SyohinInfo)
        ' The reader is closed before the connection, on both the found and not-found paths.
        cls_DB.GS_DBClose()

    End Sub

    '------------------------------------------------------------------------------
    '　機能：リストの中に既に入っているかを総当たりチェック
    '　引数：.intsyohinId
    '　戻り：True             :追加
    '        False            :既に追加されているため無理
    '------------------------------------------------------------------------------
    Private Function PF_DoubleCheck(ByVal intSyohinID As Integer) As Boolean
        ' Scans every grid row and compares the ID cell, an Object, with the Integer ID using a
        ' late-bound comparison. Adding n picks from the dialog therefore runs n full scans.
        Dim i As Integer = 0
        ''商品ID新規ならTrue
        For i = 0 To dgv_FromSyohinList.RowCount - 1
            If dgv_FromSyohinList.Rows(i).Cells(CELL_SYOHIN_SYO_ID).Value = intSyohinID Then
                ''もし同じ者が有れば追加をしない。（枝番と商品名があるだけで基本は商品ＣＤが変わるならIDも変わっているはずで
                ''商品ID同じであれば自動で商品名、商品コード、単価、枝番は同じになると予測し、商品IDが同じものがあればスキップ）
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Returns True and fills sttInfo only when a non-deleted course with this code exists for
    ''' gintHanbaitenId. On a miss, or when the connection cannot be opened, it returns False and
    ''' leaves sttInfo as it was. Quotes in the code are doubled as in PS_SearchSyohin.
    ''' </summary>
    Private Function PS_SearchDelivery(ByVal strCD As String, _
                                      ByRef sttInfo As DeliveryInfo) As Boolean

        ''''-------------------------------------------------------------------------
        ''''　変数の宣言
        ''''-------------------------------------------------------------------------
        Dim strSQL As String = ""               'SQL文
        Dim cls_DB As New clsDB                  'データアクセス用クラス
        Dim dr_DeliveryInfo As System.Data.Odbc.OdbcDataReader = Nothing      'データリーダー
        Dim blnReturn As Boolean = False

        ''''-------------------------------------------------------------------------
        ''''　配達コースマスタから対象コースを抜き出す
        ''''-------------------------------------------------------------------------
        strSQL = "SELECT Course_ShopID, Course_ID, Course_CD, Course_Name "
        strSQL = strSQL & " FROM MstCourse "
        strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND DEL_FLG = 0 "
        strSQL = strSQL & " AND Course_CD = '" & Replace(strCD, "'", "''") & "' "

        ''DBのオープン
        If cls_DB.GF_DBOpen() = False Then
        Else
            ''SQL実行
            If cls_DB.GF_DBReader(strSQL, dr_DeliveryInfo, CType(-1, CommandBehavior)) = False Then
                ''クローズ
                cls_DB.GS_DBClose()
            End If

            ''データがある場合とない場合

            If dr_DeliveryInfo.HasRows Then

                ''データがある場合変数に代入
                dr_DeliveryInfo.Read()
                ' Only ID, code and name are copied from the first matching row.
                sttInfo.intDeliveryID = dr_DeliveryInfo("Course_ID")
                sttInfo.strDeliveryCD = dr_DeliveryInfo("Course_CD")
                sttInfo.strDeliveryName = dr_DeliveryInfo("Course_Name")

                blnReturn = True
            Else
                blnReturn = False
            End If

            ''''-------------------------------------------------------------------------
            ''''　処理終了
            ''''-------------------------------------------------------------------------
            'クローズ
            cls_DB.GS_DRClose(dr_DeliveryInfo)
            cls_DB.GS_DBClose()
        End If


        ' blnReturn starts False, so every path that does not reach a found row reports no match.
        Return blnReturn

    End Function

    ''' <summary>
    ''' Same scan as PF_DoubleCheck, over the course grid's ID column; True means the course is not
    ''' listed yet.
    ''' </summary>
    Private Function PF_DoubleCheck_Course(ByVal intCourseID As Integer) As Boolean
        Dim i As Integer = 0
        ''配達コースID新規ならTrue
        For i = 0 To dgv_DeliveryInfo.RowCount - 1
            If dgv_DeliveryInfo.Rows(i).Cells(CELL_DELIVERY_DELI_ID).Value = intCourseID Then
                ''同じ配達コースIDが有れば追加をしない
                Return False
            End If
        Next
        Return True
    End Function
#End Region

End Class
