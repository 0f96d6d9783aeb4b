'***************************************************************************
' クラス名    ：   clsPrintClientList
' 機能        ：   帳票出力（得意先別商品リスト）
' 備考        ：   GF_RouteCourseData が条件（店舗・配達コース・商品・基準日・帳票の種類）に合う
'                  契約をデータベースから読み WrkCSV_List に入れ、PrintOut がその行を
'                  帳票エンジンに並べてプレビュー（frmPrint / frmPrintXGA）または印刷する。
'***************************************************************************
Public Class clsPrintClientList
    Inherits DataDynamics.ActiveReports.ActiveReport3

#Region "定数宣言"
    '配達方法（TblContract.DeliveryTypeID = Mod_Const.enuDeliveryType）の表示名
    Private Shared ReadOnly DELIVERY_WAY_NAME() As String = {"", "毎週", "隔週", "週指定", "二週飛び", "三週飛び", "四週飛び"}
    '曜日別本数の列（TblContract の列、HonsuValue_1 = 日 … HonsuValue_7 = 土）
    Private Shared ReadOnly WEEK_COLUMN() As String = {"Sun", "Mon", "Tue", "Wed", "Thu", "Fri", "Sat"}
    ''' <summary>
    ''' Weekday labels, kept index-parallel to WEEK_COLUMN (0 to 6). The same labels serve as the
    ''' report's weekday column headings and are stored in each work row's HonsuCol_n columns.
    ''' </summary>
    Private Shared ReadOnly WEEK_NAME() As String = {WEEKTYPE_1, WEEKTYPE_2, WEEKTYPE_3, WEEKTYPE_4, WEEKTYPE_5, WEEKTYPE_6, WEEKTYPE_7}
#End Region

