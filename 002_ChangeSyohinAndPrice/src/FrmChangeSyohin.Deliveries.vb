' Creates and rewrites delivery rows (TblNohin) and recalculates billing for clients whose
' contract product is being changed, and writes client-list CSV files. PF_MakeNohinData and
' PF_SeikyuCalc both load a client's contract daily data. They read the management month through
' PS_GetCollectKindInfo and the client code through PF_GetClientCD, then pass a month window to
' the shared generators. PF_DirectItem_InsertUpdate instead writes caller-supplied daily counts
' straight into TblNohin, taking product, tax and price from the client's contract. Every query is
' scoped by the global gintHanbaitenId, and each helper opens and closes its own clsDB connection.
Imports ChangeSyohinAndPrice.Mod_Const
Imports ChangeSyohinAndPrice.Mod_MSG
Imports ChangeSyohinAndPrice.Mod_Common
Imports ChangeSyohinAndPrice.Mod_Value
Imports System.Data.Odbc

Partial Public Class FrmChangeSyohin
    Inherits System.Windows.Forms.Form

    Private Structure SyohinInfo
        ''' <summary>商品ID(共通ID、not商品レコードID)</summary>
        Public intSyohinID As Integer

        Public intSyohinRecordID As Integer

        Public strSyohinCD As String

        Public strBranchCD As String

        Public strSyohinName As String

        Public intShopID As Integer

        ''' <summary>単価(マスターの売単価)</summary>
        Public intPrice As Integer
    End Structure

    ''' <summary>
    ''' Input to PF_DirectItem_InsertUpdate: one client's delivery changes, where each DailyData
    ''' element becomes one TblNohin INSERT or UPDATE.
    ''' </summary>
    Private Structure NohinInfo
        ''' <summary>
        ''' When False, PF_DirectItem_InsertUpdate skips this structure entirely, so DailyData may
        ''' be left unset.
        ''' </summary>
        Public blnHasData As Boolean

        ''' <summary>
        ''' Written to TblNohin.ShopID only when gstrVersionSeries is "1.6"; otherwise the column is
        ''' left out of the INSERT.
        ''' </summary>
        Public intShopID As Integer
        ''' <summary>顧客ID</summary>
        Public intClientID As Integer

        ''' <summary>
        ''' When blnHasData is True, PF_DirectItem_InsertUpdate overwrites the contract, product,
        ''' record, tax and price fields on its own copy from the contract query, so caller values
        ''' for these fields are not used.
        ''' </summary>
        Public intContractID As Integer

        Public intSyohinID As Integer

        Public intSyohinRecordID As Integer

        Public intTaxKbn As Integer

        ''' <summary>単価</summary>
        Public intPrice As Integer

        ''' <summary>日別納品データ</summary>
        Public DailyData() As NohinInfo_Sub
    End Structure

    ''' <summary>
    ''' One delivery day; intYMD, together with dealer and contract, is what locates an existing
    ''' TblNohin row.
    ''' </summary>
    Private Structure NohinInfo_Sub
        Public intCollectKindID As Integer

        Public intDeliveryID As Integer

        ''' <summary>売上月</summary>
        Public intUriageYm As Integer

        Public intSeikyuSime As Integer

        ''' <summary>日付け</summary>
        Public intYMD As Integer
        Public intWeekDay As Integer

        ''' <summary>納品商品数</summary>
        Public intItemCnt As Integer
    End Structure

#Region " 表示される新商品の納品データを作成する "
    ''' <param name="intClientID">顧客ID</param>
    ''' <param name="intContractID">契約ID</param>
    ''' <param name="intShopID">店コード</param>
    Private Function PF_MakeNohinData(ByVal intClientID As Integer, ByVal intContractID As Integer, ByVal intShopID As Integer) As Boolean
        Dim objDB As New clsDaityoContractRireki

        Dim intCheckYM As Integer
        Dim intKanriYM As Integer
        Dim intCheckYMD As Integer
        Dim intCheckTo As Integer

        Dim blnRet As Boolean = False

        Dim strClientCD As String

        Try
            ' Loads the client's contract daily data for the shop, then selects this contract's
            ' history entry so that the start-day lookup below refers to it.
            objDB.GS_GetContractDailyData(intClientID, intShopID, Nothing)
            objDB.GS_SetRirekiInx(intContractID)

            '契約開始年月日を含む年月
            If objDB.GF_GetRirekiStartDay(intInputYMD) > intInputYMD Then
                ' Takes the later of the contract history start day and intInputYMD, so the start
                ' passed to the generator is never earlier than the contract start.
                intCheckYMD = objDB.GF_GetRirekiStartDay(intInputYMD)
            Else
                intCheckYMD = intInputYMD
            End If

            '管理月取得
            PS_GetCollectKindInfo(intClientID, intKanriYM)

            ' The generation window runs from two months before to two months after the management
            ' month; if the client has no TblSime row, PS_GetCollectKindInfo throws and this
            ' function returns False.
            intCheckYM = GF_DateToInt(GF_IntToDate(intKanriYM).AddMonths(-2), enuChangeYMD.ChangeYYYYMM)
            intCheckTo = GF_DateToInt(GF_IntToDate(intKanriYM).AddMonths(2), enuChangeYMD.ChangeYYYYMM)

            strClientCD = PF_GetClientCD(intClientID)
            ' Receives the client code, the month window, the loaded contract object and the
            ' chosen start day converted back to a date.
            GS_Make_NohinOnlyData(strClientCD, intClientID, intContractID, intCheckYM, intCheckTo, intShopID, objDB, GF_IntToDate(intCheckYMD))

            Return True
        Catch ex As Exception
            ' Any failure, including a failed client-code lookup, is reported only as False.
            Return False
        End Try

    End Function
