' Reads and writes delivery data for the partial class. GetNohin loads one client's rows for a
' sales month and collect kind, either from TblNohin joined to MstSyohin on the Access source or
' from V_GetNohin otherwise. It groups adjacent rows by ContractID into p_usrContract entries with
' daily rows, then fills carry-over and payment totals through GetNyukinMisyukin or GetMisyukin.
' PF_UpdateSqlServer writes one daily row back through ST_NohinUpdate on a connection the caller
' supplies. PF_Delete only builds DELETE text, and the two GF_GetDelCheck functions return True
' only when their query finds no row. In the 1.6 series most queries add a shop filter, which
' falls back to shop 1 when g_MltiBasedFlg is off.
Option Strict Off
Option Explicit On

Imports System.Data.Odbc
Partial Public Class clsDaityoLower

    'CASTバグ 2011/04/07　START
    'CASTバグ 2011/04/07　END

#Region "メンバー変数"

#End Region

#Region "メンバーメソッド"

    ''' <summary>
    ''' Binds the daily entry at intContractInx/intDailyInx to the procedure placeholders and runs
    ''' it on clsDBInfo. This method neither opens nor closes that connection, so the caller must
    ''' open it first and close it afterwards. The return value is always an empty string.
    ''' </summary>
    Private Function PF_UpdateSqlServer(ByVal intContractInx As Integer, ByVal intDailyInx As Integer, ByVal clsDBInfo As clsDB, ByVal intShopID As Integer) As String  '物販請求varDailyIに対応した日計をDBに登録

        ' The 1.6 series procedure takes the extra shop placeholder. Placeholders are bound by
        ' position, so @intShopID must stay the last parameter set.
        If gstrVersionSeries = "1.6" Then
            ' In the 1.6 series the call has fourteen placeholders: the thirteen values bound
            ' below plus the shop ID.
            clsDBInfo.GS_StartTranStoredProcedure("{CALL ST_NohinUpdate(?,?,?,?,?,?,?,?,?,?,?,?,?,?)}")
        Else
            clsDBInfo.GS_StartTranStoredProcedure("{CALL ST_NohinUpdate(?,?,?,?,?,?,?,?,?,?,?,?,?)}")
        End If

        With p_usrContract(intContractInx).usrDaily(intDailyInx)

            ' Thirteen values are bound from here through @USERNAME, matching the thirteen
            ' placeholders of the non-1.6 call.
            clsDBInfo.GS_SetParameters("@HanbaitenID", gintHanbaitenId)      '販売店ID
            clsDBInfo.GS_SetParameters("@SeikyuSime", p_intSeikyuSime)  '請求書の締日(1～8)
            clsDBInfo.GS_SetParameters("@CollectKindID", p_intCollectKindID)    '回収区分(1:契約時回収,他:なし)
            clsDBInfo.GS_SetParameters("@ContractId", p_usrContract(intContractInx).intContractID)              '契約番号
            ' Inside the With block every value is still read through the full
            ' p_usrContract(intContractInx).usrDaily(intDailyInx) path, so both forms point at the
            ' same daily entry.
            clsDBInfo.GS_SetParameters("@NohinYmd", p_usrContract(intContractInx).usrDaily(intDailyInx).intYmd)                                            '日付(YYYYMMDD)
            clsDBInfo.GS_SetParameters("@ItemCnt", p_usrContract(intContractInx).usrDaily(intDailyInx).intItemCnt)                                          '物販本数(実績)
            clsDBInfo.GS_SetParameters("@DoubleDeliveryFLG", p_usrContract(intContractInx).usrDaily(intDailyInx).intDoubleDeliveryFLG)                      '再加算するかどうか
            ' CInt rounds half to even, so a unit price of 120.5 is sent as 120 and 121.5 as 122.
            ' Any fraction held in decPrice is lost in the stored row; the same applies to
            ' decPlanPrice below.
            clsDBInfo.GS_SetParameters("@ItemUnit", CInt(p_usrContract(intContractInx).usrDaily(intDailyInx).decPrice))                                     '物販単価(実績)
            clsDBInfo.GS_SetParameters("@PItemCnt", p_usrContract(intContractInx).usrDaily(intDailyInx).intPItemCnt)                                        '物販本数(予定)
            clsDBInfo.GS_SetParameters("@PItemUnit", CInt(p_usrContract(intContractInx).usrDaily(intDailyInx).decPlanPrice))                                 '物販単価(予定)
            clsDBInfo.GS_SetParameters("@Weekday", p_usrContract(intContractInx).usrDaily(intDailyInx).intWeekDay)                                          '曜日
            ' Only these two string values are passed with the extra argument 50; the numeric
            ' parameters above use the two-argument form.
            clsDBInfo.GS_SetParameters("@PCNAME", My.Computer.Name, 50)
            clsDBInfo.GS_SetParameters("@USERNAME", gstrUserId, 50)
            '2009/11/06 引数追加 他
            If gstrVersionSeries = "1.6" Then
                ' Without multi-shop mode the shop is forced to 1, and the intShopID argument is
                ' ignored.
                If g_MltiBasedFlg = True Then
                    '2009/11/06 引数追加(複数店舗化サフィックス)
                    clsDBInfo.GS_SetParameters("@intShopID", intShopID)   'ショップID
                Else
                    'ショップID
                    clsDBInfo.GS_SetParameters("@intShopID", 1)
                End If
            End If
        End With

        ' This method has no Try block, so an exception thrown by these calls reaches the caller.
        ' GS_EndStoredProcedure is skipped if GS_RunStoredProcedure throws.
        clsDBInfo.GS_RunStoredProcedure()
        clsDBInfo.GS_EndStoredProcedure()
        Return ""

    End Function

    ''' <summary>
    ''' Builds, but does not run, a DELETE for the NohinID held in the chosen daily entry. Example:
    ''' NohinID 15, 1.6 series, multi-shop on with shop 3, dealer 7 gives "DELETE FROM TblNohin
    ''' WHERE NohinID =15 AND ShopID = 3 AND HanbaitenID = 7;". Outside the 1.6 series the ShopID
    ''' condition is left out.
    ''' </summary>
    Private Function PF_Delete(ByVal intContractInx As Integer, ByVal intDailyInx As Integer, ByVal intShopID As Integer) As String    '物販請求varDailyIに対応した配送をDBから削除  '2009/10/26 引数追加
        Dim strSQL As String

        With p_usrContract(intContractInx).usrDaily(intDailyInx)

            strSQL = "DELETE FROM TblNohin "
            strSQL = strSQL & " WHERE NohinID =" & p_usrContract(intContractInx).usrDaily(intDailyInx).intNohinID
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    '2009/10/26 INSERT EDIT-S
                    strSQL = strSQL & " AND ShopID = " & intShopID
                Else
                    ' With multi-shop mode off, only rows of shop 1 match, whatever intShopID
                    ' holds.
                    strSQL = strSQL & " AND ShopID = 1"
                End If
            End If
            strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId & ";"

        End With

        Return strSQL

    End Function

    '2009/10/26 INSERT EDIT-S
    Private Function PF_Delete(ByVal intNohinID As Integer, ByVal intShopID As Integer) As String

        '物販請求varDailyIに対応した配送をDBから削除
        Dim strSQL As String


        ' Produces the same text as the index-based overload, but takes the NohinID directly, so
        ' it needs no entry in p_usrContract.
        strSQL = "DELETE FROM TblNohin "
        strSQL = strSQL & " WHERE NohinID =" & intNohinID
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                '2009/10/26 INSERT EDIT-S
                strSQL = strSQL & " AND ShopID = " & intShopID
            Else
                strSQL = strSQL & " AND ShopID = 1"
            End If
        End If
        strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId & ";"

        Return strSQL
    End Function

#End Region

#Region "取得系"

    ''*************************************************************************************
    ''機能       : データベース配送より値を取得し、各項目を更新する
    ''
    ''パラメータ : intClientID - 顧客ID
    ''             intYM - 請求書の売上年月
    ''             intCollectKind - 回収区分
    ''             intShopID - ショップID
    ''
    ''備考       : 
    ''*************************************************************************************
    Public Sub GetNohin(ByVal intClientID As Integer, ByVal intYM As Integer, ByVal intCollectKind As Integer, ByVal intShopID As Integer) 'データベース配送より値を取得し、各項目を更新する
        Dim clsDBInfo As New clsDB
        Dim rcdList As OdbcDataReader
        Dim strSQL As String
        Dim intContractID As Integer = 0
        ' Starting from DUMMY_CONTRACT_ID makes the first row read open a new contract entry,
        ' provided no real ContractID equals that value.
        Dim intChkContractID As Integer = DUMMY_CONTRACT_ID

        ' Setting the reader to Nothing gives GS_DRClose in the Finally block a defined value even
        ' when the reader is never created.
        rcdList = Nothing
        'データを取得
        If g_strDataSource = "DMC For Access" Then
            ' The Access branch does the join itself and selects the column names the read loop
            ' below uses, with Syo_Record_ID renamed to SyohinRecordID.
            strSQL = "SELECT ContractID, NohinID, SyohinID, MstMaxSyohin.Syo_Record_ID AS SyohinRecordID, SeikyuSime, UriageYm, Ymd, DeliveryID,"
            strSQL = strSQL & " ItemCnt, ItemUnit, PItemCnt, PItemUnit, Syo_NickName, MstMaxSyohin.Bra_TaxKubun, DoubleDeliveryFLG, WeekDay,"
            strSQL = strSQL & " MstMaxSyohin.Syo_CD, MstMaxSyohin.Branch_CD, MstMaxSyohin.Syo_EdaID,"
            strSQL = strSQL & " MstMaxSyohin.Bra_ReducedTaxRate, MstMaxSyohin.Bra_BillPrintOn"
            strSQL = strSQL & " FROM TblNohin INNER JOIN  MstSyohin AS MstMaxSyohin"
            strSQL = strSQL & " ON TblNohin.SyohinID = MstMaxSyohin.Syo_ID"
            strSQL = strSQL & " AND TblNohin.HanbaitenID = MstMaxSyohin.HanbaitenID"
            strSQL = strSQL & " WHERE ClientID = " & intClientID
            strSQL = strSQL & " AND TblNohin.HanbaitenID = " & gintHanbaitenId
            ' In the 1.6 series the Access branch always restricts both tables to shop 1. It
            ' ignores intShopID and both multi-shop flags.
            If gstrVersionSeries = "1.6" Then
                strSQL = strSQL & " AND TblNohin.ShopID = 1"
                strSQL = strSQL & " AND MstMaxSyohin.Syo_ShopID = 1"
            End If
            strSQL = strSQL & " AND UriageYm = " & intYM
            strSQL = strSQL & " AND CollectKindID = " & intCollectKind
            ' Because the join is an inner join, delivery rows whose product master row has
            ' DEL_FLG set are dropped from the result rather than shown without product data.
            strSQL = strSQL & " AND MstMaxSyohin.DEL_FLG = 0"
            ' The loop opens a new contract entry whenever ContractID differs from the previous
            ' row, so this ordering decides the grouping. Rows of one contract that share a
            ' Syo_SortNo stay adjacent and arrive in Ymd order.
            strSQL = strSQL & " ORDER BY MstMaxSyohin.Syo_SortNo, ContractID DESC, Ymd"
        Else
            ' The SQL Server branch reads the view, where the dealer filter uses the column
            ' Nohin_HanbaitenID instead of HanbaitenID.
            strSQL = "SELECT * FROM V_GetNohin"
            strSQL = strSQL & " WHERE ClientID = " & intClientID
            strSQL = strSQL & " AND UriageYm = " & intYM
            strSQL = strSQL & " AND CollectKindID = " & intCollectKind
            If gstrVersionSeries = "1.6" Then
                ' In multi-shop mode, delivery rows are filtered by intShopID, while product rows
                ' use intShopID only when g_MltiBasedMasterFlg is also set. Example: shop 4 with
                ' the master flag off gives "AND ShopID = 4 AND Syo_ShopID = 1".
                If g_MltiBasedFlg = True Then
                    '2009/10/12 マスタ複数店舗化修正 他
                    strSQL = strSQL & " AND ShopID = " & intShopID
                    If g_MltiBasedMasterFlg = True Then
                        strSQL = strSQL & " AND Syo_ShopID = " & intShopID
                    Else
                        strSQL = strSQL & " AND Syo_ShopID = 1"      '2009/10/12 マスタ複数店舗化修正
                    End If
                Else
                    strSQL = strSQL & " AND Syo_ShopID = 1" '2009/10/12 マスタ複数店舗化修正
                    strSQL = strSQL & " AND ShopID = 1"   '2010/02/11 追加
                End If
            End If
            strSQL = strSQL & " AND Nohin_HanbaitenID = " & gintHanbaitenId

            strSQL = strSQL & " ORDER BY Syo_SortNo, ContractID DESC, Ymd"
        End If

        Try
            ' A failed open or read leaves p_usrContract unchanged and jumps to Finally. The
            ' payment lookup after End Try still runs.
            If clsDBInfo.GF_DBOpen = False Then Exit Try

            If clsDBInfo.GF_DBReader(strSQL, rcdList) = False Then Exit Try

            Do Until rcdList.Read = False

                intContractID = CInt(rcdList("ContractID"))
                ' These three fields are overwritten on every row, so they end with the last row's
                ' values. When no row is read, p_strYM and p_intSeikyuSime keep their earlier
                ' values.
                p_strYM = rcdList("UriageYm")
                p_intSeikyuSime = CInt(rcdList("SeikyuSime"))
                p_intCollectKindID = intCollectKind
                'ヘッダ部
                If intChkContractID <> intContractID Then
                    intChkContractID = intContractID
                    ' After GS_AddContract, the header fields below are written to
                    ' p_usrContract(p_intDataInx). They come only from the first row of each
                    ' contract group.
                    GS_AddContract(intContractID)
                    '品番、契約番号、商品名表示
                    p_usrContract(p_intDataInx).strSyohinCD = GS_NullToIIf(rcdList("Syo_CD"), "")           'ソートは品番順で行う
                    ' With Option Strict Off, GS_NullToIIf results convert implicitly on
                    ' assignment. The null defaults differ per field: a null Branch_CD becomes 1,
                    ' while a null Syo_CD becomes an empty string.
                    p_usrContract(p_intDataInx).strSyohinEdaCD = GS_NullToIIf(rcdList("Branch_CD"), 1)      '枝番も品番として表示
                    p_usrContract(p_intDataInx).strSyohinName = GS_NullToIIf(rcdList("Syo_NickName"), "")
                    p_usrContract(p_intDataInx).intContractID = intContractID
                    p_usrContract(p_intDataInx).intSyohinID = GS_NullToIIf(rcdList("SyohinID"), 0)          '77.金額修正 START
                    p_usrContract(p_intDataInx).intSyohinRecordID = GS_NullToIIf(rcdList("SyohinRecordID"), 1)
                    p_usrContract(p_intDataInx).intTaxKbn = GS_NullToIIf(rcdList("Bra_TaxKubun"), 1)        '77.金額修正 END
                    p_usrContract(p_intDataInx).intDeliveryID = GS_NullToIIf(rcdList("DeliveryID"), 0)      '契約書設定No.194 Add
                    p_usrContract(p_intDataInx).intReducedTaxRate = GS_NullToIIf(rcdList("Bra_ReducedTaxRate"), 1)      '契約書設定No.194 Add
                    p_usrContract(p_intDataInx).intSeikyuCalc = GS_NullToIIf(rcdList("Bra_BillPrintOn"), 1)      '情報-275対応
                End If

                '行を追加
                DayAdd()

                'データをPush
                With p_usrContract(p_intDataInx)

                    ' DayAdd is called once per row, and each value goes to
                    ' .usrDaily(.intDataInx). That index therefore names the daily slot for this
                    ' row after DayAdd returns.
                    .usrDaily(.intDataInx).intNohinID = GS_NullToIIf(rcdList("NohinID"), 0)               '配送ID
                    .usrDaily(.intDataInx).intYmd = GS_NullToIIf(rcdList("Ymd"), 0)                       '年月日
                    ' Unit prices are kept as read here. They are rounded to whole numbers only
                    ' when PF_UpdateSqlServer sends them back.
                    .usrDaily(.intDataInx).decPrice = GS_NullToIIf(rcdList("ItemUnit"), 0)             '単価 Add 2008/02/14
                    .usrDaily(.intDataInx).intItemCnt = GS_NullToIIf(rcdList("ItemCnt"), 0)               '本数
                    .usrDaily(.intDataInx).intPItemCnt = GS_NullToIIf(rcdList("PItemCnt"), 0)             '本数
                    .usrDaily(.intDataInx).decPlanPrice = GS_NullToIIf(rcdList("PItemUnit"), 0)   '単価 Add 2008/02/14
                    .usrDaily(.intDataInx).intDoubleDeliveryFLG = GS_NullToIIf(rcdList("DoubleDeliveryFLG"), 0)       '再加算するかどうか
                    .usrDaily(.intDataInx).intWeekDay = GS_NullToIIf(rcdList("WeekDay"), 0)               '曜日
                    ' Every loaded row starts unchanged, so only rows edited after loading carry
                    ' True.
                    .usrDaily(.intDataInx).blnChangeFLG = False         '変更flgを初期化

                End With

            Loop
        Catch ex As Exception
            ' The exception is swallowed. Rows read before the failure stay loaded, and the caller
            ' gets no error.
            Exit Try
        Finally
            'クリア
            clsDBInfo.GS_DRClose(rcdList)
            clsDBInfo.GS_DBClose()
        End Try

        ' With g_blnNyukinCheck set, both the carry-over amount and the two payment amounts are
        ' loaded. Otherwise only p_decMisyukin is refreshed, and p_decNyukin and p_decNyukinPlan
        ' keep their earlier values.
        If g_blnNyukinCheck = True Then
            GetNyukinMisyukin(intClientID, intYM, intCollectKind, intShopID)
        Else
            GetMisyukin(intClientID, intYM, intCollectKind, intShopID)
        End If
    End Sub

    ''*************************************************************************************
    ''機能       : 配送が存在するかを調べる
    ''
    ''パラメータ : intClientID - 顧客ID
    ''             intShopID - ショップID
    ''             
    ''
    ''返り値     : 存在しない場合はTrue、存在する場合はFalse
    ''
    ''備考       : 
    ''*************************************************************************************
    Public Function GF_GetDelCheckNohin(ByVal intClientID As Integer, ByVal intShopID As Integer) As Boolean
        Dim clsDBInfo As New clsDB
        Dim rcdList As OdbcDataReader
        Dim strSQL As String
        Dim intContractID As Integer = 0
        Dim intChkContractID As Integer = DUMMY_CONTRACT_ID

        ' The result stays False unless the query runs and returns no row.
        GF_GetDelCheckNohin = False

        'CASTバグ 2011/04/07　START----------------------------------------------------------------
        rcdList = Nothing
        'CASTバグ 2011/04/07　END------------------------------------------------------------------

        'データを取得
        strSQL = "SELECT NohinID"
        strSQL = strSQL & " FROM TblNohin"
        strSQL = strSQL & " WHERE ClientID = " & intClientID
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                '2009/10/26 INSERT EDIT-S
                strSQL = strSQL & " AND ShopID = " & intShopID
            Else
                strSQL = strSQL & " AND ShopID = 1"
            End If
        End If
        ' There is no month filter, and rows with ItemCnt 0 are excluded. A client whose only rows
        ' all have ItemCnt 0 therefore gets True.
        strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId
        '2009/12/02 追加
        strSQL = strSQL & " AND  ItemCnt <> 0"


        Try
            ' A failed open or query returns False, the same answer as when matching rows exist.
            ' The Finally block still runs after this Return.
            If clsDBInfo.GF_DBOpen = False Then
                clsDBInfo.GS_DRClose(rcdList)
                clsDBInfo.GS_DBClose()
                Return False
            End If

            If clsDBInfo.GF_DBReader(strSQL, rcdList) = False Then
                clsDBInfo.GS_DRClose(rcdList)
                clsDBInfo.GS_DBClose()
                Return False
            End If

            ' Only the first Read is tested, so one matching row is enough to keep the result
            ' False.
            If rcdList.Read = False Then
                GF_GetDelCheckNohin = True
            End If
        Catch ex As Exception
            ' An exception leaves the result at False.
            Exit Try
        Finally
            'クリア
            clsDBInfo.GS_DRClose(rcdList)
            clsDBInfo.GS_DBClose()
        End Try

    End Function
    ''' <summary>
    ''' Returns True when the contract has no TblNohin row whose UriageYM is below intYM. A row one
    ''' less than intYM counts, but a row equal to intYM does not. There is no dealer, shop or
    ''' ItemCnt filter here. A failed open, failed query or exception returns False.
    ''' </summary>
    Public Function GF_GetDelCheckContract(ByVal intContractID As Integer, ByVal intYM As Integer) As Boolean
        Dim clsDBInfo As New clsDB
        Dim rcdList As OdbcDataReader
        Dim strSQL As String
        Dim intCnt As Integer = 0
        Dim intChkContractID As Integer = DUMMY_CONTRACT_ID

        GF_GetDelCheckContract = False

        'CASTバグ 2011/04/07　START----------------------------------------------------------------
        rcdList = Nothing
        'CASTバグ 2011/04/07　END------------------------------------------------------------------

        'データを取得
        strSQL = "SELECT NohinID"
        strSQL = strSQL & " FROM TblNohin"
        strSQL = strSQL & " WHERE ContractID = " & intContractID
        strSQL = strSQL & " AND  UriageYM < " & intYM


        Try
            If clsDBInfo.GF_DBOpen = False Then
                clsDBInfo.GS_DRClose(rcdList)
                clsDBInfo.GS_DBClose()
                Return False
            End If

            If clsDBInfo.GF_DBReader(strSQL, rcdList) = False Then
                clsDBInfo.GS_DRClose(rcdList)
                clsDBInfo.GS_DBClose()
                Return False
            End If

            If rcdList.Read = False Then
                GF_GetDelCheckContract = True
            End If
        Catch ex As Exception
            Exit Try
        Finally
            'クリア
            clsDBInfo.GS_DRClose(rcdList)
            clsDBInfo.GS_DBClose()
        End Try

    End Function

    ''*************************************************************************************
    ''機能       : 前回繰越額(お客様持ち繰越売掛残高)を更新
    ''
    ''パラメータ : intClientID - 顧客ID
    ''             intYM - 請求書の売上年月
    ''             intCollectKind - 回収区分
    ''             intShopID - ショップID
    ''
    ''備考       : 
    ''*************************************************************************************
    Public Sub GetMisyukin(ByVal intClientID As Integer, ByVal intYM As Integer, ByVal intCollectKind As Integer, ByVal intShopID As Integer) '前回繰越額(お客様持ち繰越売掛残高)を更新
        ' Both branches store their result only in p_decMisyukin.
        If g_strDataSource = "DMC For Access" Then
            GetMisyukinAccess(intClientID, intYM, intCollectKind, intShopID)
        Else
            GetMisyukinSQLServer(intClientID, intYM, intCollectKind, intShopID)
        End If
    End Sub

    Public Sub GetMisyukinAccess(ByVal intClientID As Integer, ByVal intYM As Integer, ByVal intCollectKind As Integer, ByVal intShopID As Integer) '前回繰越額(お客様持ち繰越売掛残高)を更新
        Dim clsDBInfo As New clsDB
        Dim rcdList As OdbcDataReader
        Dim strSQL As String
        Dim intContractID As Integer = 0
        Dim intChkContractID As Integer = DUMMY_CONTRACT_ID

        'CASTバグ 2011/04/07　START----------------------------------------------------------------
        rcdList = Nothing
        'CASTバグ 2011/04/07　END------------------------------------------------------------------

        strSQL = "SELECT KurikoshiMoney"
        strSQL = strSQL & " FROM TblMisyukin"
        strSQL = strSQL & " WHERE ClientID = " & intClientID
        strSQL = strSQL & " AND UriageYm = " & intYM
        ' Only rows whose DEL_FLG equals MST_DEL_FLG_OFF_VALUE are considered.
        strSQL = strSQL & " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE

        strSQL = strSQL & " AND CollectKindID = " & intCollectKind

        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                '2009/10/26 INSERT EDIT-S
                strSQL = strSQL & " AND Shop_ID = " & intShopID
            Else
                strSQL = strSQL & " AND Shop_ID = 1"
            End If
        End If
        strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId

        Try
            ' Exit Sub inside Try still runs Finally. Because the early exit happens before
            ' p_decMisyukin is cleared, a failed open or query leaves its earlier value in place.
            If clsDBInfo.GF_DBOpen = False Then Exit Sub

            If clsDBInfo.GF_DBReader(strSQL, rcdList) = False Then Exit Sub

            '前回繰越額をクリア
            p_decMisyukin = 0
            ' If several rows match, the last one read wins. With no rows, p_decMisyukin stays 0.
            Do Until rcdList.Read = False
                '前回繰越額の取得
                p_decMisyukin = GS_NullToIIf(rcdList("KurikoshiMoney"), 0)
            Loop
        Catch ex As Exception
            Exit Sub
        Finally
            'クリア
            clsDBInfo.GS_DRClose(rcdList)
            clsDBInfo.GS_DBClose()
        End Try


    End Sub

    Public Sub GetMisyukinSQLServer(ByVal intClientID As Integer, ByVal intYM As Integer, ByVal intCollectKind As Integer, ByVal intShopID As Integer)

        Dim clsDBInfo As New clsDB

        Try
            ' Exit Try skips all procedure setup, but Finally still calls GS_EndStoredProcedure
            ' and GS_DBClose, and p_decMisyukin keeps its earlier value.
            If clsDBInfo.GF_DBOpen = False Then Exit Try

            If gstrVersionSeries = "1.6" Then
                clsDBInfo.GS_StartStoredProcedure("{CALL ST_GetMisyukin(?,?,?,?,?,?)}")
            Else
                clsDBInfo.GS_StartStoredProcedure("{CALL ST_GetMisyukin(?,?,?,?,?)}")
            End If

            clsDBInfo.GS_SetParameters("@HanbaitenID", gintHanbaitenId)     '販売店
            clsDBInfo.GS_SetParameters("@ClientID", intClientID)
            clsDBInfo.GS_SetParameters("@UriageYm", intYM)
            clsDBInfo.GS_SetParameters("@CollectKindID", intCollectKind)
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    '2009/10/21 INSERT EDIT-S
                    clsDBInfo.GS_SetParameters("@intShopID", intShopID)
                Else
                    clsDBInfo.GS_SetParameters("@intShopID", 1)
                End If
            End If
            ' The output is the last placeholder: five inputs plus this output fill the six
            ' placeholders of the 1.6 call, and four inputs plus it fill the other call's five.
            clsDBInfo.GS_SetOutParameters("@Misyukin")

            clsDBInfo.GS_RunStoredProcedure()

            p_decMisyukin = 0

            ' If GF_GetParameters returns a value CDec cannot convert, such as DBNull, the Catch
            ' absorbs the exception and p_decMisyukin stays at the 0 just assigned.
            p_decMisyukin = CDec(clsDBInfo.GF_GetParameters("@Misyukin"))

            Exit Try

        Catch ex As Exception

            Exit Try
        Finally
            clsDBInfo.GS_EndStoredProcedure()
            clsDBInfo.GS_DBClose()
        End Try

    End Sub

    ''*************************************************************************************
    ''機能       : 入金額と入金予定額と前回繰越額(お客様持ち繰越売掛残高)を取得し、各項目を更新する
    ''
    ''パラメータ : intClientID - 顧客ID
    ''             intYM - 請求書の売上年月
    ''             intCollectKind - 回収区分
    ''             intShopID - ショップID
    ''
    ''備考       : 
    ''*************************************************************************************
    Public Sub GetNyukinMisyukin(ByVal intClientID As Integer, ByVal intYM As Integer, ByVal intCollectKind As Integer, ByVal intShopID As Integer) '入金額と入金予定額と前回繰越額(お客様持ち繰越売掛残高)を取得し、各項目を更新
        If g_strDataSource = "DMC For Access" Then
            GetNyukinMisyukinAccess(intClientID, intYM, intCollectKind, intShopID)
        Else
            GetNyukinMisyukinSQLServer(intClientID, intYM, intCollectKind, intShopID)
        End If
    End Sub

    Private Sub GetNyukinMisyukinAccess(ByVal intClientID As Integer, ByVal intYM As Integer, ByVal intCollectKind As Integer, ByVal intShopID As Integer)
        Dim clsDBInfo As New clsDB
        Dim rcdList As OdbcDataReader
        Dim strSQL As String
        Dim intContractID As Integer = 0
        Dim intChkContractID As Integer = DUMMY_CONTRACT_ID
        Dim dtErrDay As Date = Nothing
        Dim intCnt As Integer = 0

        'CASTバグ 2011/04/07　START----------------------------------------------------------------
        rcdList = Nothing
        'CASTバグ 2011/04/07　END------------------------------------------------------------------

        strSQL = "SELECT ZenKuri, NyukinGaku, NyukinPlanGaku"
        ' Reads the carry-over and payment amounts from TblSeikyu, using the same filter pattern
        ' as GetMisyukinAccess.
        strSQL = strSQL & " FROM TblSeikyu"
        strSQL = strSQL & " WHERE ClientID = " & intClientID
        strSQL = strSQL & " AND UriageYm = " & intYM
        strSQL = strSQL & " AND DEL_FLG = " & MST_DEL_FLG_OFF_VALUE

        strSQL = strSQL & " AND CollectKindID = " & intCollectKind

        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg = True Then
                '2009/10/26 INSERT EDIT-S
                strSQL = strSQL & " AND Shop_ID = " & intShopID
            Else
                strSQL = strSQL & " AND Shop_ID = 1"
            End If
        End If
        strSQL = strSQL & " AND HanbaitenID = " & gintHanbaitenId

        Try
            If clsDBInfo.GF_DBOpen = False Then Exit Sub

            If clsDBInfo.GF_DBReader(strSQL, rcdList) = False Then Exit Sub

            '前回繰越額をクリア
            p_decMisyukin = 0
            ' The last matching row wins. With no rows, p_decMisyukin becomes 0, while p_decNyukin
            ' and p_decNyukinPlan keep their earlier values.
            Do Until rcdList.Read = False
                '前回繰越額、入金額、入金予定額の取得
                p_decMisyukin = GS_NullToIIf(rcdList("ZenKuri"), 0)
                p_decNyukin = GS_NullToIIf(rcdList("NyukinGaku"), 0)
                p_decNyukinPlan = GS_NullToIIf(rcdList("NyukinPlanGaku"), 0)
            Loop
        Catch ex As Exception
            Exit Sub
        Finally
            'クリア
            clsDBInfo.GS_DRClose(rcdList)
            clsDBInfo.GS_DBClose()
        End Try

    End Sub

    Private Sub GetNyukinMisyukinSQLServer(ByVal intClientID As Integer, ByVal intYM As Integer, ByVal intCollectKind As Integer, ByVal intShopID As Integer)

        Dim clsDBInfo As New clsDB

        Try
            If clsDBInfo.GF_DBOpen = False Then Exit Try

            If gstrVersionSeries = "1.6" Then
                ' The 1.6 call has eight placeholders: four inputs, the shop ID and three outputs.
                ' Without the shop ID there are seven.
                clsDBInfo.GS_StartStoredProcedure("{CALL ST_GetNyukinMisyukin(?,?,?,?,?,?,?,?)}")
            Else
                clsDBInfo.GS_StartStoredProcedure("{CALL ST_GetNyukinMisyukin(?,?,?,?,?,?,?)}")
            End If

            clsDBInfo.GS_SetParameters("@HanbaitenID", gintHanbaitenId)     '販売店
            clsDBInfo.GS_SetParameters("@ClientID", intClientID)
            clsDBInfo.GS_SetParameters("@UriageYm", intYM)
            clsDBInfo.GS_SetParameters("@CollectKindID", intCollectKind)
            If gstrVersionSeries = "1.6" Then
                If g_MltiBasedFlg = True Then
                    '2009/10/21 INSERT EDIT-S
                    clsDBInfo.GS_SetParameters("@intShopID", intShopID)
                Else
                    clsDBInfo.GS_SetParameters("@intShopID", 1)
                End If
            End If
            ' The outputs are registered after all inputs and in this order, matching the
            ' positions of the last three placeholders.
            clsDBInfo.GS_SetOutParameters("@Zenkuri")
            clsDBInfo.GS_SetOutParameters("@NyukinGaku")
            clsDBInfo.GS_SetOutParameters("@NyukinPlanGaku")

            clsDBInfo.GS_RunStoredProcedure()

            p_decMisyukin = 0

            ' The three conversions run in order. If one throws, the Catch leaves that value and
            ' the ones after it at their earlier values; p_decMisyukin falls back to 0 only when
            ' the first conversion fails.
            p_decMisyukin = CDec(clsDBInfo.GF_GetParameters("@Zenkuri"))
            p_decNyukin = CDec(clsDBInfo.GF_GetParameters("@NyukinGaku"))
            p_decNyukinPlan = CDec(clsDBInfo.GF_GetParameters("@NyukinPlanGaku"))

            Exit Try

        Catch ex As Exception

            Exit Try
        Finally
            ' These run on every path, including when the open failed and no procedure was
            ' started.
            clsDBInfo.GS_EndStoredProcedure()
            clsDBInfo.GS_DBClose()
        End Try

    End Sub

#End Region

End Class
