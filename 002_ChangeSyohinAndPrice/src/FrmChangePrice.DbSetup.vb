' Database routines for the price-change form. They fill a shop combo box from MstShop, read
' settings and version information from MstSystemSetting, MstCommon and MstShop into shared
' globals, and count contract rows tied to the WrkTPriceChangeGridView work table. They also
' rebuild that work table and the Tool_ST_PriceChange_GetContractRirekiNowPrice stored procedure.
' Both count functions join WrkTPriceChangeGridView, so that table must exist before they run;
' PF_CreateWrkTable makes sure of this by dropping and recreating it, which also discards earlier
' rows. Most routines open their own clsDB connection and report failure through a False result,
' sometimes with a message box.
Imports System.Data.Odbc


Partial Public Class FrmChangePrice
    Inherits System.Windows.Forms.Form

#Region "プライベート関数"

    ''' <summary>
    ''' 店舗コンボボックスセット処理
    ''' </summary>
    ''' <param name="io_Combo">店舗 コンボボックス</param>
    ''' <param name="blnDelivery">店舗ForDeliveryフラグ</param>
    Private Sub PS_SetShopCombo(ByRef io_Combo As ObbeMex.SVCombo, ByVal blnDelivery As Boolean)
        Dim DR As DataRow
        Dim DT As New DataTable
        Dim DB As New clsDB
        Dim strDisplayMember As String

        Dim strValueMember As String

        Dim strSQL As String = ""
        strDisplayMember = ""
        strValueMember = ""

        Try
            ' Only non-deleted shops of the current gintHanbaitenId are listed, sorted by Shop_CD,
            ' so the combo order follows shop code.
            strSQL = " SELECT Shop_ID, Shop_CD, Shop_Name "
            strSQL = strSQL & " FROM MstShop "
            strSQL = strSQL & "WHERE DEL_FLG = 0"
            strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId
            strSQL = strSQL & " ORDER BY Shop_CD"

            ' These column names serve both the combo binding and the extra row built below, so
            ' they must match the SELECT list.
            strDisplayMember = "Shop_Name"
            strValueMember = "Shop_ID"

            ' 表示名称/値をセット
            io_Combo.DisplayMember = "Shop_CD"

            '-- DB Open
            If Not DB.GF_DBOpen() Then Exit Sub

            '-- SQL発行
            If Not DB.GF_DBAdapter(strSQL, DT) Then Exit Sub

            ' Shop_ID and Shop_CD are made non-nullable, so any row added to the table must carry
            ' both values; the extra row below supplies -1 and "000", and a row without them would
            ' throw into the Catch.
            DT.Columns(0).AllowDBNull = False
            DT.Columns(1).AllowDBNull = False

            ' The "全店指定" row (value -1, code "000") is put first only when more than one shop
            ' comes back. For example, three shops give four items with -1 selected first, one
            ' shop gives just that shop, and no shops give an empty list.
            If DT.Rows.Count > 1 Then
                DR = DT.NewRow
                '新規作成
                DR = DT.NewRow
                DR(strDisplayMember) = "全店指定"
                DR("Shop_CD") = "000"
                DR(strValueMember) = -1
                DT.Rows.InsertAt(DR, 0)
            End If

            ' 表示名称/値をセット
            io_Combo.DisplayMember = strDisplayMember   'RtnValue
            io_Combo.ValueMember = strValueMember       'Data


            ' If the open or the query fails, Exit Sub leaves DataSource as it was and shows no
            ' message.
            io_Combo.DataSource = DT
        Catch ex As Exception
            ' The error is shown to the user, and the combo box then has no data source.
            Call GS_OkOnlyExclamationMSG(ex.Message & vbNewLine & "が発生しました。" & vbNewLine & "処理中にエラーが発生しました。" & vbNewLine & "申し訳ありませんが画面はそのままで（株）サンプルシステムまでご連絡ください。")
        Finally
            ' Finally also runs on the early Exit Sub paths, so the connection is closed whichever
            ' way the method leaves.
            DB.GS_DBClose()
            DT = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only when Option_Nyukin in the first MstSystemSetting row equals 1; a null
    ''' counts as 0 and gives False. Open or query failures throw a bare Exception that the local
    ''' Catch turns into False without a message.
    ''' </summary>
    Private Function PF_DB_ModeCheck() As Boolean
        Dim strSQL As String = ""
        Dim DB As New clsDB
        Dim DR As OdbcDataReader = Nothing

        PF_DB_ModeCheck = False

        'SQL文
        strSQL = " SELECT Option_Nyukin From MstSystemSetting"

        Try
            If DB.GF_DBOpen = False Then
                Throw New Exception
            End If

            If DB.GF_DBReader(strSQL, DR) = False Then
                Throw New Exception
            End If

            ' The Read result is not checked. On an empty table, DR.Item throws, and the Catch
            ' makes the result False.
            DR.Read()

            Select Case GS_NullToIIf(DR.Item("Option_Nyukin"), 0)
                Case 1
                    PF_DB_ModeCheck = True
                Case Else
                    PF_DB_ModeCheck = False
            End Select

        Catch ex As Exception
            '終了処理
            PF_DB_ModeCheck = False
        Finally
            'Recordsetオブジェクト解放
            DB.GS_DRClose(DR)
            ' Reader and connection are closed here on every path, including the thrown ones.
            DB.GS_DBClose()
        End Try
    End Function

    ''' <summary>
    ''' Reads three MstCommon Note values (MstNo 0, MstSubNo 0, 1 and 2) and the name of shop 1 into
    ''' the globals gstrVersionSeries, gstrSubNoVersion and gstrShopName. Returns True only when all
    ''' four reads succeed. There is no Try, so exceptions reach the caller, and a failed open
    ''' returns False before any connection exists.
    ''' </summary>
    Private Function PF_CheckVersion() As Boolean
        Dim objDB As clsDB                  'DB操作用
        Dim strSQL As String                'SQL格納用
        Dim objReader As OdbcDataReader     'DataReader
        Dim strTmpVersion As String
        Dim strTmpShopName As String

        PF_CheckVersion = False

        'DBオブジェクト生成
        objDB = New clsDB
        strSQL = ""
        objReader = Nothing
        strTmpVersion = ""
        strTmpShopName = ""

        'DB接続
        If objDB.GF_DBOpen() = False Then Exit Function

        'ＳＱＬ文組み立て
        strSQL = "SELECT Note"
        strSQL &= "  FROM MstCommon"
        ' HanbaitenID is fixed at 1 here and in the queries below, not taken from gintHanbaitenId.
        strSQL &= " WHERE HanbaitenID = " & 1
        strSQL &= "   AND MstNo = 0"
        strSQL &= "   AND MstSubNo = 0"

        'データリーダー取得
        If objDB.GF_DBReader(strSQL, objReader) = False Then
            objDB.GS_DBClose()
            objDB = Nothing
            Exit Function
        End If

        ' When no row exists, gstrVersionSeries keeps whatever value it held before this call.
        If objReader.Read() Then
            'バージョンシリーズ取得
            gstrVersionSeries = CStr(GS_NullToIIf(objReader.Item("Note"), ""))
        End If

        'データリーダークローズ
        objDB.GS_DRClose(objReader)

        strSQL = "SELECT Note"
        strSQL &= " FROM MstCommon"
        strSQL &= " WHERE HanbaitenID = " & " " & 1
        strSQL &= "   AND MstNo         = 0"
        strSQL &= "   AND MstSubNo      = 1"

        'データリーダー取得
        If objDB.GF_DBReader(strSQL, objReader) = False Then
            objDB.GS_DBClose()
            objDB = Nothing
            Exit Function
        End If

        If objReader.Read() Then
            'バージョン取得
            strTmpVersion = CStr(GS_NullToIIf(objReader.Item("Note"), ""))
            gstrSubNoVersion = CStr(GS_NullToIIf(objReader.Item("Note"), ""))
        End If

        'データリーダークローズ
        objDB.GS_DRClose(objReader)

        ' Drops the first two characters of the version. If nothing remains, it rebuilds from the
        ' series: for example "1.7.2" loses its dots to "172", Mid from position 3 for two
        ' characters gives "2", and "00" is appended, giving "200".
        strTmpVersion = Mid(strTmpVersion, 3)
        If Trim(strTmpVersion) = "" Then
            strTmpVersion = Mid(Replace(gstrVersionSeries, ".", ""), 3, 2) & "00"
        End If
        ''②MstCommonから情報取得   単店、複数店
        strSQL = "SELECT Note"
        strSQL &= " FROM MstCommon"
        strSQL &= " WHERE HanbaitenID = " & " " & 1
        strSQL &= "   AND MstNo         = 0"
        strSQL &= "   AND MstSubNo      = 2"

        'データリーダー取得
        If objDB.GF_DBReader(strSQL, objReader) = False Then
            objDB.GS_DBClose()
            objDB = Nothing
            Exit Function
        End If

        If objReader.Read() Then
            '店舗形態取得
            strTmpShopName = CStr(GS_NullToIIf(objReader.Item("Note"), ""))
        End If

        'データリーダークローズ
        objDB.GS_DRClose(objReader)

        ' Normalises gstrVersionSeries by substring match, tested in order 1.9, 1.8, 1.7, 1.6, so
        ' "1.9.1" becomes "1.6". For a 1.7 series the MstSubNo 2 Note decides. If that Note is
        ' neither "単店" nor "複数店", the raw series such as "1.7.0" is kept.
        If InStr(gstrVersionSeries, "1.9") > 0 Then
            gstrVersionSeries = "1.6"
        ElseIf InStr(gstrVersionSeries, "1.8") > 0 Then
            gstrVersionSeries = "1.6"
        ElseIf InStr(gstrVersionSeries, "1.7") > 0 Then
            If strTmpShopName = "単店" Then
                gstrVersionSeries = "単店"
            ElseIf strTmpShopName = "複数店" Then
                gstrVersionSeries = "1.6"
            End If
        ElseIf InStr(gstrVersionSeries, "1.6") > 0 Then
            gstrVersionSeries = "1.6"
        Else
            ' Any series without those substrings, including an empty one, becomes "単店".
            gstrVersionSeries = "単店"
        End If
        ' ''④MstShopから情報取得
        strSQL = "SELECT Shop_Name"
        strSQL &= "  FROM MstShop"
        strSQL &= " WHERE HanbaitenID = " & " " & 1
        strSQL &= "   AND DEL_FLG     = 0"
        strSQL &= "   AND Shop_ID = 1"
        strSQL &= " ORDER BY Shop_CD"

        'データリーダー取得
        If objDB.GF_DBReader(strSQL, objReader) = False Then
            objDB.GS_DBClose()
            objDB = Nothing
            Exit Function
        End If

        If objReader.Read() Then
            gstrShopName = CStr(GS_NullToIIf(objReader.Item("Shop_Name"), ""))
        End If

        'データリーダークローズ
        objDB.GS_DRClose(objReader)

        ' The connection is closed here and on each reader failure above, and True is set only at
        ' this point.
        objDB.GS_DBClose()
        objDB = Nothing
        PF_CheckVersion = True
    End Function

    ''' <summary>
    ''' 顧客リスト取得件数
    ''' </summary>
    ''' <param name="intDataCnt">件数</param>
    ''' <param name="intDeliveryStartYMD">配信開始日</param>
    ''' <returns>True：正常終了 False：異常終了</returns>
    Private Function PF_GetCntFutureClientList(ByRef intDataCnt As Integer _
                                               , ByVal intDeliveryStartYMD As Integer) As Boolean
        Dim objDB As New clsDB
        Dim strSQL As String = ""
        Dim objReader As OdbcDataReader = Nothing

        PF_GetCntFutureClientList = False

        ' A failed open or reader returns False with no message; only exceptions reach the message
        ' box.
        Try
            '-- DB Open
            If Not objDB.GF_DBOpen() Then Exit Function

            ' Counts grid rows flagged PriceChangeFlg = 1 whose NewPrice differs from Price. The
            ' rows must join a non-deleted client and product, and contract history rows with
            ' ActionID 6 and DeliveryStartYMD on or after the given value. The flag test sits in
            ' the inner join's ON clause, where it filters the same as in WHERE. A grid row
            ' matching several such history rows is counted once per match.
            strSQL = " SELECT Count(WrkTPriceChangeGridView.ClientID) As DataCnt" & vbNewLine
            strSQL &= " FROM WrkTPriceChangeGridView" & vbNewLine
            strSQL &= " INNER JOIN TblClient"
            strSQL &= " ON (WrkTPriceChangeGridView.ClientID = TblClient.ClientID)" & vbNewLine
            strSQL &= " INNER JOIN MstSyohin"
            strSQL &= " ON (WrkTPriceChangeGridView.Syo_ID = MstSyohin.Syo_ID)" & vbNewLine
            strSQL &= " INNER JOIN TblContractRireki"
            strSQL &= " ON (WrkTPriceChangeGridView.ContractID = TblContractRireki.ContractID)" & vbNewLine
            strSQL &= " AND WrkTPriceChangeGridView.PriceChangeFlg = 1" & vbNewLine
            strSQL &= " WHERE MstSyohin.DEL_FLG = 0 AND TblClient.DEL_FLG = 0" & vbNewLine
            strSQL &= " AND TblContractRireki.DeliveryStartYMD >= " & intDeliveryStartYMD
            strSQL &= " AND TblContractRireki.ActionID = 6"
            strSQL &= " AND WrkTPriceChangeGridView.Price <> WrkTPriceChangeGridView.NewPrice" & vbNewLine

            '-- SQL発行
            If Not objDB.GF_DBReader(strSQL, objReader) Then Exit Function

            ' COUNT without GROUP BY returns one row, so intDataCnt is normally overwritten rather
            ' than left at the caller's value.
            If objReader.Read Then
                intDataCnt = CInt(objReader.Item("DataCnt"))
            End If

            '-- クローズ
            Call objDB.GS_DRClose(objReader)

            Return True
        Catch ex As Exception
            ' After the message, the function returns its initial False; Finally still closes the
            ' connection.
            Call GS_OkOnlyExclamationMSG(ex.Message & vbNewLine & "が発生しました。" & vbNewLine & "処理中にエラーが発生しました。" & vbNewLine & "申し訳ありませんが画面はそのままで（株）サンプルシステムまでご連絡ください。")
        Finally
            '-- 後処理
            objDB.GS_DBClose()
        End Try
    End Function


    ''' <summary>
    ''' 顧客リストから外れる売上件数
    ''' </summary>
    ''' <param name="intDataCnt">件数</param>
    ''' <param name="intSpotYMD">スポット発生日</param>
    ''' <returns>True：正常終了 False：異常終了</returns>
    Private Function PF_GetCntNotTaisyoClientList(ByRef intDataCnt As Integer _
                                                  , ByVal intSpotYMD As Integer) As Boolean
        Dim objDB As New clsDB
        Dim strSQL As String = ""
        Dim objReader As OdbcDataReader = Nothing

        PF_GetCntNotTaisyoClientList = False

        Try
            '-- DB Open
            If Not objDB.GF_DBOpen() Then Exit Function

            ' UNION ALL yields two count rows. The first counts contracts with SpotYMD on or after
            ' the given value whose Syo_ID, Price and ShopID match a grid row with a changing
            ' price. The second counts contracts joined by ContractID to grid rows flagged
            ' PriceChangeFlg = 0 with a changing price, with no date filter. UNION would merge two
            ' equal counts such as 3 and 3 into one row.
            strSQL &= " SELECT Count(TblContract.ContractID) As DataCnt" & vbNewLine
            strSQL &= " FROM TblContract " & vbNewLine
            strSQL &= " INNER JOIN TblClient ON (TblContract.ClientID = TblClient.ClientID)" & vbNewLine
            strSQL &= " INNER JOIN MstSyohin ON (TblContract.Syo_ID = MstSyohin.Syo_ID)" & vbNewLine
            ' A contract matching several grid rows with the same Syo_ID, Price and ShopID is
            ' counted once per match.
            strSQL &= " INNER JOIN WrkTPriceChangeGridView On (TblContract.Syo_ID = WrkTPriceChangeGridView.Syo_ID And TblContract.Price = WrkTPriceChangeGridView.Price and TblContract.ShopID = WrkTPriceChangeGridView.ShopID)" & vbNewLine
            strSQL &= " WHERE MstSyohin.DEL_FLG = 0 AND TblClient.DEL_FLG = 0" & vbNewLine
            strSQL &= " AND TblContract.SpotYMD >= " & intSpotYMD & vbNewLine
            strSQL &= " AND WrkTPriceChangeGridView.Price <> WrkTPriceChangeGridView.NewPrice" & vbNewLine
            strSQL &= " Union All" & vbNewLine
            strSQL &= " SELECT Count(TblContract.ContractID) As DataCnt" & vbNewLine
            strSQL &= " FROM TblContract " & vbNewLine
            strSQL &= " INNER JOIN TblClient ON (TblContract.ClientID = TblClient.ClientID)" & vbNewLine
            strSQL &= " INNER JOIN MstSyohin ON (TblContract.Syo_ID = MstSyohin.Syo_ID)" & vbNewLine
            strSQL &= " INNER JOIN WrkTPriceChangeGridView On (TblContract.ContractID = WrkTPriceChangeGridView.ContractID)" & vbNewLine
            strSQL &= " WHERE MstSyohin.DEL_FLG = 0 AND TblClient.DEL_FLG = 0" & vbNewLine
            strSQL &= " And WrkTPriceChangeGridView.PriceChangeFlg = 0" & vbNewLine
            strSQL &= " AND WrkTPriceChangeGridView.Price <> WrkTPriceChangeGridView.NewPrice" & vbNewLine

            '-- SQL発行
            If Not objDB.GF_DBReader(strSQL, objReader) Then Exit Function

            ' Each count is added to the ByRef intDataCnt without resetting it, so the caller must
            ' pass 0. For example, counts 4 and 2 from a start of 0 give 6.
            While objReader.Read
                intDataCnt += objReader.Item("DataCnt")
            End While

            '-- クローズ
            Call objDB.GS_DRClose(objReader)

            Return True
        Catch ex As Exception
            Call GS_OkOnlyExclamationMSG(ex.Message & vbNewLine & "が発生しました。" & vbNewLine & "処理中にエラーが発生しました。" & vbNewLine & "申し訳ありませんが画面はそのままで（株）サンプルシステムまでご連絡ください。")
        Finally
            '-- 後処理
            objDB.GS_DBClose()
        End Try
    End Function


    ''' <summary>
    ''' ワークテーブル作成Function
    ''' </summary>
    ''' <param name="clsDBInfo">DB情報</param>
    ''' <returns>FUNC作成結果</returns>
    Private Function PF_CreateWrkTable(ByVal clsDBInfo As clsDB) As Boolean
        Dim strSQL As String = ""

        '既存ワークテーブル（WrkTPriceChangeGridView）存在チェック
        If GF_TableCheck("WrkTPriceChangeGridView") Then
            'テーブルが存在する場合
            strSQL = "Drop Table WrkTPriceChangeGridView"
            If Not clsDBInfo.GF_DBExecute(strSQL) Then
                GS_OkOnlyCriticalMSG("WrkTPriceChangeGridViewテーブル削除時にエラーが発生しました。" & vbNewLine _
                                     & "（株）サンプルシステムまでご連絡下さい。" & vbNewLine _
                                     & "　営業時間 午前9：00～午後5：00" & vbNewLine _
                                     & "　(日曜、祝日、年末年始は除きます)")
                Exit Function
            End If
        End If

        'WrkTPriceChangeGridviewテーブルの作成
        If Not PF_CreateWrkTPriceChangeGridView() Then
            GS_OkOnlyCriticalMSG("WrkTPriceChangeGridViewテーブル作成時にエラーが発生しました。" & vbNewLine _
                                 & "（株）サンプルシステムまでご連絡下さい。" & vbNewLine _
                                 & "　営業時間 午前9：00～午後5：00" & vbNewLine _
                                 & "　(日曜、祝日、年末年始は除きます)")
            Exit Function
        End If


        ' Reached only when both the optional drop and the create succeed; every earlier exit
        ' shows a critical message and leaves the default False.
        PF_CreateWrkTable = True
    End Function


    ''' <summary>
    ''' ストアド作成Function
    ''' </summary>
    ''' <param name="clsDBInfo">DB情報</param>
    ''' <returns>FUNC作成結果</returns>
    Private Function PF_CreateStored(ByVal clsDBInfo As clsDB) As Boolean
        ' The local clsDB, named like its type, is a new connection used for the drop and the
        ' create. The passed clsDBInfo is used only for the existence check. A failed open returns
        ' False without a message.
        Dim clsDB As New clsDB
        Dim blnTemp As Boolean = False
        Dim strSQL As String

        PF_CreateStored = blnTemp

        'DB接続
        If Not clsDB.GF_DBOpen() Then Exit Function

        '処理名：「Tool_ST_PriceChange_GetContractRirekiNowPrice」と同名のストアドが存在した場合
        If PF_ST_ProcedureCheck(clsDBInfo, "Tool_ST_PriceChange_GetContractRirekiNowPrice") Then
            strSQL = "DROP PROCEDURE Tool_ST_PriceChange_GetContractRirekiNowPrice"
            If Not clsDB.GF_DBExecute(strSQL) Then
                ' The connection is closed before the message box, so it is not held open while
                ' the dialog waits.
                clsDB.GS_DBClose()
                GS_OkOnlyCriticalMSG("ストアド「Tool_ST_PriceChange_GetContractRirekiNowPrice」削除時にエラーが発生しました。" & vbNewLine _
                                     & "（株）サンプルシステムまでご連絡下さい。" & vbNewLine _
                                     & "　営業時間 午前9：00～午後5：00" & vbNewLine _
                                     & "　(日曜、祝日、年末年始は除きます)")
                Exit Function
            End If
        End If
        If Not PF_ST_Create_Tool_ST_PriceChange_GetContractRirekiNowPrice(clsDB) Then
            clsDB.GS_DBClose()
            GS_OkOnlyCriticalMSG("ストアド「Tool_ST_PriceChange_GetContractRirekiNowPrice」追加時にエラーが発生しました。" & vbNewLine _
                                 & "（株）サンプルシステムまでご連絡下さい。" & vbNewLine _
                                 & "　営業時間 午前9：00～午後5：00" & vbNewLine _
                                 & "　(日曜、祝日、年末年始は除きます)")
            Exit Function
        End If

        ' Reached only after the optional drop and the create both succeed.
        clsDB.GS_DBClose()

        blnTemp = True

        PF_CreateStored = blnTemp
    End Function

    ''' <summary>
    ''' テーブル作成Function(WrkTPriceChangeGridView)
    ''' </summary>
    ''' <returns>True:正常終了 False:異常終了</returns>
    Private Function PF_CreateWrkTPriceChangeGridView() As Boolean
        'DBオブジェクト
        Dim clsDB As New clsDB
        'SQL文格納用
        Dim strSQL As String

        ' Every column is nullable and there is no key, so duplicate rows are allowed. Price,
        ' NewPrice and PriceChangeFlg (1 or 0) are the columns that the count queries filter on.
        strSQL = "CREATE TABLE [dbo].[WrkTPriceChangeGridView](" & vbNewLine
        strSQL &= vbTab & "[ShopID] [int] NULL," & vbNewLine
        strSQL &= vbTab & "[ClientID] [int] NULL," & vbNewLine
        strSQL &= vbTab & "[ContractID] [int] NULL," & vbNewLine
        strSQL &= vbTab & "[RirekiID] [int] NULL," & vbNewLine
        strSQL &= vbTab & "[Syo_ID] [int] NULL," & vbNewLine
        strSQL &= vbTab & "[Price] [int] NULL," & vbNewLine
        strSQL &= vbTab & "[NewPrice] [int] NULL," & vbNewLine
        strSQL &= vbTab & "[DeliveryStartYMD] [int] NULL," & vbNewLine
        strSQL &= vbTab & "[PriceChangeFlg] [int] NULL," & vbNewLine
        strSQL &= vbTab & "[PCNAME] [varchar](50) NULL," & vbNewLine
        strSQL &= vbTab & "[USERNAME] [varchar](50) NULL," & vbNewLine
        strSQL &= vbTab & "[ADDDATE] [datetime] NULL," & vbNewLine
        strSQL &= vbTab & "[MODDATE] [datetime] NULL" & vbNewLine
        strSQL &= ") ON [PRIMARY]" & vbNewLine

        'DBオープン
        If Not clsDB.GF_DBOpen() Then
            ' Open failure returns the default False with no message; PF_CreateWrkTable shows the
            ' error.
            Exit Function
        End If
        'ワークテーブル作成実行
        If Not clsDB.GF_DBExecute(strSQL) Then
            ' On a failed CREATE the connection is closed before returning False.
            clsDB.GS_DBClose()
            Exit Function
        End If
        'DBクローズ
        clsDB.GS_DBClose()

        PF_CreateWrkTPriceChangeGridView = True
    End Function

#End Region


End Class