#End Region

#Region " 商品削除にチェックされた顧客の契約商品、納品データの更新 "
    ''' <summary>契約商品をマスター商品に更新</summary>
    ''' <param name="intClientID">顧客ID</param>
    ''' <param name="intContractID">契約ID</param>
    Private Function PF_DirectItem_InsertUpdate(ByVal intClientID As Integer, ByVal intContractID As Integer _
                                                , ByVal sttNohin_Insert As NohinInfo _
                                                , ByVal sttNohin_Update As NohinInfo _
                                                , ByVal intShopID As Integer) As Boolean

        Dim objDB1 As clsDB
        Dim objDB2 As clsDB
        Dim objDR As OdbcDataReader = Nothing
        Dim objDR1 As OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim strSQL1 As String = ""
        Dim strSQL2 As String = ""
        Dim strSQL3 As String = ""
        Dim i As Integer
        Dim blnRet As Boolean = False

        Dim strClientCD As String

        strSQL = ""

        strClientCD = ""

        objDB1 = New clsDB
        objDB2 = New clsDB

        i = 0

        blnRet = False

        '契約商品取得
        strSQL = ""
        ' Reads the contract's product, master record ID, tax kubun and contract price; only
        ' active (DEL_FLG = 0) master rows join, and only the first returned row is used.
        strSQL = " SELECT TblContract.Syo_ID, MstSyohin.Syo_Record_ID, MstSyohin.Bra_TaxKubun, TblContract.Price "
        strSQL = strSQL & " FROM TblContract "
        strSQL = strSQL & " INNER JOIN MstSyohin ON (TblContract.HanbaitenID = MstSyohin.HanbaitenID) AND (TblContract.Syo_ID = MstSyohin.Syo_ID) "
        strSQL = strSQL & " WHERE TblContract.HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND MstSyohin.DEL_FLG = 0 "
        strSQL = strSQL & " AND TblContract.ClientID = " & intClientID
        strSQL = strSQL & " AND TblContract.ContractID = " & intContractID

        Try
            If objDB1.GF_DBOpen = False Then Throw New Exception
            If objDB1.GF_DBReader(strSQL, objDR) = False Then Throw New Exception
            ' With no matching contract nothing is written: the thrown exception reaches Err_Lbl
            ' while blnRet is still False.
            If objDR.HasRows = False Then
                blnRet = False
                Throw New Exception
            End If

            objDR.Read()

            ' Both structures are passed ByVal, so these assignments affect only this call's
            ' INSERT and UPDATE statements, not the caller's variables.
            If sttNohin_Insert.blnHasData Then
                With sttNohin_Insert
                    .intContractID = intContractID
                    .intSyohinID = objDR.Item("Syo_ID")
                    .intSyohinRecordID = objDR.Item("Syo_Record_ID")
                    .intTaxKbn = GS_NullToIIf(objDR.Item("Bra_TaxKubun"), 0)
                    .intPrice = objDR.Item("Price")
                End With
            End If

            If sttNohin_Update.blnHasData Then
                With sttNohin_Update
                    .intContractID = intContractID
                    .intSyohinID = objDR.Item("Syo_ID")
                    .intSyohinRecordID = objDR.Item("Syo_Record_ID")
                    .intTaxKbn = GS_NullToIIf(objDR.Item("Bra_TaxKubun"), 0)
                    .intPrice = objDR.Item("Price")
                End With
            End If

        Catch ex As Exception
            ' Leaving through GoTo from the Catch still runs Finally, so the reader and connection
            ' are closed before False is returned.
            GoTo Err_Lbl
        Finally
            objDB1.GS_DRClose(objDR)
            objDB1.GS_DBClose()

        End Try

        If sttNohin_Insert.blnHasData Then
            strSQL1 = ""
            ' The ShopID column and its value are gated on the same version check, which keeps the
            ' column list and the VALUES list aligned; change both together.
            If gstrVersionSeries = "1.6" Then
                strSQL1 = strSQL1 & "ShopID, "
            End If
            strSQL1 = strSQL1 & "HanbaitenID, "
            strSQL1 = strSQL1 & "ClientID, "
            strSQL1 = strSQL1 & "ContractID, "
            strSQL1 = strSQL1 & "SyohinID, "
            strSQL1 = strSQL1 & "SyohinRecordID, "
            strSQL1 = strSQL1 & "TaxKbn, "
            strSQL1 = strSQL1 & "ItemUnit, "
            strSQL1 = strSQL1 & "PItemUnit, "
            strSQL1 = strSQL1 & "PItemCnt, "
            strSQL1 = strSQL1 & "CollectKindID, "
            strSQL1 = strSQL1 & "DeliveryID, "
            strSQL1 = strSQL1 & "UriageYm, "
            strSQL1 = strSQL1 & "SeikyuSime, "
            strSQL1 = strSQL1 & "NohinId, "
            strSQL1 = strSQL1 & "Ymd, "
            strSQL1 = strSQL1 & "Weekday, "
            strSQL1 = strSQL1 & "ItemCnt, "
            strSQL1 = strSQL1 & "DoubleDeliveryFLG, "
            strSQL1 = strSQL1 & "PCNAME, "
            strSQL1 = strSQL1 & "USERNAME, "
            strSQL1 = strSQL1 & "ADDDATE"

            ' Each daily entry is handled on its own: an INSERT is built first and is then
            ' replaced by an UPDATE if a row for that day already exists.
            For i = 0 To sttNohin_Insert.DailyData.Length - 1
                strSQL2 = ""

                If gstrVersionSeries = "1.6" Then
                    strSQL2 = strSQL2 & sttNohin_Insert.intShopID & ", "
                End If
                strSQL2 = strSQL2 & gintHanbaitenId & ", "
                strSQL2 = strSQL2 & sttNohin_Insert.intClientID & ", "
                strSQL2 = strSQL2 & intContractID & ", "
                strSQL2 = strSQL2 & sttNohin_Insert.intSyohinID & ", "
                strSQL2 = strSQL2 & sttNohin_Insert.intSyohinRecordID & ", "
                strSQL2 = strSQL2 & sttNohin_Insert.intTaxKbn & ", "
                ' The contract price fills both ItemUnit and PItemUnit, and PItemCnt is set to 0.
                strSQL2 = strSQL2 & sttNohin_Insert.intPrice & ", "
                strSQL2 = strSQL2 & sttNohin_Insert.intPrice & ", "
                strSQL2 = strSQL2 & "0, "
                strSQL2 = strSQL2 & sttNohin_Insert.DailyData(i).intCollectKindID & ", "
                strSQL2 = strSQL2 & sttNohin_Insert.DailyData(i).intDeliveryID & ", "
                strSQL2 = strSQL2 & sttNohin_Insert.DailyData(i).intUriageYm & ", "
                strSQL2 = strSQL2 & sttNohin_Insert.DailyData(i).intSeikyuSime & ", "
                ' NohinId comes from GF_GetMstID for TblNohin and the shop, called once per daily
                ' entry.
                strSQL2 = strSQL2 & objDB1.GF_GetMstID("TblNohin", intShopID) & ", "
                strSQL2 = strSQL2 & sttNohin_Insert.DailyData(i).intYMD & ", "
                strSQL2 = strSQL2 & sttNohin_Insert.DailyData(i).intWeekDay & ", "
                strSQL2 = strSQL2 & sttNohin_Insert.DailyData(i).intItemCnt & ", "
                strSQL2 = strSQL2 & "0, "
                strSQL2 = strSQL2 & "'" & Replace(gstrPCName, "'", "''") & "', "
                strSQL2 = strSQL2 & "'" & Replace(gstrUserId, "'", "''") & "', "
                ' GF_Change_SQL_DATE(True) supplies the ADDDATE value and closes the VALUES list
                ' without a trailing comma.
                strSQL2 += GF_Change_SQL_DATE(True)

                strSQL = "INSERT INTO TblNohin ("
                strSQL = strSQL & strSQL1
                strSQL = strSQL & ") VALUES ("
                strSQL = strSQL & strSQL2
                strSQL = strSQL & ") "

                Try
                    strSQL3 = ""
                    strSQL3 = "SELECT ClientID FROM TblNohin "
                    strSQL3 = strSQL3 & " WHERE HanbaitenID = " & gintHanbaitenId & " And ContractID = " & intContractID & " And Ymd = " & sttNohin_Insert.DailyData(i).intYMD

                    If objDB2.GF_DBOpen = False Then Throw New Exception
                    If objDB2.GF_DBReader(strSQL3, objDR1) = False Then Throw New Exception
                    ' When a row exists for this dealer, contract and day, the statement becomes
                    ' an UPDATE of ItemCnt and the audit columns only, so product, tax and price
                    ' on that row stay as they were.
                    If objDR1.HasRows = True Then
                        strSQL = ""
                        strSQL = strSQL & " UPDATE TblNohin SET "
                        strSQL = strSQL & " ItemCnt = " & sttNohin_Insert.DailyData(i).intItemCnt & ", "
                        strSQL = strSQL & " PCNAME = '" & Replace(gstrPCName, "'", "''") & "', "
                        strSQL = strSQL & " USERNAME = '" & Replace(gstrUserId, "'", "''") & "', "
                        strSQL += " MODDATE = " & GF_Change_SQL_DATE(True)
                        strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
                        strSQL = strSQL & " AND ClientID = " & sttNohin_Insert.intClientID
                        strSQL = strSQL & " AND ContractID = " & intContractID
                        strSQL = strSQL & " AND Ymd = " & sttNohin_Insert.DailyData(i).intYMD

                    End If
                Catch ex As Exception
                    ' A failure ends the loop; statements already executed for earlier days are
                    ' not reverted by this method.
                    GoTo Err_Lbl
                Finally
                    objDB2.GS_DRClose(objDR1)
                    objDB2.GS_DBClose()
                End Try

                Try
                    ' The chosen statement runs on a separate connection, opened only after the
                    ' check's connection has been closed.
                    If objDB1.GF_DBOpen = False Then Throw New Exception
                    If objDB1.GF_DBExecute(strSQL, False) = False Then Throw New Exception
                Catch ex As Exception
                    GoTo Err_Lbl
                Finally
                    objDB1.GS_DBClose()
                End Try
            Next
        End If

        If sttNohin_Update.blnHasData Then
            ' Each day becomes an UPDATE that changes only ItemCnt and the audit columns, matched
            ' by client, contract and day.
            For i = 0 To sttNohin_Update.DailyData.Length - 1
                strSQL = ""
                strSQL = strSQL & " UPDATE TblNohin SET "
                strSQL = strSQL & " ItemCnt = " & sttNohin_Update.DailyData(i).intItemCnt & ", "
                strSQL = strSQL & " PCNAME = '" & Replace(gstrPCName, "'", "''") & "', "
                strSQL = strSQL & " USERNAME = '" & Replace(gstrUserId, "'", "''") & "', "
                strSQL += " MODDATE = " & GF_Change_SQL_DATE(True)
                strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
                strSQL = strSQL & " AND ClientID = " & sttNohin_Update.intClientID
                ' intContractID on this copy was set from the parameter above, so both branches
                ' target the same contract.
                strSQL = strSQL & " AND ContractID = " & sttNohin_Update.intContractID
                strSQL = strSQL & " AND Ymd = " & sttNohin_Update.DailyData(i).intYMD

                Try
                    If objDB1.GF_DBOpen = False Then Throw New Exception
                    If objDB1.GF_DBExecute(strSQL, False) = False Then Throw New Exception
                Catch ex As Exception
                    GoTo Err_Lbl
                Finally
                    objDB1.GS_DBClose()
                End Try
            Next
        End If

        blnRet = True
        GoTo Normal_Lbl
' Err_Lbl and Normal_Lbl share one return point; only the path through blnRet = True reports
' success.
Err_Lbl:
Normal_Lbl:

        Return blnRet

    End Function
#End Region

#Region " 選択された新商品が設定されている顧客の請求金額をセット "
    ''' <param name="intClientID">顧客ID</param>
    ''' <param name="intShopID">店コード</param>
    ''' <remarks>選択された新商品が設定されている顧客の請求金額をセットする</remarks>
    Private Function PF_SeikyuCalc(ByVal intClientID As Integer _
                                   , ByVal intShopID As Integer) As Boolean
        Dim objDB As New clsDaityoContractRireki

        Dim objSime As New clsDaityoSime

        Dim intKanriYM As Integer

        Dim intTo As Integer

        Try
            '履歴テーブルのセット
            If GF_TableCheck("TblSimeRireki") = True Then
                g_TblSimeRireki = "TblSimeRireki"
            Else
                If GF_TableCheck("WrkSimeRireki") = False Then
                    GS_MakeWrkSimeRirekiTable()
                End If
                g_TblSimeRireki = "WrkSimeRireki"
            End If

            objDB.GS_GetContractDailyData(intClientID, intShopID, Nothing)

            ' GF_GetNowYMDToYM below is called on the same objSime after this call has loaded the
            ' client's current closing information.
            objSime.GS_GetClientNowSime(intClientID, intShopID) '現在の締め情報を取得

            '管理月取得
            PS_GetCollectKindInfo(intClientID, intKanriYM)

            '請求計算は算定月を含む現在の年月が始まりとする
            Dim Now_Sime As Integer = objSime.GF_GetNowYMDToYM(intInputYMD)

            ' Unlike PF_MakeNohinData, the window starts at the current closing month derived from
            ' intInputYMD, and it ends two months after the management month.
            intTo = GF_DateToInt(GF_IntToDate(intKanriYM).AddMonths(2), enuChangeYMD.ChangeYYYYMM)

            Dim strClientCD As String = PF_GetClientCD(intClientID)

            ' Recalculates billing for the client over that window, using the contract data loaded
            ' above.
            GS_Calc_SeikyuOnly(strClientCD, intClientID, Now_Sime, intTo, intShopID, objDB)


            Return True
        Catch ex As Exception
            ' Failures, including a missing TblSime row raised by PS_GetCollectKindInfo, surface
            ' only as False.
            Return False
        End Try

    End Function