#Region "公開関数"
    '****************************************************************
    '　機能：条件に合う契約を WrkCSV_List に入れる（この PC・ユーザーの前回分は消す）
    '　引数：sttInfo - 印刷条件
    '　戻値：1 件以上入れば True（0 件はメッセージを出して False）
    '****************************************************************
    Public Function GF_RouteCourseData(ByVal sttInfo As clsPrintReportsMain.ReportPrintInfo) As Boolean
        Dim objDB As New clsDB
        Dim dtblContract As New DataTable
        Dim lstParams As New List(Of Object)
        Dim strSQL As String

        ' The result stays False on every early exit. Only the line after all inserts succeed sets
        ' it to True.
        GF_RouteCourseData = False
        ' The SQL is built before the connection opens. lstParams is filled in the same order as
        ' the ? placeholders appear in the statement, and the adapter call relies on that order.
        strSQL = PF_GetSQL(sttInfo, lstParams)

        Try
            ' Exit Function inside Try still runs the Finally block, so the connection is closed
            ' on every failure path.
            If objDB.GF_DBOpen() = False Then Exit Function
            If objDB.GF_DBAdapter(strSQL, dtblContract, lstParams.ToArray()) = False Then Exit Function

            '複数契約リストは対象商品の契約が 2 件以上ある顧客だけ
            If sttInfo.enuPrintKind = clsPrintReportsMain.ReportPrintKind.ClientList_Multiple Then
                ' The filtering runs in memory after the fetch, so the zero-row check below sees
                ' the filtered table. If every client has only one matching contract, the result
                ' is the "no report" message.
                PS_KeepMultipleClient(dtblContract)
            End If

            ' When nothing matches, the DELETE below is never reached, so this PC and user's
            ' earlier rows in WrkCSV_List are left as they were.
            If dtblContract.Rows.Count = 0 Then
                GS_OkOnlyInfoMSG("出力する帳票がありません。")
                Exit Function
            End If

            '前回分を削除して入れ直す
            If objDB.GF_DBExecute("DELETE FROM WrkCSV_List WHERE PCNAME = ? AND USERNAME = ?", PF_WrkKey()) = False Then Exit Function
            ' Each contract becomes one work row. PF_InsertSQL supplies 43 placeholders, and
            ' PF_WrkRowValues supplies 43 values in the same column order. The first failed insert
            ' returns False.
            For Each drContract As DataRow In dtblContract.Rows
                If objDB.GF_DBExecute(PF_InsertSQL(), PF_WrkRowValues(drContract)) = False Then Exit Function
            Next

            GF_RouteCourseData = True
        Finally
            objDB.GS_DBClose()
        End Try
    End Function

    '****************************************************************
    '　機能：WrkCSV_List の行を帳票に並べ、プレビューまたは印刷する
    '　引数：sttInfo - 印刷条件（enuPrintMode：Preview = 画面、Print = 印刷）
    '　戻値：成功時 True
    '****************************************************************
    Public Function PrintOut(ByVal sttInfo As clsPrintReportsMain.ReportPrintInfo) As Boolean
        Dim objDB As New clsDB
        Dim dtblList As New DataTable
        Dim objFRMPrint As Object

        ' PrintOut returns False only if the work rows cannot be opened or read. Both output
        ' branches below end in True.
        PrintOut = False
        Try
            If objDB.GF_DBOpen() = False Then Exit Function
            ' The sort puts rows in route order: shop, course and delivery order, then client,
            ' then product sort number and code, with spot date breaking the last ties. The report
            ' therefore lists customers as a driver meets them.
            If objDB.GF_DBAdapter("SELECT * FROM WrkCSV_List WHERE PCNAME = ? AND USERNAME = ?" & _
                                  " ORDER BY Shop_CD, Course_CD, DeliveryJun, ClientCD, Syo_SortNo, Syo_CD, SpotYMD", _
                                  dtblList, PF_WrkKey()) = False Then Exit Function
        Finally
            ' The connection is released before any report work starts. Later steps use only the
            ' in-memory DataTable.
            objDB.GS_DBClose()
        End Try

        ' The DataSource must be set before PS_SetLayout, because the page footer reads its row
        ' count from this table.
        Me.DataSource = dtblList
        ' GF_GetShopName opens and closes its own connection for the heading text.
        PS_SetLayout(sttInfo, GF_GetShopName(sttInfo.intShopID))

        If sttInfo.enuPrintMode = clsPrintReportsMain.PrintMode.Print Then
            ' Run(False) builds the document pages so that Document.Print has something to send to
            ' the printer.
            Me.Run(False)
            Me.Document.Print(False, False, False)
        Else
            '標準サイズ以下の場合はスクロールバー付きを採用
            If 1024 > Screen.PrimaryScreen.Bounds.Height Then
                objFRMPrint = New frmPrintXGA
            Else
                objFRMPrint = New frmPrint
            End If
            objFRMPrint.WindowState = FormWindowState.Maximized
            objFRMPrint.Text = "帳票"
            ' objFRMPrint is typed Object, so SetDefineClass is late-bound and works for either
            ' form class.
            objFRMPrint.SetDefineClass(Me)
            objFRMPrint.ShowDialog()
            ' ShowDialog blocks until the preview is closed, so disposing right after it is done
            ' only once the user finishes.
            objFRMPrint.Dispose()
        End If

        Return True
    End Function
#End Region

