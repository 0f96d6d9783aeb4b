' Runs the startup checks and the condition-locking, product-lookup and grid-filling steps of a
' price change form, plus a per-client billing recalculation and a preview of the spot contract
' list. PF_Startup stops if a process named DMC or a second copy of this program is running, finds
' the install folder and StartLogin.ini, builds the login password, and then PS_StartupRun sets
' global mode flags from the settings tables. btnLock_Click toggles a fixed state: fixing disables
' the shop and date inputs and enables the product panel, releasing does the reverse, and both
' empty WrkTPriceChangeGridView. While fixed, PF_SetSyohinWorkTable fills that work table for one
' product through a stored procedure, and PF_ViewGrid copies its distinct product and price pairs
' into dgv_FromSyohinList. On release, the work table and the grid are cleared together.
Option Explicit On

Imports ChangeSyohinAndPrice.Mod_Value
Imports ChangeSyohinAndPrice.Mod_Common
Imports ChangeSyohinAndPrice.Mod_Const
Imports ChangeSyohinAndPrice.Mod_MSG

Partial Public Class FrmChangePrice
    Inherits System.Windows.Forms.Form

#Region "定数定義"
    '各パスワード定数定義
    Private Const PWD_ADD As String = "<DB_PASSWORD_SUFFIX>"

    'グリッドの列名
    ''' <summary>
    ''' These names must match the column names defined for the grid in the designer.
    ''' </summary>
    Private Const CELL_CHANGE_SYO_CD As String = "col_SyohinCD"
    Private Const CELL_CHANGE_SYO_BRA_CD As String = "col_BranchCD"
    Private Const CELL_CHANGE_SYO_NAME As String = "col_SyohinName"
#End Region
#Region "メンバー変数"
#End Region

#Region "コントロール"
#End Region


#Region "請求計算・請求書発行処理"

    ''' <summary>対象の得意先に対してだけ行う</summary>
    ''' <param name="intClientID"></param>
    ''' <remarks></remarks>
    Private Function PF_MakeNohinSeikyuCalc(ByVal intClientID As Integer, Optional ByVal intShopID As Integer = 1) As Boolean

        ' The closing object is loaded by GS_GetClientNowSime before GF_GetNowYMDToYM is called on
        ' the same instance. The function returns False when the client code query fails or when
        ' any step throws, and True otherwise.
        Dim objDaityoSime As New clsDaityoSime
        Dim intStartYM As Integer
        Dim intEndYM As Integer
        ' This is filled ByRef by PS_GetCollectKindInfo and stays 0 when that client has no
        ' closing row.
        Dim intKanriYM As Integer
        Dim strClientCD As String
        Dim objDaityoContractRireki As clsDaityoContractRireki
        Try

            '台帳_請求締め履歴テーブル存在チェック
            '動的にテーブル名を切り替える
            If GF_TableCheck("TblSimeRireki") = True Then
                ' The chosen table name goes into the global g_TblSimeRireki, so later shared
                ' routines read whichever closing history table exists. WrkSimeRireki is created
                ' only when neither table is present, and it is reused after that.
                g_TblSimeRireki = "TblSimeRireki"
            Else
                If Not GF_TableCheck("WrkSimeRireki") Then
                    GS_MakeWrkSimeRirekiTable()
                End If
                g_TblSimeRireki = "WrkSimeRireki"
            End If

            '当該得意先の最終締め年月を取得
            objDaityoSime.GS_GetClientNowSime(intClientID, intShopID)

            '当該得意先の請求管理年月を取得
            Call PS_GetCollectKindInfo(intClientID, intKanriYM)

            '請求書発行日は選択された日付を使用する
            intStartYM = GF_DateToInt(CDate(Mtxt_ChangeYMD.Text), enuChangeYMD.ChangeYYYYMMDD)
            ' The selected date is first turned into a YYYYMMDD integer, and the closing object
            ' then reduces it to the year-month the billing starts from.
            intStartYM = objDaityoSime.GF_GetNowYMDToYM(intStartYM) '月末処理
            ' The end month is the management month plus two months, in YYYYMM form. For example,
            ' a management month of March gives an end month of May.
            intEndYM = GF_DateToInt(DateAdd(DateInterval.Month, 2, GF_IntToDate(intKanriYM)), enuChangeYMD.ChangeYYYYMM)


            'まず、対象得意先で100件以上のデータを作った場合は台帳に移し変える
            'その後、今日伝送された得意先を対象に請求計算する
            If PF_GetClientCD(intClientID, strClientCD) = False Then
                ' PF_GetClientCD also returns True when no client row matches, so strClientCD can
                ' still be unset past this check.
                Return False
            End If

            objDaityoContractRireki = New clsDaityoContractRireki
            objDaityoContractRireki.GS_GetContractDailyData(intClientID, intShopID, Nothing)

            PG_SetDailyData(strClientCD, intClientID, intStartYM, intEndYM, True, intShopID, False, Nothing)


        Catch ex As Exception
            ' Any exception lands here and becomes False without a message. This includes a CDate
            ' failure on the date text and the exception PS_GetCollectKindInfo rethrows.
            Return False
        End Try


        Return True

    End Function

    ''' <summary>
    ''' 集金区分情報の取得
    ''' </summary>
    ''' <param name="intClientID">得意先ID</param>
    ''' <param name="p_intKanriYM">管理年月</param>
    ''' <remarks></remarks>
    Private Sub PS_GetCollectKindInfo(ByVal intClientID As Integer, ByRef p_intKanriYM As Integer)

        ' The method reads the client's closing rows joined to their collection kind and takes
        ' ManegementYM from the first row only. When nothing is found, the ByRef argument keeps
        ' the value the caller passed in.
        Dim cDB As clsDB            'データベースクラス
        Dim drRS As Odbc.OdbcDataReader '請求書発行の選択の場合のみリソースを保持
        Dim strSQL As String = ""       'SQL分
        '集金区分テーブル上では集金区分は変わっていないがツールが集金区分を変えた場合はSimeRirekiテーブル上で対処している。

        cDB = New clsDB
        drRS = Nothing

        'SQL文の設定
        strSQL = " SELECT TblSime.CollectKindID, MC.CK_CD, MC.CK_Name, MC.SeikyuSime, MC.ManegementYM, TblSime.SimeStartYM, TblSime.SimeEndYM "
        strSQL = strSQL & " FROM TblSime "
        strSQL = strSQL & " INNER JOIN MstCollectKind MC ON (TblSime.HanbaitenID = MC.HanbaitenID AND TblSime.CollectKindID = MC.CK_ID)"
        strSQL = strSQL & " WHERE TblSime.HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND MC.DEL_FLG = 0 "
        strSQL = strSQL & " AND TblSime.ClientID = " & intClientID
        ' Sorting by SimeID descending puts the latest closing record first, which is why the read
        ' loop exits after one row.
        strSQL = strSQL & " ORDER BY SimeID DESC"

        ' When GF_DBOpen fails, Exit Sub returns without an exception and p_intKanriYM stays
        ' unchanged. The Finally block still runs the close calls.
        Try
            'オープンに失敗したときは、終了
            If Not cDB.GF_DBOpen() Then Exit Sub

            'データの取得
            If Not cDB.GF_DBReader(strSQL, drRS, CType(-1, CommandBehavior)) Then
                cDB.GS_DBClose()
                ' A failed reader is turned into an exception so that the caller's Try sees it,
                ' rather than a silent return.
                Throw New Exception
            End If


            'データがあるときだけ取得
            If drRS.HasRows Then
                Do While drRS.Read()
                    p_intKanriYM = CInt(drRS("ManegementYM"))
                    Exit Do
                Loop
            End If

        Catch ex As Exception
            ' Errors go to the caller, so billing is not run from a management month of 0.
            Throw
        Finally

            'クローズ処理
            cDB.GS_DRClose(drRS)
            cDB.GS_DBClose()

        End Try

    End Sub

    ''' <summary>
    ''' 得意先番号を契約マスタから取得する
    ''' </summary>
    ''' <param name="intClientID">内部コード</param>
    ''' <param name="strClientCD">得意先番号</param>
    ''' <returns>インデックス</returns>
    ''' <remarks></remarks>
    Private Function PF_GetClientCD(ByVal intClientID As Integer, _
                                    ByRef strClientCD As String) As Boolean

        ' The function returns True whenever the query itself ran. strClientCD is assigned only
        ' when a row exists, so a missing client still yields True.
        Dim cDB As New clsDB              'データベースクラス
        Dim drRS As Odbc.OdbcDataReader = Nothing    'データリーダーを取得
        Dim strSQL As String = ""         'SQL文
        ' Assigning Nothing to a Boolean gives False.
        Dim blnRtn As Boolean = Nothing   '戻り値

        Try

            'SQL文の設定
            strSQL = " SELECT ClientCD FROM TblClient "
            strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
            strSQL = strSQL & " AND ClientID = " & intClientID

            'オープンに失敗したときは終了
            If Not cDB.GF_DBOpen() Then Throw New Exception

            'データリーダーを取得
            If Not cDB.GF_DBReader(strSQL, drRS, CType(-1, CommandBehavior)) Then Throw New Exception

            'データがあるときの処理
            If drRS.HasRows Then

                '読込
                drRS.Read()

                'データを取得
                strClientCD = CStr(drRS("ClientCD"))

            End If

            blnRtn = True

        Catch ex As Exception
            blnRtn = False
        Finally

            'データリーダーが取得できているときは、閉じる
            cDB.GS_DRClose(drRS)
            'DBのクローズ処理
            cDB.GS_DBClose()

        End Try

        Return blnRtn

    End Function

#End Region

    ''' <summary>
    ''' The method keeps each character that IsNumeric accepts, scanning one character at a time;
    ''' Mid is 1-based, hence the loop from 1. For example, "12-34a" gives "1234", and input with no
    ''' digits gives an empty string. The result is a String, not a number. A Nothing argument
    ''' throws on .Length.
    ''' </summary>
    Private Function PF_CInt(ByVal strChange As String) As String
        Dim strHenkan As String = ""
        Dim i As Integer = 0
        For i = 1 To strChange.Length
            If IsNumeric(Mid(strChange, i, 1)) = True Then
                strHenkan = strHenkan & Mid(strChange, i, 1)
            End If
        Next
        Return strHenkan
    End Function


#Region "スポット契約者リスト"
    ''' <summary>
    ''' The method fills the print settings for a client list limited to spot contracts, dated by
    ''' the global intInputYMD, and opens it as a preview.
    ''' </summary>
    Private Sub PS_Output_SpotContract()

        Dim objPrint As New clsPrintReportsMain                         '印刷クラス
        Dim intCntSyohin As Integer = 0                                 '商品IDカウンタ
        Dim prmPrintInfo As New clsPrintReportsMain.ReportPrintInfo     '印刷クラスプロパティの構造体

        'プロパティ初期化
        prmPrintInfo.intShopID = -1                                         '店舗IDは特に関係ない
        prmPrintInfo.strBaseDay = CStr(intInputYMD)                         '基準日
        prmPrintInfo.enuPrintKind = clsPrintReportsMain.ReportPrintKind.ClientList_NotChange    'リスト種類指定
        prmPrintInfo.blnSpotOnly = True                                      'スポット契約の表示切替えフラグを設定
        prmPrintInfo.blnAfterCheck = False                                  '印刷後チェック入れるか

        'チェックされている商品IDを格納
        For intCntSyohin = 0 To Me.dgv_FromSyohinList.RowCount - 1
            ' ReDim Preserve grows the ID array by one slot per grid row. Every row in the grid is
            ' included, whether or not it is marked in any way.
            ReDim Preserve prmPrintInfo.intSyohinID(intCntSyohin)
            prmPrintInfo.intSyohinID(intCntSyohin) = CInt(dgv_FromSyohinList.Rows(intCntSyohin).Cells(CELL_CHANGE_SYO_ID).Value)
        Next

        prmPrintInfo.enuPrintMode = clsPrintReportsMain.PrintMode.Preview   '内容確認

        ' The wait cursor is shown only around PrintOut and is reset to the arrow afterwards.
        Me.Cursor = Cursors.WaitCursor

        'クラス実行
        objPrint.PrintOut(prmPrintInfo)

        Me.Cursor = Cursors.Arrow

    End Sub
#End Region

#Region "指定商品情報取得"
    '************************************************************************************************
    '機能      :  引数の商品IDの商品情報を取得する
    '          :
    '引数      :  intSyohinID  - (I)商品ID
    '          :  strSyohinCD   - (O)商品コード
    '          :  strBranchCD   - (O)商品枝番
    '          :  strSyohinName - (O)商品名
    '戻り値    :
    '機能説明  :
    '備考      :
    '************************************************************************************************
    Private Function PF_GetSyohinInfo(ByVal intSyohinID As Integer, _
                                  ByRef strSyohinCD As String, _
                                  ByRef strBranchCD As String, _
                                  ByRef strSyohinName As String) As Boolean
        ' The function returns True whenever the query ran. The three ByRef outputs are left as
        ' passed when the product is missing or flagged deleted, because the query filters on
        ' DEL_FLG = 0.
        Dim cDB As New clsDB
        Dim drRS As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""         'SQL文
        Dim blnRtn As Boolean = Nothing

        Try
            strSQL = " SELECT Syo_CD, Branch_CD, Syo_Name  FROM MstSyohin "
            strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
            strSQL = strSQL & " AND Syo_ID = " & intSyohinID
            strSQL = strSQL & " AND DEL_FLG = 0"
            'データリーダーを取得
            If Not cDB.GF_DBOpen() Then Throw New Exception
            If Not cDB.GF_DBReader(strSQL, drRS, CType(-1, CommandBehavior)) Then Throw New Exception

            If drRS.HasRows Then
                '読込
                drRS.Read()
                'データを取得
                strSyohinCD = CStr(drRS("Syo_CD"))
                strBranchCD = CStr(drRS("Branch_CD"))
                strSyohinName = CStr(drRS("Syo_Name"))
            End If
            blnRtn = True
        Catch ex As Exception
            blnRtn = False
        Finally
            'データリーダーが取得できているときは、閉じる
            cDB.GS_DRClose(drRS)
            'DBのクローズ処理
            cDB.GS_DBClose()
        End Try

        Return blnRtn
    End Function

#End Region


#Region "条件リストの内容が変わったときの処理"

    ''' <summary>
    ''' The button caption is the only record of the fixed or released state. Both branches compare
    ''' against these exact strings, so changing a caption text here breaks the toggle.
    ''' </summary>
    Private Sub btnLock_Click(ByVal sender As System.Object, _
                            ByVal e As System.EventArgs) Handles btnLock.Click
        If (btnLock.Text = "条件固定") Then             'この処理の後締め分が変わる
            If GS_OkCancelInfoMSG(Format(CDate(Mtxt_ChangeYMD.Text), "yyyy/MM/dd") & "で条件を固定します。" & vbCrLf & _
                                   "よろしいですか？") = MsgBoxResult.Cancel Then Exit Sub
            btnLock.Text = "条件解除"
            ' The work table is emptied on fixing as well, so rows from an earlier session are
            ' dropped. A failed delete is only reported, and the lock still goes ahead.
            If PF_DeleteWrk() = False Then
                GS_OkOnlyExclamationMSG("データの削除に失敗しました。")
            End If
            '入力されている数字を全てクリア
            txt_SyohinCD.Text = ""
            ' The branch code resets to "00" instead of to an empty string.
            txt_BranchCD.Text = "00"
            lblSyoName.Text = ""
            lblSyoPrice.Text = ""
            txtKagenGaku.Text = "0"
            'パラメータに使用される情報を変更禁止
            cboShop.Enabled = False
            Mtxt_ChangeYMD.Enabled = False
            ' This enables the product entry panel, while the shop and date controls that feed the
            ' stored procedure parameters stay disabled until release.
            Call PF_SetWindowEnabled(True)
            txt_SyohinCD.Focus()
        ElseIf (btnLock.Text = "条件解除") Then
            ' The confirmation appears only when the grid already holds products. An empty grid is
            ' released without asking.
            If dgv_FromSyohinList.RowCount > 0 Then
                If GS_OkCancelInfoMSG("入力された商品がクリアされます。" & vbCrLf & _
                                       "よろしいですか？") = MsgBoxResult.Cancel Then Exit Sub
            End If
            ' The PC name is rebuilt and cut to 50 bytes, which matches the size given for @PCNAME
            ' when the stored procedure is called.
            gstrPCName = CutStrByteLen(My.Computer.Name & "（単価商品変更ツール利用中）", 50)
            Call UnLock()
            If PF_DeleteWrk() = False Then
                GS_OkOnlyExclamationMSG("データの削除に失敗しました。")
            End If
            '入力されている数字を全てクリア
            txt_SyohinCD.Text = ""
            txt_BranchCD.Text = "00"
            lblSyoName.Text = ""
            lblSyoPrice.Text = ""
            txtKagenGaku.Text = "0"
            ' Setting RowCount to 0 removes every grid row, which keeps the grid in step with the
            ' work table cleared just above.
            dgv_FromSyohinList.RowCount = 0
            btnLock.Text = "条件固定"
            'パラメータに使える情報を変更可能
            cboShop.Enabled = True
            Mtxt_ChangeYMD.Enabled = True
            Call PF_SetWindowEnabled(False)
            Mtxt_ChangeYMD.Focus()
        End If
    End Sub

#End Region

#Region "条件が固定された時行わない処理"
    '条件リストを固定されていない状態の処理
    Private Function PF_SetWindowEnabled(ByVal blnEnabled As Boolean) As Boolean
        ' Each direct child control of pnlSyohinGrid is enabled or disabled through late binding
        ' on Object. The function sets no return value, so it returns False.
        Dim objCtl As Object
        For Each objCtl In pnlSyohinGrid.Controls
            objCtl.Enabled = blnEnabled
        Next
    End Function

#End Region

#Region "商品が決定されればワークテーブルを作る"
    ''' <summary>
    ''' The result codes are as follows. 0 means the product ID is not positive. 2 means the product
    ''' is already in the grid. 1 means the procedure ran but wrote no rows for the product. -1 is
    ''' returned when rows exist, and also when the database open or reader fails or an exception
    ''' occurs.
    ''' </summary>
    Private Function PF_SetSyohinWorkTable(ByVal intSyohinID As Integer, ByVal intKirikaeYMD As Integer) As Integer
        Dim cDB As New clsDB            'データベース
        Dim drRS As Odbc.OdbcDataReader = Nothing
        Dim intResult As Integer = 0
        Dim strSQL As String = ""
        Dim intRtn As Integer = -1

        Try
            '値が小さかったらスルーする
            If intSyohinID <= 0 Then
                intRtn = 0
                Exit Try
            End If
            'すでに同じ商品が登録されていたら帰る
            For intResult = 0 To dgv_FromSyohinList.RowCount - 1
                ' The loop variable doubles as a sentinel. If no row matches, the loop leaves it
                ' at RowCount, which is never -1, so only a match sets it to -1.
                If dgv_FromSyohinList.Rows(intResult).Cells(CELL_CHANGE_SYO_ID).Value = intSyohinID Then
                    intResult = -1
                    Exit For
                End If
            Next
            If intResult = -1 Then
                intRtn = 2
                Exit Try
            End If

            'DBオープン
            If Not cDB.GF_DBOpen() Then Exit Try

            'Wrkテーブル作成
            cDB.GS_StartStoredProcedure("{CALL Tool_ST_PriceChange_GetContractRirekiNowPrice(?,?,?,?,?,?)}")
            '@intYMD,@intSyo_ID,@intShopID,@PCNAME,@USERNAME,@ResultCD
            cDB.GS_SetParameters("@intYMD", intKirikaeYMD)
            ' These parameters must be added in the same order as the six placeholders in the CALL
            ' text. The output @ResultCD is registered but never read here.
            cDB.GS_SetParameters("@intSyo_ID", intSyohinID)
            cDB.GS_SetParameters("@intShopID", CInt(cboShop.SelectedValue))
            ' The shop comes from the combo box, which stays locked while the conditions are
            ' fixed.
            cDB.GS_SetParameters("@PCNAME", gstrPCName, 50)
            cDB.GS_SetParameters("@USERNAME", gstrUserId, 50)
            cDB.GS_SetOutParameters("@ResultCD")
            '実行
            cDB.GS_RunStoredProcedure()
            'ストアドプロシージャ終了
            cDB.GS_EndStoredProcedure()

            ' The work table holds rows for many products, so the count is filtered to the product
            ' just processed.
            strSQL = "SELECT COUNT(*) FROM WrkTPriceChangeGridView WHERE Syo_ID = " & intSyohinID
            If Not cDB.GF_DBReader(strSQL, drRS, CType(-1, CommandBehavior)) Then Exit Try
            drRS.Read()
            'データがなければ１を返す。
            If GS_NullToIIf(drRS.GetValue(0), 0) = 0 Then
                intRtn = 1
            End If

        Catch Ex As Exception
            ' After the message is shown, intRtn remains -1 unless it was already set.
            GS_OkOnlyExclamationMSG(Ex.Message & vbCrLf & "が発生しました。" & vbCrLf & _
                                    "処理中にエラーが発生しました。" & vbCrLf & _
                                    "申し訳ありませんが画面はそのままで（株）さくらヴァンまでご連絡ください。")
        Finally
            cDB.GS_DRClose(drRS)
            'DBのクローズ処理
            cDB.GS_DBClose()
        End Try
        Return intRtn
    End Function
#End Region

#Region "入力されれば一覧取得を行う"
    ''' <summary>
    ''' The function returns True only if at least one new row was added to the grid. The query
    ''' groups rows so that each product and price pair appears once, sorted by code and branch with
    ''' higher prices first.
    ''' </summary>
    Private Function PF_ViewGrid() As Boolean
        Dim cDB As New clsDB            'データベース
        Dim drRS As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim result As Boolean = False
        Dim intCnt As Integer = 0       'ループ変数
        Dim intWork As Integer = 0

        Try
            If Not cDB.GF_DBOpen() Then Exit Try
            strSQL = "Select Syo_Name, Syo_CD, Branch_CD, WrkTPriceChangeGridView.Syo_ID, Price"
            strSQL = strSQL & " From WrkTPriceChangeGridView Inner Join MstSyohin On WrkTPriceChangeGridView.Syo_ID = MstSyohin.Syo_ID"
            strSQL = strSQL & " Where MstSyohin.DEL_FLG = 0"
            strSQL = strSQL & " Group By Syo_Name, Syo_CD, Branch_CD, WrkTPriceChangeGridView.Syo_ID, Price"
            strSQL = strSQL & " Order By Syo_CD, Branch_CD, Price Desc"
            If Not cDB.GF_DBReader(strSQL, drRS, CType(-1, CommandBehavior)) Then Exit Try
            While drRS.Read
                intWork = 0
                '初めに同じものがあるか判別
                For intCnt = 0 To dgv_FromSyohinList.RowCount - 1
                    ' The price cell holds formatted text, so its commas are removed before
                    ' comparing. For example, a cell showing "1,200" becomes "1200" and matches a
                    ' Price of 1200. Because And is used, both comparisons are always evaluated.
                    If dgv_FromSyohinList.Rows(intCnt).Cells(CELL_CHANGE_SYO_ID).Value = GS_NullToIIf(drRS("Syo_ID"), 0) And _
                       Replace(CStr(dgv_FromSyohinList.Rows(intCnt).Cells(CELL_CHANGE_PRICE).Value), ",", "") = GS_NullToIIf(drRS("Price"), 0) Then
                        intWork = -1
                        Exit For
                    End If
                Next
                '同じものがなければ追加
                If intWork <> -1 Then
                    With dgv_FromSyohinList
                        .Rows.Add()
                        With .Rows(.RowCount - 1)
                            .Cells(CELL_CHANGE_SYO_ID).Value = GS_NullToIIf(drRS("Syo_ID"), 0)                        '商品ID
                            .Cells(CELL_CHANGE_SYO_CD).Value = GS_NullToIIf(drRS("Syo_CD"), "")                       '商品コード
                            .Cells(CELL_CHANGE_SYO_NAME).Value = GS_NullToIIf(drRS("Syo_Name"), "")                       '商品名
                            .Cells(CELL_CHANGE_SYO_BRA_CD).Value = GS_NullToIIf(drRS("Branch_CD"), "")                       '商品枝番
                            ' Both the current-price cell and the change-price cell start with the
                            ' same value formatted by "#,##0", so 1200 is shown as "1,200".
                            .Cells(CELL_CHANGE_PRICE).Value = Format(CInt(drRS("Price")), "#,##0")                        '請求金額
                            .Cells(CELL_CHANGE_PRICE_CHG).Value = Format(CInt(drRS("Price")), "#,##0")                        '請求金額
                        End With
                    End With
                    result = True
                End If
            End While
        Catch Ex As Exception
            GS_OkOnlyExclamationMSG(Ex.Message & vbCrLf & "が発生しました。" & vbCrLf & _
                                    "処理中にエラーが発生しました。" & vbCrLf & _
                                    "申し訳ありませんが画面はそのままで（株）さくらヴァンまでご連絡ください。")
        Finally
            cDB.GS_DRClose(drRS)
            'DBのクローズ処理
            cDB.GS_DBClose()
        End Try
        Return result
    End Function