#End Region

    ''' <summary>顧客の集金区分から管理月を取得する</summary>
    ''' <param name="intClientID">顧客マスタID</param>
    ''' <param name="p_intKanriYM">管理月</param>
    Private Sub PS_GetCollectKindInfo(ByVal intClientID As Integer, ByRef p_intKanriYM As Integer)

        Dim objDB As New clsDB
        Dim objDR As OdbcDataReader = Nothing
        Dim strSQL As String = ""

        ' Joins the client's closing records with their active collection kinds; ORDER BY SimeID
        ' DESC puts the newest closing first, and only its ManegementYM is taken.
        strSQL = " SELECT TblSime.CollectKindID, MC.CK_CD, MC.CK_Name, MC.SeikyuSime, MC.ManegementYM, TblSime.SimeStartYM, TblSime.SimeEndYM "
        strSQL = strSQL & " FROM TblSime "
        strSQL = strSQL & " INNER JOIN MstCollectKind MC ON (TblSime.HanbaitenID = MC.HanbaitenID AND TblSime.CollectKindID = MC.CK_ID)"
        strSQL = strSQL & " WHERE TblSime.HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND MC.DEL_FLG = 0 "
        strSQL = strSQL & " AND TblSime.ClientID = " & intClientID
        strSQL = strSQL & " ORDER BY SimeID DESC"

        Try
            If objDB.GF_DBOpen = False Then
                ' If the connection cannot open, the sub returns without error and leaves
                ' p_intKanriYM unchanged.
                Exit Sub
            End If

            If objDB.GF_DBReader(strSQL, objDR) = False Then
                objDB.GS_DBClose()
                Throw New Exception
            End If

            If objDR.HasRows = True Then
                While objDR.Read()
                    p_intKanriYM = objDR.Item("ManegementYM")
                    Exit While
                End While
            Else
                ' A client with no closing row raises an exception to the caller instead of
                ' returning a default.
                Throw New Exception
            End If

        Catch ex As Exception
            Err.Clear()
            ' Rethrows after Err.Clear, so the caller's own Try block decides the outcome; Finally
            ' still closes the reader and connection.
            Throw
        Finally
            objDB.GS_DRClose(objDR)
            objDB.GS_DBClose()
        End Try

    End Sub


    ''' <summary>指定した顧客IDの顧客コードの最新を返す</summary>
    Private Function PF_GetClientCD(ByVal intClientID As Integer) As String

        Dim objDB As New clsDB
        Dim objDr As OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim strRet As String = ""

        strSQL = ""
        strSQL = strSQL & " SELECT ClientCD FROM TblClient "
        strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND ClientID = " & intClientID

        ' There is no Try here: open or read failures throw straight to the caller, and an unknown
        ' client yields an empty string.
        If objDB.GF_DBOpen = False Then Throw New Exception
        If objDB.GF_DBReader(strSQL, objDr) = False Then Throw New Exception

        If objDr.HasRows = True Then
            objDr.Read()
            strRet = objDr.Item("ClientCD")
        End If

        objDB.GS_DRClose(objDr)
        objDB.GS_DBClose()

        Return strRet
    End Function

