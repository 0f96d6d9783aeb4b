'***************************************************************************
' クラス名    ：   clsReportTaxKbnChangeClientList
' 機能        ：   単価変更の顧客一覧表（対象顧客／対象外顧客／未来単価変更顧客）
' 備考        ：   GS_SetJoken の条件に合う行をデータベース（WrkTPriceChangeGridView と
'                  契約・顧客・商品）から読み、帳票エンジンのページに並べる。
'                  frmPrint / frmPrintXGA が Document と Run を使って表示する。
'***************************************************************************
Public Class clsReportTaxKbnChangeClientList
    Inherits DataDynamics.ActiveReports.ActiveReport3

#Region "定数・変数宣言"
    ''' <summary>
    ''' 出力する一覧の種類
    ''' </summary>
    Public Enum enmPrintPattern As Integer
        ''' <summary>
        ''' Both PF_GetSQL and PS_SetLayout switch on these values, so a new kind of list needs a
        ''' case in each.
        ''' </summary>
        TAISYO_CLIENT_LIST = 0          '単価変更対象顧客一覧
        NOT_TAISYO_CLIENT_LIST = 1      '単価変更対象外顧客一覧
        FUTURE_CLIENT_LIST = 2          '未来単価変更顧客一覧
    End Enum

    ''' <summary>
    ''' PS_SetLayout reads this field and gets only the shop name as an argument, so GS_SetJoken
    ''' must store the list kind before it calls PS_SetLayout.
    ''' </summary>
    Private p_enmPrintPattern As enmPrintPattern   '一覧の種類
    ''' <summary>
    ''' The change date is compared directly with the integer date columns in the SQL; in yyyyMMdd
    ''' form a larger number is a later day.
    ''' </summary>
    Private p_intChangeYMD As Integer               '変更日（yyyyMMdd）
    Private p_intShopID As Integer                  '店舗ID（-1 = 全店）
#End Region

#Region "公開関数"
    '****************************************************************
    '　機能：条件をセットし、一覧の行を読み込んでレイアウトを組む
    '　引数：in_enmPrintPattern - 一覧の種類
    '　　　：in_intChangeYMD    - 変更日（yyyyMMdd）
    '　　　：in_intShopID       - 店舗ID（-1 = 全店）
    '****************************************************************
    Public Sub GS_SetJoken(ByVal in_enmPrintPattern As enmPrintPattern, ByVal in_intChangeYMD As Integer, ByVal in_intShopID As Integer)
        Dim objDB As New clsDB
        Dim dtblData As New DataTable
        ' PF_GetSQL adds one value for each ? in the order the ? appear: none for the target list,
        ' and the change date once for each of the other two lists.
        Dim lstParams As New List(Of Object)
        Dim strSQL As String

        p_enmPrintPattern = in_enmPrintPattern
        p_intChangeYMD = in_intChangeYMD
        p_intShopID = in_intShopID

        strSQL = PF_GetSQL(in_enmPrintPattern, in_intChangeYMD, lstParams)
        Try
            ' If the open fails, the read is skipped; if the read fails, GF_DBAdapter reports it
            ' itself. Either way dtblData is still bound below, so the report can run with no
            ' rows.
            If objDB.GF_DBOpen() Then
                objDB.GF_DBAdapter(strSQL, dtblData, lstParams.ToArray())
            End If
        Finally
            objDB.GS_DBClose()
        End Try

        ' The detail boxes built in PS_SetLayout find their values by these column names, so a
        ' renamed alias in PF_GetSQL must also be renamed in the layout.
        Me.DataSource = dtblData
        PS_SetLayout(clsPrintClientList.GF_GetShopName(in_intShopID))
    End Sub
#End Region

#Region "プライベート関数"
    '****************************************************************
    '　機能：一覧の種類ごとの SQL（行：顧客・商品・現単価・新単価・適用日・区分）
    '　備考：件数は FrmChangePrice の PF_GetCnt…ClientList と同じ条件で数えている
    '****************************************************************
    Private Function PF_GetSQL(ByVal in_enmPrintPattern As enmPrintPattern, ByVal in_intChangeYMD As Integer, _
                               ByVal io_lstParams As List(Of Object)) As String
        ' Each case appends Price, NewPrice, TargetYMD and KubunName, so every branch, and both
        ' halves of the UNION ALL, returns the same nine columns in the same order.
        Const SELECT_CLIENT As String = "SELECT TblClient.ClientCD, TblClient.ClientName, MstSyohin.Syo_CD, MstSyohin.Branch_CD, MstSyohin.Syo_Name"
        Dim strSQL As String = ""

        Select Case in_enmPrintPattern
            Case enmPrintPattern.TAISYO_CLIENT_LIST
                '変更日時点の単価を変える契約（ワークの変更フラグ 1、単価が変わるもの）
                strSQL = SELECT_CLIENT & ", WrkTPriceChangeGridView.Price, WrkTPriceChangeGridView.NewPrice"
                ' KubunName is an empty string here and in the future list; only the non-target
                ' list fills it, to tell its two halves apart on the page.
                strSQL &= ", WrkTPriceChangeGridView.DeliveryStartYMD AS TargetYMD, '' AS KubunName"
                strSQL &= " FROM (WrkTPriceChangeGridView"
                strSQL &= " INNER JOIN TblClient ON WrkTPriceChangeGridView.ClientID = TblClient.ClientID)"
                strSQL &= " INNER JOIN MstSyohin ON WrkTPriceChangeGridView.Syo_ID = MstSyohin.Syo_ID"
                strSQL &= " WHERE MstSyohin.DEL_FLG = 0 AND TblClient.DEL_FLG = 0"
                strSQL &= " AND WrkTPriceChangeGridView.PriceChangeFlg = 1"
                ' Every branch repeats this Price <> NewPrice test, so a row whose price would
                ' stay the same never reaches any list.
                strSQL &= " AND WrkTPriceChangeGridView.Price <> WrkTPriceChangeGridView.NewPrice"

            Case enmPrintPattern.NOT_TAISYO_CLIENT_LIST
                '変更日以降のスポット契約（同じ商品・単価・店舗）
                strSQL = SELECT_CLIENT & ", TblContract.Price, WrkTPriceChangeGridView.NewPrice"
                strSQL &= ", TblContract.SpotYMD AS TargetYMD, 'スポット' AS KubunName"
                strSQL &= " FROM ((TblContract"
                strSQL &= " INNER JOIN TblClient ON TblContract.ClientID = TblClient.ClientID)"
                strSQL &= " INNER JOIN MstSyohin ON TblContract.Syo_ID = MstSyohin.Syo_ID)"
                ' Spot contracts are matched to work rows by product, price and shop rather than
                ' by contract ID, so one spot contract appears once for each work row it matches.
                strSQL &= " INNER JOIN WrkTPriceChangeGridView ON (TblContract.Syo_ID = WrkTPriceChangeGridView.Syo_ID"
                strSQL &= " AND TblContract.Price = WrkTPriceChangeGridView.Price AND TblContract.ShopID = WrkTPriceChangeGridView.ShopID)"
                strSQL &= " WHERE MstSyohin.DEL_FLG = 0 AND TblClient.DEL_FLG = 0"
                strSQL &= " AND TblContract.SpotYMD >= ?"
                strSQL &= " AND WrkTPriceChangeGridView.Price <> WrkTPriceChangeGridView.NewPrice"
                ' This is the only ? in the combined query; the second half adds no parameter, so
                ' the list ends with exactly one value.
                io_lstParams.Add(in_intChangeYMD)
                '最新でない未来の履歴のため単価を変えない契約（ワークの変更フラグ 0）
                strSQL &= " UNION ALL "
                strSQL &= SELECT_CLIENT & ", WrkTPriceChangeGridView.Price, WrkTPriceChangeGridView.NewPrice"
                strSQL &= ", WrkTPriceChangeGridView.DeliveryStartYMD AS TargetYMD, '未来履歴' AS KubunName"
                strSQL &= " FROM ((TblContract"
                strSQL &= " INNER JOIN TblClient ON TblContract.ClientID = TblClient.ClientID)"
                strSQL &= " INNER JOIN MstSyohin ON TblContract.Syo_ID = MstSyohin.Syo_ID)"
                ' Unlike the first half, this half ties the contract to its work row by
                ' ContractID, and the date shown is the work row's delivery start.
                strSQL &= " INNER JOIN WrkTPriceChangeGridView ON TblContract.ContractID = WrkTPriceChangeGridView.ContractID"
                strSQL &= " WHERE MstSyohin.DEL_FLG = 0 AND TblClient.DEL_FLG = 0"
                strSQL &= " AND WrkTPriceChangeGridView.PriceChangeFlg = 0"
                strSQL &= " AND WrkTPriceChangeGridView.Price <> WrkTPriceChangeGridView.NewPrice"

            Case enmPrintPattern.FUTURE_CLIENT_LIST
                '変更日以降に単価変更の履歴（ActionID 6）がある契約
                strSQL = SELECT_CLIENT & ", WrkTPriceChangeGridView.Price, WrkTPriceChangeGridView.NewPrice"
                ' The date comes from the history row, so a contract with several matching history
                ' rows is listed once per row.
                strSQL &= ", TblContractRireki.DeliveryStartYMD AS TargetYMD, '' AS KubunName"
                strSQL &= " FROM ((WrkTPriceChangeGridView"
                strSQL &= " INNER JOIN TblClient ON WrkTPriceChangeGridView.ClientID = TblClient.ClientID)"
                strSQL &= " INNER JOIN MstSyohin ON WrkTPriceChangeGridView.Syo_ID = MstSyohin.Syo_ID)"
                strSQL &= " INNER JOIN TblContractRireki ON (WrkTPriceChangeGridView.ContractID = TblContractRireki.ContractID"
                strSQL &= " AND WrkTPriceChangeGridView.PriceChangeFlg = 1)"
                strSQL &= " WHERE MstSyohin.DEL_FLG = 0 AND TblClient.DEL_FLG = 0"
                strSQL &= " AND TblContractRireki.DeliveryStartYMD >= ?"
                strSQL &= " AND TblContractRireki.ActionID = 6"
                strSQL &= " AND WrkTPriceChangeGridView.Price <> WrkTPriceChangeGridView.NewPrice"
                io_lstParams.Add(in_intChangeYMD)
        End Select

        ' The sort uses bare column names; after UNION ALL it applies to the combined rows,
        ' ordering by client, product, branch and then date.
        strSQL &= " ORDER BY ClientCD, Syo_CD, Branch_CD, TargetYMD"
        Return strSQL
    End Function

    '****************************************************************
    '　機能：帳票のレイアウト（見出し：題名と条件・列名、明細：各列、フッター：出力日時）
    '****************************************************************
    Private Sub PS_SetLayout(ByVal in_strShopName As String)
        Dim strTitle As String = ""

        Select Case p_enmPrintPattern
            Case enmPrintPattern.TAISYO_CLIENT_LIST : strTitle = "単価変更対象顧客一覧表"
            Case enmPrintPattern.NOT_TAISYO_CLIENT_LIST : strTitle = "単価変更対象外顧客一覧表"
            Case enmPrintPattern.FUTURE_CLIENT_LIST : strTitle = "未来単価変更顧客一覧表"
        End Select
        Me.Document.Name = strTitle
        Me.PrintWidth = 10.0!

        With Me.PageHeader.Controls
            .Clear()
            .Add(GF_NewText(strTitle, "", 3.0!, 0.0!))
            .Add(GF_NewText("変更日：" & Format(GF_IntToDate(p_intChangeYMD), "yyyy/MM/dd") & "　店舗：" & in_strShopName, "", 0.0!, 0.25!))
            ' Header labels use the same left positions as the detail boxes (0.0, 0.8, 3.0, 3.7,
            ' 4.1, 6.5, 7.3, 8.1, 9.2), so moving a column means changing both places.
            .Add(GF_NewText("顧客CD", "", 0.0!, 0.5!))
            .Add(GF_NewText("顧客名", "", 0.8!, 0.5!))
            .Add(GF_NewText("商品CD", "", 3.0!, 0.5!))
            .Add(GF_NewText("枝番", "", 3.7!, 0.5!))
            .Add(GF_NewText("商品名", "", 4.1!, 0.5!))
            .Add(GF_NewText("現単価", "", 6.5!, 0.5!))
            .Add(GF_NewText("新単価", "", 7.3!, 0.5!))
            .Add(GF_NewText("適用日", "", 8.1!, 0.5!))
            .Add(GF_NewText("区分", "", 9.2!, 0.5!))
            ' The rule at 0.75 lies just under the column labels, which start at 0.5 and are 0.25
            ' tall because GF_NewText gives every box that height.
            .Add(New DataDynamics.ActiveReports.Line With {.X1 = 0.0!, .Y1 = 0.75!, .X2 = 10.0!, .Y2 = 0.75!})
        End With

        ' Each section is cleared before controls are added, so calling GS_SetJoken again on the
        ' same report does not stack a second set of boxes.
        With Me.Detail.Controls
            .Clear()
            .Add(GF_NewText("", "ClientCD", 0.0!, 0.0!))
            .Add(GF_NewText("", "ClientName", 0.8!, 0.0!))
            .Add(GF_NewText("", "Syo_CD", 3.0!, 0.0!))
            .Add(GF_NewText("", "Branch_CD", 3.7!, 0.0!))
            .Add(GF_NewText("", "Syo_Name", 4.1!, 0.0!))
            ' "#,##0" groups thousands: a price of 1234 prints as 1,234.
            .Add(GF_NewText("", "Price", 6.5!, 0.0!, "#,##0"))
            .Add(GF_NewText("", "NewPrice", 7.3!, 0.0!, "#,##0"))
            ' "0000/00/00" treats each 0 as one digit place of the integer date, so 12345678
            ' prints as 1234/56/78.
            .Add(GF_NewText("", "TargetYMD", 8.1!, 0.0!, "0000/00/00"))
            .Add(GF_NewText("", "KubunName", 9.2!, 0.0!))
        End With

        With Me.PageFooter.Controls
            .Clear()
            ' Now is read while GS_SetJoken builds the layout, not when each page is printed.
            .Add(GF_NewText("出力日時：" & Format(Now, "yyyy/MM/dd HH:mm"), "", 0.0!, 0.0!))
        End With
    End Sub
#End Region

#Region "共通（帳票）"
    '****************************************************************
    '　機能：帳票の文字項目を作る（DataField があれば列の値、なければ strText）
    '　引数：strText - 固定文字、strDataField - 列名、sngLeft/sngTop - 位置（インチ）
    '　　　：strFormat - 書式（"#,##0" など）
    '****************************************************************
    Friend Shared Function GF_NewText(ByVal strText As String, ByVal strDataField As String, _
                                      ByVal sngLeft As Single, ByVal sngTop As Single, _
                                      Optional ByVal strFormat As String = "") As DataDynamics.ActiveReports.TextBox
        ' Every box gets the same size of 1.0 by 0.25 inches; callers choose only the position.
        Dim objText As New DataDynamics.ActiveReports.TextBox
        objText.Text = strText
        objText.DataField = strDataField
        objText.OutputFormat = strFormat
        objText.Location = New System.Drawing.PointF(sngLeft, sngTop)
        objText.Size = New System.Drawing.SizeF(1.0!, 0.25!)
        Return objText
    End Function
#End Region

End Class

'***************************************************************************
' クラス名    ：   clsDB（値をパラメータで渡す読み込み・実行）
' 備考        ：   帳票・検索画面の新しい SQL は値を ? で渡すため、clsDB.vb の
'                  GF_DBAdapter / GF_DBExecute と同じ処理にパラメータを加えた版を置く。
'***************************************************************************
Partial Public Class clsDB

    '****************************************************************
    '　機能：? に in_objParams の値（順番どおり）を渡して DataTable に読み込む
    '****************************************************************
    Public Function GF_DBAdapter(ByVal in_strSQL As String, ByRef io_Table As DataTable, ByVal in_objParams() As Object) As Boolean
        Dim objCmd As System.Data.Odbc.OdbcCommand = Nothing
        Dim DBOdbcAdapter As System.Data.Odbc.OdbcDataAdapter = Nothing

        Try
            GF_DBAdapter = False
            objCmd = PF_NewCommand(in_strSQL, in_objParams)
            DBOdbcAdapter = New System.Data.Odbc.OdbcDataAdapter(objCmd)
            ' Fill adds rows to io_Table; the callers shown here pass a new empty table each time.
            DBOdbcAdapter.Fill(io_Table)
            GF_DBAdapter = True
        Catch ex As Exception
            ' The error is shown in a message box instead of being thrown, so callers learn of it
            ' only through the False result.
            GS_OkOnlyCriticalMSG("GF_DBAdapter にてエラーが発生しました。" & vbNewLine _
                                  & "エラーNo: " & Err.Number & vbNewLine _
                                  & "内容: " & Err.Description)
            GF_DBAdapter = False
        Finally
            ' Only the adapter and the command are disposed here; the connection stays open until
            ' the caller runs GS_DBClose.
            If Not (DBOdbcAdapter Is Nothing) Then DBOdbcAdapter.Dispose()
            If Not (objCmd Is Nothing) Then objCmd.Dispose()
        End Try
    End Function

    '****************************************************************
    '　機能：? に in_objParams の値（順番どおり）を渡して SQL を実行する
    '****************************************************************
    Public Function GF_DBExecute(ByVal in_strSQL As String, ByVal in_objParams() As Object) As Boolean
        Dim objCmd As System.Data.Odbc.OdbcCommand = Nothing

        Try
            GF_DBExecute = False
            objCmd = PF_NewCommand(in_strSQL, in_objParams)
            ' The count of affected rows is discarded; True only means that no exception was
            ' raised.
            objCmd.ExecuteNonQuery()
            GF_DBExecute = True
        Catch ex As Exception
            GS_OkOnlyCriticalMSG("SQL実行構文にてエラーが発生しました。" & vbNewLine _
                                      & "エラーNo: " & Err.Number & vbNewLine _
                                      & "内容: " & Err.Description)
            GF_DBExecute = False
        Finally
            If Not (objCmd Is Nothing) Then objCmd.Dispose()
        End Try
    End Function

    Private Function PF_NewCommand(ByVal in_strSQL As String, ByVal in_objParams() As Object) As System.Data.Odbc.OdbcCommand
        Dim objCmd As New System.Data.Odbc.OdbcCommand(in_strSQL, conn)
        objCmd.CommandTimeout = SQL_TIMEOUT_COUNT
        ' ODBC の ? は位置で結び付くため、名前は順番を示すだけ
        For i As Integer = 0 To in_objParams.Length - 1
            ' A Nothing element becomes DBNull.Value, so it binds as SQL NULL. For example, {5,
            ' Nothing} binds 5 to the first ? and NULL to the second.
            objCmd.Parameters.AddWithValue("p" & i, If(in_objParams(i), DBNull.Value))
        Next
        Return objCmd
    End Function

End Class