#End Region

#Region "Wrk削除"

    ''' <summary>
    ''' Every row of WrkTPriceChangeGridView is deleted, with no filter by PC or user. The function
    ''' returns True only when the delete statement reports success.
    ''' </summary>
    Private Function PF_DeleteWrk() As Boolean
        Dim cDB As New clsDB            'データベース
        Dim strSQL As String = ""
        Dim result As Boolean = False
        Dim intCnt As Integer = 0       'ループ変数

        Try
            If Not cDB.GF_DBOpen() Then Exit Try
            strSQL = "Delete From WrkTPriceChangeGridView"
            If Not cDB.GF_DBExecute(strSQL, False) Then Exit Try
            result = True

        Catch Ex As Exception
            GS_OkOnlyExclamationMSG(Ex.Message & vbCrLf & "が発生しました。" & vbCrLf & _
                                    "処理中にエラーが発生しました。" & vbCrLf & _
                                    "申し訳ありませんが画面はそのままで（株）さくらヴァンまでご連絡ください。")
        Finally
            'DBのクローズ処理
            cDB.GS_DBClose()
        End Try
        Return result
    End Function

#End Region

#Region "起動時開くテーブル作成"

    ''' <summary>
    ''' The function returns False when no StartLogin.ini is found or when the login name is
    ''' "default". The other failures stop the process directly with End.
    ''' </summary>
    Private Function PF_Startup() As Boolean

        Dim p() As Process = Diagnostics.Process.GetProcesses()
        Dim result As Boolean = True

        '起動チェックです。
        For Each proc As Process In p
            ' End ends the program at once, without closing forms or running further code.
            If proc.ProcessName = "DMC" Then
                MsgBox(proc.MainWindowTitle & " が起動しています。" & vbCrLf & _
                   "終了させてからもう一度実行してください。")
                End
            End If
        Next
        '多重起動チェック
        If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then
            MessageBox.Show("単価変更ツールはすでに起動しています", "確認メッセージ", _
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End
        End If
        Dim strCaption As String = ""   '
        Dim strVersion As String = ""   '
        Dim arrFiles As New System.Collections.ArrayList()  'Loginファイル配列
        Dim strInstallPath = ""
        If GF_ToolChkExistIniFile() = True Then
            strInstallPath = GF_ToolGet_Option_Setting()
            If strInstallPath = "" Then
                GS_OkOnlyExclamationMSG("宅配システムのインストール先フォルダが不明な為、" & vbCrLf & _
                                        "起動出来ません。" & vbCrLf & _
                                        "(宅配システムインストールフォルダパス設定エラー)" & vbCrLf & _
                                        "申し訳ありませんが画面はそのままで" & vbCrLf & _
                                        "（株）さくらヴァンまでご連絡下さい。" & vbCrLf & _
                                        "　営業時間 午前9：00～午後5：00" & vbCrLf & _
                                        "　(日曜、祝日、年末年始は除きます)")
                End '　プログラム終了
            End If
        Else
            GS_OkOnlyExclamationMSG("宅配システムのインストール先フォルダが不明な為、" & vbCrLf & _
                      "起動出来ません。" & vbCrLf & _
                      "(宅配システムインストールフォルダパス設定エラー)" & vbCrLf & _
                      "申し訳ありませんが画面はそのままで" & vbCrLf & _
                      "（株）さくらヴァンまでご連絡下さい。" & vbCrLf & _
                      "　営業時間 午前9：00～午後5：00" & vbCrLf & _
                      "　(日曜、祝日、年末年始は除きます)")
            '　プログラム終了
            End
        End If
        '起動ファイルの取得
        GetAllFiles(strInstallPath, "StartLogin.ini", arrFiles)
        ' Only the first StartLogin.ini that GetAllFiles finds is read.
        If arrFiles.Count > 0 Then
            'Loginファイルが存在する場合
            g_strDataSource = "DMC For SQLServer"
            'ログインネームの取得（INIから取得）
            gstrIDName = GFStr_ReadTextFile("INFO", "LOGIN", CStr(arrFiles(0)))
            ' A login name of "default" fails the startup without showing any message.
            If gstrIDName = "default" Then
                'ログイン出来ない状態
                result = False
            Else
                ' The database password is the login name read from the ini file with the PWD_ADD
                ' suffix appended.
                gstrPass = gstrIDName + PWD_ADD

                '入金情報の選択可能チェック
                g_blnNyukinCheck = PF_DB_ModeCheck()

                '各種処理を行います。
                If PS_StartupRun() Then
                    ' The PS_StartupRun result only decides whether this call runs. PF_Startup
                    ' still returns True when PS_StartupRun returns False.
                    GS_Change_SQL_LIKE_Word()
                End If
            End If

        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' The method sets the global mode flags and checks the version, the settings table, the
    ''' settings record and the billing setting. Fatal conditions end the process with End. The
    ''' return value is False when the standby query or the database version check failed.
    ''' </summary>
    Private Function PS_StartupRun() As Boolean
        Dim bln請求計算対象あり As Boolean             '請求計算対象データの有無
        Dim blnFlg As Boolean                          '処理終了フラグ
        Dim blnSetting As Boolean
        Dim blnSystemSetting As Boolean

        '新しく追加したマルチ拠点期間料金が利用可能かそうでないのか。
        If GF_TableCheck("MstShopStandby") Then
            Dim strSQL = ""                 'SQL文
            Dim cDB As New clsDB            'データベース
            Dim drRS As Odbc.OdbcDataReader = Nothing

            strSQL = " SELECT StandbyStatus "
            strSQL = strSQL & " FROM MstShopStandby "
            strSQL = strSQL & " WHERE StandbyItemCD = 99991 "
            strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId

            Try

                'DBオープン
                If Not cDB.GF_DBOpen() Then Throw New Exception

                'データリーダー取得
                If Not cDB.GF_DBReader(strSQL, drRS, CType(-1, CommandBehavior)) Then Throw New Exception

                '該当データが存在する時
                If drRS.HasRows Then

                    '読込
                    drRS.Read()

                    'マルチ拠点が使用できる場合
                    If drRS("StandbyStatus") = 1 Then
                        g_MltiBasedFlg = True
                    Else
                        g_MltiBasedFlg = False
                    End If

                Else
                    g_MltiBasedFlg = False
                End If

                blnFlg = True
            Catch ex As Exception
                blnFlg = False
                ' This resets the legacy Err object so that the swallowed failure leaves no error
                ' state behind. blnFlg still reports the failure.
                Err.Clear()
            Finally

                cDB.GS_DRClose(drRS)
                cDB.GS_DBClose()

            End Try

        Else

            g_MltiBasedFlg = False
            blnFlg = True

        End If

        'バージョンチェック
        If Not PF_CheckVersion() Then                          'DB情報からソフトのバージョン取得
            GS_OkOnlyExclamationMSG("DBがバージョン対応前、または店舗マスタが不正です。" & vbCrLf & _
                                  "お手数ですが、㈱さくらヴァンまでご連絡をお願い致します。")
            ' A failed database version check is recorded in the return value, but startup
            ' continues.
            blnFlg = False
        End If

        '枝番までチェック
        If Val(gstrSubNoVersion) < 180000 Then
            GS_OkOnlyExclamationMSG("このツールはシステムのバージョンが1.8.0.0以上で利用可能です。" & vbCrLf & _
                              "お手数ですが、㈱さくらヴァンまでご連絡をお願い致します。")
            blnFlg = False
            Me.Close()
            End
        End If


        'システムオプション設定管理用テーブル存在チェック
        If Not GF_CheckTblSystemSetting(blnSetting) Then End

        ' A missing settings table ends the program after the message, while a failure of the
        ' check itself ends it silently just above.
        If blnSetting = False Then
            GS_OkOnlyExclamationMSG("システムのオプション設定管理用テーブルが存在しません。" & vbCrLf & _
                                    "申し訳ありませんが画面はそのままで" & vbCrLf & _
                                    "（株）さくらヴァンまでご連絡下さい。" & vbCrLf & _
                                    "　営業時間 午前9：00～午後5：00" & vbCrLf & _
                                    "　(日曜、祝日、年末年始は除きます)")
            End '　プログラム終了
        End If

        'オプション設定レコード存在チェック
        If Not GF_CheckSystemSetting(blnSystemSetting) Then End

        ' When the settings record is missing, the program only warns and keeps running. The
        ' option globals then stay as they were before this call.
        If blnSystemSetting = False Then
            GS_OkOnlyExclamationMSG("システムのオプション設定が行われていません。" & vbCrLf & _
                                    "申し訳ありませんが画面はそのままで" & vbCrLf & _
                                    "（株）さくらヴァンまでご連絡下さい。" & vbCrLf & _
                                    "　営業時間 午前9：00～午後5：00" & vbCrLf & _
                                    "　(日曜、祝日、年末年始は除きます)")

        Else
            'システムオプションレコード取得
            If Not GF_GetSystemSetting() Then End

        End If

        ' Values other than the two listed leave g_blnNyukinCheck as PF_DB_ModeCheck set it.
        Select Case g_strOption_Nyukin
            Case "使用不可能"
                '画面から入金情報を外して処理する
                g_blnNyukinCheck = False

            Case "使用可能"
                g_blnNyukinCheck = True

        End Select

        ' Values other than the two listed leave g_blnPointCheck unchanged.
        Select Case g_strOption_Point
            Case "使用不可能"
                '画面からポイント情報を外して処理する
                g_blnPointCheck = False

            Case "使用可能"
                g_blnPointCheck = True

        End Select

        '請求・精算対象モデル存在チェック
        bln請求計算対象あり = False

        ' The check returns the existence of the setting through its last ByRef argument. A False
        ' return means the setting record itself is absent, and this ends the program.
        If GF_GetShopStandby_DataCheck(4, 1, 1, bln請求計算対象あり) Then

            If bln請求計算対象あり = True Then
                g_SeikyuTaisyoFlg = True
            Else
                g_SeikyuTaisyoFlg = False
            End If

        Else
            GS_OkOnlyExclamationMSG("MstShopStandbyテーブルに '請求計算・請求印刷設定'" & vbCrLf & _
                                    "レコードが存在しません。" & vbCrLf & _
                                    "（株）さくらヴァンまでご連絡下さい。" & vbCrLf & _
                                    "　営業時間 午前9：00～午後5：00" & vbCrLf & _
                                    "　(日曜、祝日、年末年始は除きます)")
            blnFlg = False
            Me.Close()
            End

        End If

        'ログイン権限の有無を取得しておく
        Call GF_GetShopStandby_DataCheck(0, 1, 1, g_LoginAuthorityFlg)


        ' blnFlg is False when the standby query threw or the database version check failed.
        ' Otherwise it is True.
        Return blnFlg

    End Function

#End Region


End Class