#Region " 商品マスタから売単価を取得する "
    ''' <summary>
    ''' 商品マスタから売単価を取得する
    ''' </summary>
    Private Function PF_GetMasterPrice(ByRef intPrice As Integer) As Boolean
        Dim objDB As New clsDB
        Dim objDR As OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim blnRet As Boolean = False

        strSQL = " SELECT Syo_Price "
        strSQL = strSQL & " FROM MstSyohin "
        strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
        ' The product comes from the form's p_SyohinInfo_After, so that must be set before this
        ' call; deleted master rows are excluded.
        strSQL = strSQL & " AND Syo_ID = " & p_SyohinInfo_After.intSyohinID
        strSQL = strSQL & " AND DEL_FLG = 0 "

        Try
            ' The results of open and read are not checked; only an exception makes the function
            ' return False.
            objDB.GF_DBOpen()
            objDB.GF_DBReader(strSQL, objDR)
            ' With no row, intPrice keeps the caller's value and the function still returns True.
            If objDR.HasRows = True Then
                objDR.Read()
                intPrice = objDR.Item("Syo_Price")
            End If
            blnRet = True
            Exit Try
        Catch ex As Exception
            blnRet = False
        Finally
            objDB.GS_DRClose(objDR)
            objDB.GS_DBClose()
        End Try

        GoTo Normal_Lbl
Normal_Lbl:
        Return blnRet
    End Function
#End Region

#Region " 顧客マスタから解約日を取得する "
    ''' <summary>
    ''' 顧客マスタから解約日を取得する
    ''' </summary>
    ''' <param name="intClientID">顧客ID</param>
    Private Function PF_GetKaiyakuYMD(ByVal intClientID As Integer) As Integer

        Dim objDB As New clsDB
        Dim objDR As OdbcDataReader = Nothing
        Dim strSQL As String = ""
        Dim intRet As Integer = 0

        strSQL = " SELECT CancelYMD "
        strSQL = strSQL & " FROM TblClientAgreement "
        strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND ClientID = " & intClientID
        strSQL = strSQL & " AND DEL_FLG = 0 "

        Try
            If objDB.GF_DBOpen = False Then Throw New Exception
            If objDB.GF_DBReader(strSQL, objDR) = False Then Throw New Exception

            ' Read's result is not checked; with no agreement row, accessing Item throws and the
            ' catch leaves intRet at 0, so a missing row and a failure both return 0.
            objDR.Read()

            intRet = GS_NullToIIf(objDR.Item("CancelYMD"), 0)

            Exit Try
        Catch ex As Exception
            GoTo Err_Lbl
        Finally
            objDB.GS_DRClose(objDR)
            objDB.GS_DBClose()
        End Try

        GoTo Normal_Lbl

Normal_Lbl:
Err_Lbl:
        Return intRet
    End Function
#End Region
    ''' <summary>対象商品の顧客一覧表印刷</summary>
    Private Sub PS_Output_SpotContract()
        Dim objPrintMain As New clsPrintReportsMain

        Dim intCnt As Integer

        Dim sttParam As clsPrintReportsMain.ReportPrintInfo
        sttParam = New clsPrintReportsMain.ReportPrintInfo

        intCnt = 0

        ' The report gets shop -1, the input date as base day, blnAfterCheck True and spot-only
        ' False, and is shown in preview mode.
        With sttParam
            .intShopID = -1
            .strBaseDay = intInputYMD
            .enuPrintKind = clsPrintReportsMain.ReportPrintKind.ClientList_NotChange
            .blnSpotOnly = False
            .blnAfterCheck = True

            '対象商品
            For intCnt = 0 To dgv_FromSyohinList.RowCount - 1
                ' The ID array grows by one element per grid row through ReDim Preserve; with an
                ' empty grid it is never allocated.
                ReDim Preserve .intSyohinID(intCnt)
                .intSyohinID(intCnt) = dgv_FromSyohinList.Rows(intCnt).Cells(CELL_SYOHIN_SYO_ID).Value
            Next

            .enuPrintMode = clsPrintReportsMain.PrintMode.Preview
        End With

        ' The wait cursor covers only the PrintOut call.
        Me.Cursor = Cursors.WaitCursor
        objPrintMain.PrintOut(sttParam)
        Me.Cursor = Cursors.Arrow
    End Sub