#Region "プライベート関数"
    '****************************************************************
    '　機能：条件に合う契約を読む SQL
    '　備考：基準日 B に対し
    '　　　：　得意先別（Price）… B 時点で配達中（開始 <= B、終了 0 か >= B、休止期間外）
    '　　　：　変更（Change）  … B より後に始まる契約（切替で本数が変わった可能性）
    '　　　：　複数（Multiple）… Price と同じ契約（顧客ごとの件数は PS_KeepMultipleClient）
    '　　　：　対象外（NotChange）… 毎週以外の配達方法、または B 以降のスポット
    '　　　：　　（blnAfterCheck のときは B より前に終わった契約を除く）
    '****************************************************************
    Private Function PF_GetSQL(ByVal sttInfo As clsPrintReportsMain.ReportPrintInfo, ByVal io_lstParams As List(Of Object)) As String
        Dim strSQL As String
        ' strBaseDay must convert with CInt, or this throws before any SQL is built. The same
        ' integer is compared directly against the integer date columns.
        Dim intBaseYMD As Integer = CInt(sttInfo.strBaseDay)
        ' ACTIVE holds four ?, all bound to the base date. A contract is dropped while suspended.
        ' For example, with a suspension start of 0 there is no suspension; a suspension that
        ' began on or before the base date and has end 0, or an end on or after it, excludes the
        ' row.
        Const ACTIVE As String = " AND TblContract.DeliveryStartYMD <= ?" & _
                                 " AND (TblContract.DeliveryEndYMD = 0 OR TblContract.DeliveryEndYMD >= ?)" & _
                                 " AND NOT (TblContract.DeliveryStopStartYMD <> 0 AND TblContract.DeliveryStopStartYMD <= ?" & _
                                 " AND (TblContract.DeliveryStopEndYMD = 0 OR TblContract.DeliveryStopEndYMD >= ?))"

        strSQL = "SELECT TblContract.HanbaitenID, MstShop.Shop_CD, MstShop.Shop_Name, MstCourse.Course_CD, MstCourse.Course_Name"
        strSQL &= ", TblClientDelivery.DeliveryJun, TblClientDelivery.MapNo, TblClientDelivery.BoxPosition, TblClientDelivery.Notes1"
        strSQL &= ", TblClient.ClientID, TblClient.ClientCD, TblClient.ClientName, TblClient.Address1, TblClient.Address2, TblClient.Tel1"
        strSQL &= ", MstSyohin.Syo_ID, MstSyohin.Syo_CD, MstSyohin.Syo_Name, MstSyohin.Syo_SortNo, TblContract.Price"
        strSQL &= ", TblContract.Sun, TblContract.Mon, TblContract.Tue, TblContract.Wed, TblContract.Thu, TblContract.Fri, TblContract.Sat"
        strSQL &= ", TblContract.DeliveryTypeID, TblContract.DeliveryStartYMD, TblContract.DeliveryEndYMD"
        strSQL &= ", TblContract.SpotFlg, TblContract.SpotYMD, TblContract.SpotItemCnt, TblContract.ContractID"
        ' Client and product are INNER joins, so contracts whose client or product record is
        ' missing never appear. Delivery, course and shop are LEFT joins, so their columns may be
        ' null and are turned into empty text later.
        strSQL &= " FROM ((((TblContract"
        strSQL &= " INNER JOIN TblClient ON TblContract.ClientID = TblClient.ClientID AND TblContract.HanbaitenID = TblClient.HanbaitenID)"
        strSQL &= " INNER JOIN MstSyohin ON TblContract.Syo_ID = MstSyohin.Syo_ID AND TblContract.HanbaitenID = MstSyohin.HanbaitenID)"
        strSQL &= " LEFT JOIN TblClientDelivery ON TblClient.ClientID = TblClientDelivery.ClientID AND TblClient.ShopID = TblClientDelivery.ShopID AND TblClient.HanbaitenID = TblClientDelivery.HanbaitenID)"
        strSQL &= " LEFT JOIN MstCourse ON TblClientDelivery.DeliveryID = MstCourse.Course_ID AND TblClientDelivery.HanbaitenID = MstCourse.HanbaitenID)"
        strSQL &= " LEFT JOIN MstShop ON TblClient.ShopID = MstShop.Shop_ID AND TblClient.HanbaitenID = MstShop.HanbaitenID"
        strSQL &= " WHERE TblContract.HanbaitenID = ? AND TblClient.DEL_FLG = 0 AND MstSyohin.DEL_FLG = 0"
        ' This first parameter binds the single ? in the WHERE clause above. Every later Add must
        ' follow placeholder order.
        io_lstParams.Add(gintHanbaitenId)

        '商品・店舗（-1 = 全店）・配達コース（Nothing = 全コース）
        strSQL &= " AND TblContract.Syo_ID IN (" & PF_AddInParams(sttInfo.intSyohinID, io_lstParams) & ")"
        ' A shop ID of -1 means all shops, so no shop condition or parameter is added.
        If sttInfo.intShopID <> -1 Then
            strSQL &= " AND TblContract.ShopID = ?"
            io_lstParams.Add(sttInfo.intShopID)
        End If
        ' When courses are given, clients with no TblClientDelivery row drop out, because their
        ' null DeliveryID fails the IN list.
        If Not sttInfo.intHaitatsuCourseId Is Nothing Then
            strSQL &= " AND TblClientDelivery.DeliveryID IN (" & PF_AddInParams(sttInfo.intHaitatsuCourseId, io_lstParams) & ")"
        End If
        ' SpotFlg is compared as text '0' here and in every case below.
        If sttInfo.blnSpotOnly Then strSQL &= " AND TblContract.SpotFlg <> '0'"

        ' Each report kind appends its own date rule. A kind not listed here gets no date
        ' condition at all.
        Select Case sttInfo.enuPrintKind
            Case clsPrintReportsMain.ReportPrintKind.ClientList_Price, clsPrintReportsMain.ReportPrintKind.ClientList_Multiple
                strSQL &= " AND TblContract.SpotFlg = '0'" & ACTIVE
                ' These are four copies of the base date for the four ? in ACTIVE.
                io_lstParams.AddRange(New Object() {intBaseYMD, intBaseYMD, intBaseYMD, intBaseYMD})
            Case clsPrintReportsMain.ReportPrintKind.ClientList_Change
                ' Only regular contracts starting strictly after the base date are kept. A
                ' contract starting on the base date itself is excluded.
                strSQL &= " AND TblContract.SpotFlg = '0' AND TblContract.DeliveryStartYMD > ?"
                io_lstParams.Add(intBaseYMD)
            Case clsPrintReportsMain.ReportPrintKind.ClientList_NotChange
                ' This is two alternatives joined by OR: regular contracts whose delivery type is
                ' not weekly, or spot contracts dated on or after the base date. Parameter order
                ' is the type value, then the optional end-date value, then the spot date.
                strSQL &= " AND ((TblContract.SpotFlg = '0' AND TblContract.DeliveryTypeID <> ?"
                io_lstParams.Add(CInt(enuDeliveryType.EVERY_WEEK))
                ' The end-date limit sits inside the first parenthesis, so it applies only to
                ' regular contracts, never to spot ones.
                If sttInfo.blnAfterCheck Then
                    strSQL &= " AND (TblContract.DeliveryEndYMD = 0 OR TblContract.DeliveryEndYMD >= ?)"
                    io_lstParams.Add(intBaseYMD)
                End If
                strSQL &= ") OR (TblContract.SpotFlg <> '0' AND TblContract.SpotYMD >= ?))"
                io_lstParams.Add(intBaseYMD)
        End Select

        Return strSQL
    End Function

    '****************************************************************
    '　機能：IN ( … ) の ? の並びを作り、値を加える（{3, 5} → "?,?"）
    '****************************************************************
    Private Function PF_AddInParams(ByVal intValues() As Integer, ByVal io_lstParams As List(Of Object)) As String
        Dim strIn As String = ""
        For Each intValue As Integer In intValues
            ' strIn is empty only before the first value, so that value gets no leading comma.
            strIn &= IIf(strIn = "", "?", ",?")
            io_lstParams.Add(intValue)
        Next
        Return strIn
    End Function

    '****************************************************************
    '　機能：対象商品の契約が 2 件以上ある顧客の行だけ残す
    '****************************************************************
    Private Sub PS_KeepMultipleClient(ByVal io_dtblContract As DataTable)
        ' This works in two passes: first count rows per ClientID across all selected products,
        ' then delete. Two contracts for the same product also count as two.
        Dim dicCount As New Dictionary(Of Integer, Integer)
        Dim intClientID As Integer

        For Each drContract As DataRow In io_dtblContract.Rows
            intClientID = CInt(drContract("ClientID"))
            ' On a first sighting the lookup falls back to 0, so the count becomes 1.
            dicCount(intClientID) = If(dicCount.ContainsKey(intClientID), dicCount(intClientID), 0) + 1
        Next
        ' Rows are removed from the end so that RemoveAt does not shift rows not yet visited. For
        ' example, client 10 with two rows stays, and client 11 with one row is removed.
        For i As Integer = io_dtblContract.Rows.Count - 1 To 0 Step -1
            If dicCount(CInt(io_dtblContract.Rows(i)("ClientID"))) < 2 Then io_dtblContract.Rows.RemoveAt(i)
        Next
    End Sub

    '****************************************************************
    '　機能：ワークの行を識別する値（PC 名・ログインユーザー）
    '****************************************************************
    Private Function PF_WrkKey() As Object()
        ' DELETE, INSERT and SELECT all use this key, so the same 50-character truncation keeps
        ' the three matching one another.
        Return New Object() {Left(Environment.MachineName, 50), Left(gstrIDName, 50)}
    End Function

    '****************************************************************
    '　機能：ワークに 1 行入れる SQL（値はすべて ?、PF_WrkRowValues の順）
    '****************************************************************
    Private Function PF_InsertSQL() As String
        ' There are 21 fixed columns here, then 14 weekday columns, then 8 trailing columns: 43 in
        ' all.
        Dim strColumns As String = "HanbaitenID, ShopAndCourse_CD, Shop_CD, Shop_Name, Course_CD, Course_Name" & _
                                   ", DeliveryJun, MapNo, BoxPosition, Notes1, ClientCDAndCK_CD, ClientID, ClientCD, ClientName, Address, Tel1" & _
                                   ", Syo_ID, Syo_CD, Syo_Name, Price, Syo_SortNo"
        Dim strValues As String = ""

        For i As Integer = 1 To 7
            strColumns &= ", HonsuValue_" & i & ", HonsuCol_" & i
        Next
        strColumns &= ", DeliveryWay, DeliveryDateInfo, PCNAME, USERNAME, SpotFlg, SpotYMD, SpotItemCnt, ContractID"
        ' The placeholder count is the number of comma-separated column names, which is 43. This
        ' holds because no column name contains a comma.
        For i As Integer = 0 To Split(strColumns, ",").Length - 1
            strValues &= IIf(i = 0, "?", ",?")
        Next
        Return "INSERT INTO WrkCSV_List (" & strColumns & ") VALUES (" & strValues & ")"
    End Function

    '****************************************************************
    '　機能：契約 1 行からワークの値を作る（PF_InsertSQL の列の順）
    '　備考：曜日別本数は毎週などは曜日ごとの本数、スポットはスポット日の曜日に本数。
    '　　　：文字列はワークの列の長さで切る。
    '****************************************************************
    Private Function PF_WrkRowValues(ByVal drContract As DataRow) As Object()
        Dim lstValues As New List(Of Object)
        Dim strShopCD As String = CStr(GS_NullToIIf(drContract("Shop_CD"), ""))
        Dim strCourseCD As String = CStr(GS_NullToIIf(drContract("Course_CD"), ""))
        Dim strClientCD As String = CStr(GS_NullToIIf(drContract("ClientCD"), ""))
        ' A null SpotFlg counts as "0", meaning a regular contract.
        Dim blnSpot As Boolean = CStr(GS_NullToIIf(drContract("SpotFlg"), "0")) <> "0"
        Dim intSpotYMD As Integer = CInt(GS_NullToIIf(drContract("SpotYMD"), 0))
        Dim intTypeID As Integer = CInt(GS_NullToIIf(drContract("DeliveryTypeID"), 0))
        ' A value of -1 matches no weekday index. A spot contract without a date therefore leaves
        ' all seven quantity cells empty.
        Dim intSpotWeek As Integer = -1
        Dim strDateInfo As String

        ' DayOfWeek runs from Sunday = 0 to Saturday = 6, the same indexes as WEEK_COLUMN. For
        ' example, a spot date on a Wednesday gives 3, so HonsuValue_4 receives SpotItemCnt.
        If blnSpot And intSpotYMD > 0 Then intSpotWeek = GF_IntToDate(intSpotYMD).DayOfWeek

        ' The shop and course codes are joined without a separator, for example "01" and "A1"
        ' become "01A1". ClientCD is stored twice, cut to 8 and to 6 characters. The two address
        ' lines are joined with no space.
        lstValues.AddRange(New Object() {drContract("HanbaitenID"), Left(strShopCD & strCourseCD, 12), Left(strShopCD, 4), _
            PF_Cut(drContract("Shop_Name"), 50), Left(strCourseCD, 4), PF_Cut(drContract("Course_Name"), 20), drContract("DeliveryJun"), _
            PF_Cut(drContract("MapNo"), 6), PF_Cut(drContract("BoxPosition"), 20), PF_Cut(drContract("Notes1"), 30), Left(strClientCD, 8), _
            drContract("ClientID"), Left(strClientCD, 6), PF_Cut(drContract("ClientName"), 50), _
            PF_Cut(CStr(GS_NullToIIf(drContract("Address1"), "")) & CStr(GS_NullToIIf(drContract("Address2"), "")), 100), _
            PF_Cut(drContract("Tel1"), 14), drContract("Syo_ID"), PF_Cut(drContract("Syo_CD"), 7), PF_Cut(drContract("Syo_Name"), 24), _
            drContract("Price"), drContract("Syo_SortNo")})

        For i As Integer = 0 To 6
            If blnSpot Then
                lstValues.Add(If(i = intSpotWeek, CStr(GS_NullToIIf(drContract("SpotItemCnt"), "")), ""))
            Else
                ' A regular contract copies each weekday column as is, for example Mon into
                ' HonsuValue_2. A null value becomes empty text.
                lstValues.Add(CStr(GS_NullToIIf(drContract(WEEK_COLUMN(i)), "")))
            End If
            ' Each quantity value is followed by its weekday label, matching the HonsuValue_n,
            ' HonsuCol_n pairs in PF_InsertSQL.
            lstValues.Add(WEEK_NAME(i))
        Next

        If blnSpot Then
            strDateInfo = If(intSpotYMD > 0, Format(GF_IntToDate(intSpotYMD), "yyyy/MM/dd"), "")
        Else
            ' A zero date prints as blank. For example, a start with end 0 gives "yyyy/MM/dd～"
            ' with nothing after the mark.
            strDateInfo = PF_YMDText(drContract("DeliveryStartYMD")) & "～" & PF_YMDText(drContract("DeliveryEndYMD"))
        End If
        ' Spot contracts always show スポット. Otherwise, a type of 0 or beyond the name table gives a
        ' blank, and type 1 gives 毎週.
        lstValues.Add(If(blnSpot, "スポット", If(intTypeID > 0 And intTypeID < DELIVERY_WAY_NAME.Length, DELIVERY_WAY_NAME(intTypeID), "")))
        lstValues.Add(strDateInfo)
        ' The PC and user key goes in the PCNAME and USERNAME positions.
        lstValues.AddRange(PF_WrkKey())
        ' SpotFlg is stored as numeric 1 or 0 whatever text it had, and a null spot date is stored
        ' as 0.
        lstValues.AddRange(New Object() {If(blnSpot, 1, 0), intSpotYMD, drContract("SpotItemCnt"), drContract("ContractID")})
        Return lstValues.ToArray()
    End Function

    Private Function PF_Cut(ByVal objValue As Object, ByVal intLen As Integer) As String
        ' Null becomes empty text. Left returns shorter strings whole, so only longer values are
        ' cut.
        Return Left(CStr(GS_NullToIIf(objValue, "")), intLen)
    End Function

    '日付の整数（0 は空白）を yyyy/MM/dd にする
    Private Function PF_YMDText(ByVal objYMD As Object) As String
        ' A null date is treated like 0 and yields an empty string.
        Dim intYMD As Integer = CInt(GS_NullToIIf(objYMD, 0))
        Return If(intYMD > 0, Format(GF_IntToDate(intYMD), "yyyy/MM/dd"), "")
    End Function

    '****************************************************************
    '　機能：見出しに出す店舗名（-1 は全店）
    '****************************************************************
    Friend Shared Function GF_GetShopName(ByVal in_intShopID As Integer) As String
        Dim objDB As New clsDB
        Dim dtblShop As New DataTable

        ' This returns before Try, so the unopened clsDB is never closed on this path.
        If in_intShopID = -1 Then Return "全店"
        Try
            ' AndAlso stops at the first failure, so no query runs on a failed open and no row is
            ' read from an empty result.
            If objDB.GF_DBOpen() AndAlso _
               objDB.GF_DBAdapter("SELECT Shop_Name FROM MstShop WHERE Shop_ID = ? AND HanbaitenID = ?", dtblShop, New Object() {in_intShopID, gintHanbaitenId}) AndAlso _
               dtblShop.Rows.Count > 0 Then
                Return CStr(GS_NullToIIf(dtblShop.Rows(0)(0), ""))
            End If
        Finally
            objDB.GS_DBClose()
        End Try
        ' An empty name comes back when the open, the query or the lookup fails.
        Return ""
    End Function

    '****************************************************************
    '　機能：帳票のレイアウト（見出し：題名と条件・列名、明細：各列、フッター：出力日時）
    '****************************************************************
    Private Sub PS_SetLayout(ByVal sttInfo As clsPrintReportsMain.ReportPrintInfo, ByVal in_strShopName As String)
        Dim strTitle As String = ""
        Dim strCourse As String = "全コース"

        ' Any other report kind leaves the title empty.
        Select Case sttInfo.enuPrintKind
            Case clsPrintReportsMain.ReportPrintKind.ClientList_Price : strTitle = "対象商品契約顧客リスト"
            Case clsPrintReportsMain.ReportPrintKind.ClientList_Change : strTitle = "切替後修正が必要な顧客リスト"
            Case clsPrintReportsMain.ReportPrintKind.ClientList_Multiple : strTitle = "対象商品を複数契約している顧客リスト"
            Case clsPrintReportsMain.ReportPrintKind.ClientList_NotChange : strTitle = "切替処理対象外顧客リスト"
        End Select
        ' Only the number of chosen courses is shown, for example three IDs give "3コース".
        If Not sttInfo.intHaitatsuCourseId Is Nothing Then strCourse = sttInfo.intHaitatsuCourseId.Length & "コース"
        Me.Document.Name = strTitle
        ' Header labels and detail fields share the same X offsets so columns line up. The weekday
        ' columns step 0.3 from 8.2, putting the seventh at 10.0, just before 配達方法 at 10.4.
        Me.PrintWidth = 12.0!

        With Me.PageHeader.Controls
            .Clear()
            .Add(clsReportTaxKbnChangeClientList.GF_NewText(strTitle, "", 4.0!, 0.0!))
            ' The product part shows only how many products were chosen, not their names.
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("基準日：" & Format(GF_IntToDate(CInt(sttInfo.strBaseDay)), "yyyy/MM/dd") & _
                                                            "　店舗：" & in_strShopName & "　配達コース：" & strCourse & _
                                                            "　商品：" & sttInfo.intSyohinID.Length & "品", "", 0.0!, 0.25!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("ｺｰｽ", "", 0.0!, 0.5!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("順", "", 0.5!, 0.5!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("顧客CD", "", 1.0!, 0.5!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("顧客名", "", 1.7!, 0.5!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("電話番号", "", 3.5!, 0.5!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("商品CD", "", 4.9!, 0.5!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("商品名", "", 5.6!, 0.5!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("単価", "", 7.6!, 0.5!))
            For i As Integer = 0 To 6
                .Add(clsReportTaxKbnChangeClientList.GF_NewText(WEEK_NAME(i), "", 8.2! + 0.3! * i, 0.5!))
            Next
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("配達方法", "", 10.4!, 0.5!))
            ' The rule under the column headings spans the full 12-unit print width.
            .Add(New DataDynamics.ActiveReports.Line With {.X1 = 0.0!, .Y1 = 0.75!, .X2 = 12.0!, .Y2 = 0.75!})
        End With

        With Me.Detail.Controls
            .Clear()
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("", "Course_CD", 0.0!, 0.0!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("", "DeliveryJun", 0.5!, 0.0!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("", "ClientCD", 1.0!, 0.0!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("", "ClientName", 1.7!, 0.0!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("", "Tel1", 3.5!, 0.0!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("", "Syo_CD", 4.9!, 0.0!))
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("", "Syo_Name", 5.6!, 0.0!))
            ' The price uses "#,##0", so 1234 prints as 1,234.
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("", "Price", 7.6!, 0.0!, "#,##0"))
            For i As Integer = 0 To 6
                .Add(clsReportTaxKbnChangeClientList.GF_NewText("", "HonsuValue_" & (i + 1), 8.2! + 0.3! * i, 0.0!))
            Next
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("", "DeliveryWay", 10.4!, 0.0!))
        End With

        With Me.PageFooter.Controls
            .Clear()
            ' The footer text is fixed once at layout time. The count is the number of work rows
            ' PrintOut loaded into DataSource before calling here.
            .Add(clsReportTaxKbnChangeClientList.GF_NewText("出力日時：" & Format(Now, "yyyy/MM/dd HH:mm") & "　件数：" & _
                                                            CType(Me.DataSource, DataTable).Rows.Count & "件", "", 0.0!, 0.0!))
        End With
    End Sub
#End Region

End Class