End Class


''' <summary>
''' Writes report CSV files: Initialize picks the output path and writes the header, and after that
''' Write appends each line.
''' </summary>
Public Class clsCsvOutput
    ''' <summary>
    ''' Filled by pifb_GetBackupDrive from the MstShop row for shop 1.
    ''' </summary>
    Private p_strBackupDrive As String = "" ' 外付ドライブ文字列
    ''' <summary>
    ''' Set by Initialize from the save dialog; Write opens this path on every call.
    ''' </summary>
    Private p_strOutputPath As String = "" ' CSV出力ファイル名(フルパス)

    Private P_strsekyuYM As String = ""
    ''' <summary>
    ''' 出力するCSVのタイプ
    ''' </summary>
    Public Enum PrintType
        ''' <summary>単価毎顧客リスト</summary>
        ClientList_Price = 0
        ''' <summary>契約変更顧客リスト</summary>
        ClientList_Change = 1
        ''' <summary>複数契約顧客リスト</summary>
        ClientList_Multiple = 2
    End Enum

    Public Function Initialize(intShopID As Integer, Type As PrintType) As Boolean
        Dim blnRet As Boolean
        Dim objDialog As DialogResult
        Dim strHeader As String
        Dim strReportTitle As String = ""
        Dim strOutPutDir As String = ""

        strHeader = ""

        '外付けバックアップ装置の所在をp_strBackupDriveにセットする
        blnRet = pifb_GetBackupDrive()

        ' A failed drive lookup stops initialization before any dialog is shown.
        If blnRet = False Then Return False

        ' A Type outside these three cases leaves the title empty, so the suggested file name
        ' starts with an underscore.
        Select Case Type
            Case PrintType.ClientList_Price
                strReportTitle = "単価毎顧客リスト"
            Case PrintType.ClientList_Change
                strReportTitle = "契約変更顧客リスト"
            Case PrintType.ClientList_Multiple
                strReportTitle = "複数契約顧客リスト"
        End Select

        ' タイトル行
        strHeader = "店舗コード,店舗名称,配達コースコード,配達コース名称,配達順,図番,BOX位置,配達摘要,顧客コード,顧客名,住所,電話番号,商品コード,商品名称,月,火,水,木,金,土,日,単価,配達パターン,,祭休設定"

        ' 出力フォルダ名・ファイル名の決定
        frmOutputCSV.SaveFileDialog.InitialDirectory = "C:\"
        frmOutputCSV.SaveFileDialog.Filter = "CSVファイル(*.csv)|*.csv"
        ' Suggested name is the title, an underscore, the date as yyMMdd, an underscore and the
        ' time as hhmmss, giving title_ plus six digits, _ plus six digits and .csv.
        frmOutputCSV.SaveFileDialog.FileName = strReportTitle & "_" & Format(Now, "yyMMdd") & "_" & Format(Now, "hhmmss") & ".csv"
        ' CSV出力場所の選択ダイアログ表示
        objDialog = frmOutputCSV.SaveFileDialog.ShowDialog
        If objDialog = Windows.Forms.DialogResult.OK Then
            p_strOutputPath = frmOutputCSV.SaveFileDialog.FileName
        Else
            ' Cancelling the dialog returns False and leaves p_strOutputPath unchanged.
            Return False
        End If

        ' CSV出力場所の確認 ＆ タイトル行を書き込む
        Try
            strOutPutDir = System.IO.Path.GetDirectoryName(p_strOutputPath)
            ' Dir returns an empty string for a missing folder, which is then created.
            If Dir(strOutPutDir, FileAttribute.Directory) = "" Then
                MkDir(strOutPutDir)
            End If
            If strHeader <> "" Then
                ' Append False creates or truncates the file, so the header becomes its first
                ' line; later Write calls must pass True to keep it.
                Write(strHeader, False)
            End If

        Catch ex As Exception
            Err.Clear()
            ' Any folder or write error is reported with the backup-device message and returns
            ' False.
            GS_OkOnlyExclamationMSG("外付けバックアップ装置が接続されていない為にCSV出力に失敗しました。")
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Opens, writes one line and closes the file on every call, using Shift-JIS encoding;
    ''' exceptions are not caught here, and True is returned whenever the write completes.
    ''' </summary>
    Public Function Write(strValue As String, blnAppend As Boolean) As Boolean
        ' CSVファイルに1行書き込む

        Dim writer As System.IO.StreamWriter = New System.IO.StreamWriter(p_strOutputPath, blnAppend, System.Text.Encoding.GetEncoding("shift-jis"))
        writer.WriteLine(strValue)
        writer.Close()
        Return True
    End Function

    ''' <summary>
    ''' 外付けバックアップ装置の所在をp_strBackupDriveにセットする
    ''' </summary>
    Private Function pifb_GetBackupDrive() As Boolean
        Dim strSQL As String = ""
        Dim objDB As New clsDB
        Dim objDR As OdbcDataReader = Nothing

        Try
            strSQL = "Select Shop_BackUpOutputDrive From MstShop "
            strSQL = strSQL & "Where HanbaitenId = " & gintHanbaitenId & " "
            ' Always reads shop 1's drive setting.
            strSQL = strSQL & "And Shop_ID = 1 "
            If objDB.GF_DBOpen = False Then Return False
            If objDB.GF_DBReader(strSQL, objDR) = False Then Return False

            ' If several rows match, the last one read wins; with none, p_strBackupDrive keeps its
            ' value and True is still returned.
            Do Until objDR.Read = False
                p_strBackupDrive = objDR.Item("Shop_BackUpOutputDrive")
            Loop

        Catch ex As Exception
            Return False
        Finally
            objDB.GS_DRClose(objDR)
            objDB.GS_DBClose()
        End Try

        Return True
    End Function

End Class
