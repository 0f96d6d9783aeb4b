' Applies a price change to every open contract of one product and records each change.
' PF_ChangePrice_Main selects the contracts and computes each new price from the contract's
' base-day price, an adjustment and an optional limit. For each contract it then calls, in order,
' PF_MakePriceChangeRireki (updates TblContract and appends a TblContractRireki row),
' PF_ChangePrice_Nohin (rewrites TblNohin unit prices from the change date) and
' PF_MakeNohinSeikyuCalc. The methods share the globals gintHanbaitenId, gstrPCName, gstrUserId
' and gstrVersionSeries, plus the form field intInputYMD as the base day. Only series "1.6"
' carries a per-row ShopID; other series use shop 1.
Imports System.Data.Odbc

Partial Public Class FrmChangePrice
    Inherits System.Windows.Forms.Form

#Region "変更履歴書込み"
    ''' <summary>
    ''' 価格変更履歴書込み関数（消費税対応バージョン）
    ''' </summary>
    Private Function PF_MakePriceChangeRireki_TaxVersion(ByVal intClientID As Integer, ByVal intContractID As Integer, ByVal intRirekiID As Integer, ByVal intOldPrice As Integer, ByVal intNewPrice As Integer, ByVal intStartYMD As Integer, Optional ByVal intShopID As Integer = 1) As Boolean

        ' 初期設定
        Dim ConInfo As ContractInfo = Nothing
        Dim DB As clsDB = Nothing
        Dim DR As OdbcDataReader = Nothing

        Dim intResult As Integer = 0

        Dim blnResult As Boolean
        Dim strColumn As String = ""
        Dim strColumn2 As String = ""
        Dim strSql As String = ""
        Dim intStartDate As Integer

        blnResult = False
        strColumn = ""
        strColumn2 = ""
        strSql = ""

        '変更前価格の送り先とルートを取得_商品履歴から
        DB = New clsDB
        DR = Nothing
        ' The start date is taken directly from the caller here, whereas PF_MakePriceChangeRireki
        ' derives it from the contract's history start day.
        intStartDate = intStartYMD

        ' Only the keys are set here. The P-prefixed history columns read the rest of ConInfo
        ' after PF_GetCurrent_ContractInfo, so that call must run before the UPDATE below
        ' overwrites the contract's current state.
        ConInfo.intClientID = intClientID
        ConInfo.intContractID = intContractID
        ConInfo.intShopID = intShopID


        '00単価変更前00_の最新の商品IDを取得（00商品洗い替え普通00）
        Call PF_GetCurrent_ContractInfo(ConInfo)

        Try
            ' Overwrites price and delivery start date and stamps the audit columns, scoped to one
            ' contract of one client under the current dealer.
            strSql = "UPDATE TblContract SET "                  '消費税対応の為Windows版修正　2013/08/02
            strSql += " Price = " & intNewPrice & ", "
            strSql += " DeliveryStartYMD = " & intStartDate & ", "
            strSql += " PCNAME = '" & Replace(gstrPCName, "'", "''") & "',"
            strSql += " USERNAME = '" & Replace(gstrUserId, "'", "''") & "',"
            strSql += " MODDATE = " & GF_Change_SQL_DATE(True)
            strSql += " WHERE HanbaitenID = " & gintHanbaitenId
            strSql += " AND ClientID = " & intClientID
            strSql += " AND ContractID = " & intContractID
            'DBオープン
            If Not DB.GF_DBOpen Then Throw New Exception

            'UPDATT実行
            If Not DB.GF_DBExecute(strSql, False) Then Throw New Exception

            '切断
            DB.GS_DBClose()


            '----------------------------------
            '履歴追加
            '----------------------------------
            '初期設定
            strColumn = ""
            ' The column list and value list are built in parallel. Each name added to strColumn
            ' needs its value appended to strColumn2 at the same position, or the INSERT
            ' misaligns.
            strColumn2 = ""
            strSql = ""
            strColumn = "ClientID, "
            strColumn2 = intClientID & ", "
            strColumn += "ContractID, "
            strColumn2 &= intContractID & ", "
            strColumn += "HanbaitenID, "
            strColumn2 &= gintHanbaitenId & ", "
            strColumn += "ChangeDate, "
            strColumn2 &= Format(Now(), "yyyyMMdd") & ", "
            strColumn += "RirekiID, "
            ' The next history number comes from PF_GetContractRirekiID; -1 means it could not be
            ' read and aborts the method.
            intResult = PF_GetContractRirekiID(intContractID)
            If intResult = -1 Then Throw New Exception
            strColumn2 &= intResult & ", "
            strColumn += "AddNewFlg, "
            strColumn2 &= "1, " '新しいレコードであるというフラグ-1-を設定
            strColumn += "ActionID, "
            strColumn2 &= "6, "
            strColumn += "PSyohinID, "
            ' P-prefixed columns receive the pre-change values captured in ConInfo, and unprefixed
            ' columns the post-change ones. Product, delivery pattern and end date are written
            ' identically on both sides because only price and start date change.
            strColumn2 &= ConInfo.intSyohinID & ", "
            strColumn += "PSyohinRecordID, "
            strColumn2 &= ConInfo.intSyohinRecordID & ", "
            strColumn += "PDeliveryCourseKBN, "
            strColumn2 &= "0, "
            strColumn += "PDeliveryTypeID, "
            strColumn2 &= ConInfo.intDeliveryTypeID & ", "
            strColumn += "PDeliveryTypeData, "
            strColumn2 &= "'" & Replace(ConInfo.strDeliveryTypeData, "'", "''") & "', "
            strColumn += "PHoliDayDeliveryTypeID, "
            strColumn2 &= ConInfo.intHolidayDeliveryTypeID & ", "
            strColumn += "PMon, "
            strColumn2 &= ConInfo.intMon & ", "
            strColumn += "PTue, "
            strColumn2 &= ConInfo.intTue & ", "
            strColumn += "PWed, "
            strColumn2 &= ConInfo.intWed & ", "
            strColumn += "PThu, "
            strColumn2 &= ConInfo.intThu & ", "
            strColumn += "PFri, "
            strColumn2 &= ConInfo.intFri & ", "
            strColumn += "PSat, "
            strColumn2 &= ConInfo.intSat & ", "
            strColumn += "PSun, "
            strColumn2 &= ConInfo.intSun & ", "

            '消費税対応の為Windows版修正　2013/08/02
            strColumn += "PPrice, "
            ' PPrice is the contract price before the change; the matching Price column further
            ' down gets intNewPrice.
            strColumn2 &= ConInfo.intPrice & ", "

            strColumn += "PDeliveryStartYMD, "
            strColumn2 &= ConInfo.intDeliveryStartYMD & ", "
            strColumn += "PDeliveryEndYMD, "
            strColumn2 &= ConInfo.intDeliveryEndYMD & ", "
            strColumn += "PDeliveryStopStartYMD, "
            strColumn2 &= ConInfo.intDeliveryStopStartYMD & ", "
            strColumn += "PDeliveryStopEndYMD, "
            strColumn2 &= ConInfo.intDeliveryStopEndYMD & ", "
            strColumn += "PEmp_ID, "
            strColumn2 &= ConInfo.intEmpID & ", "
            strColumn += "SyohinID, "
            strColumn2 &= ConInfo.intSyohinID & ", "
            strColumn += "SyohinRecordID, "
            strColumn2 &= ConInfo.intSyohinRecordID & ", "
            strColumn += "DeliveryCourseKBN, "
            strColumn2 &= "0, "
            strColumn += "DeliveryTypeID, "
            strColumn2 &= ConInfo.intDeliveryTypeID & ", "
            strColumn += "DeliveryTypeData, "
            strColumn2 &= "'" & Replace(ConInfo.strDeliveryTypeData, "'", "''") & "', "
            strColumn += "HoliDayDeliveryTypeID, "
            strColumn2 &= ConInfo.intHolidayDeliveryTypeID & ", "
            strColumn += "Mon, "
            strColumn2 &= ConInfo.intMon & ", "
            strColumn += "Tue, "
            strColumn2 &= ConInfo.intTue & ", "
            strColumn += "Wed, "
            strColumn2 &= ConInfo.intWed & ", "
            strColumn += "Thu, "
            strColumn2 &= ConInfo.intThu & ", "
            strColumn += "Fri, "
            strColumn2 &= ConInfo.intFri & ", "
            strColumn += "Sat, "
            strColumn2 &= ConInfo.intSat & ", "
            strColumn += "Sun, "
            strColumn2 &= ConInfo.intSun & ", "

            '消費税対応の為Windows版修正　2013/08/02
            strColumn += "Price, "
            strColumn2 &= intNewPrice & ", "

            strColumn += "DeliveryStartYMD, "
            strColumn2 &= intStartDate & ", "
            strColumn += "DeliveryEndYMD, "
            strColumn2 &= ConInfo.intDeliveryEndYMD & ", "
            strColumn += "DeliveryStopStartYMD, "
            ' The new side clears the stop period to 0 while the P side keeps the old stop dates.
            strColumn2 &= "0, "
            strColumn += "DeliveryStopEndYMD, "
            strColumn2 &= "0, "
            strColumn += "Emp_ID, "
            strColumn2 &= ConInfo.intEmpID & ", "
            strColumn += "PCNAME, "
            strColumn2 &= "'" & Replace(gstrPCName, "'", "''") & "', "
            strColumn += "USERNAME, "
            strColumn2 &= "'" & Replace(gstrUserId, "'", "''") & "', "
            strColumn += "ADDDATE "
            ' ADDDATE is written without a trailing comma so the optional ShopID pair below can be
            ' appended with a leading comma.
            strColumn2 += GF_Change_SQL_DATE(True) & " "

            '消費税対応の為Windows版修正　2013/08/02
            If gstrVersionSeries = "1.6" Then
                strColumn += ", ShopID"
                strColumn2 += ", " & intShopID
            End If

            ' Here the values are inserted with a SELECT of literals; PF_MakePriceChangeRireki
            ' uses a VALUES list instead.
            strSql = "INSERT INTO TblContractRireki (" & strColumn & ") Select " & strColumn2

            '------------
            'DBオープン
            If Not DB.GF_DBOpen Then Throw New Exception

            'UPDATT実行
            If Not DB.GF_DBExecute(strSql, False) Then Throw New Exception

            DB.GS_DBClose()
            '------------
            blnResult = True

        Catch Ex As Exception '消費税対応の為Windows版修正　2013/08/02

        Finally
            ' The Finally block closes the connection on every path, including after the explicit
            ' closes inside the Try.
            DB.GS_DBClose()
        End Try

        ' Returns True only when both the UPDATE and the INSERT succeeded. The exception is
        ' swallowed, so callers see only False.
        PF_MakePriceChangeRireki_TaxVersion = blnResult

    End Function
    ''' <summary>
    ''' 契約履歴　商品の価格変更をして、その旨を履歴に記載する
    ''' </summary>
    Public Function PF_ChangePrice_Main(ByVal intSyohinID As Integer, ByVal intAdjustGaku As Integer, ByVal intLimitGaku As Integer, ByRef blnChangeFlg As Boolean, ByVal blnCheck As Boolean) As Boolean


        '契約情報を抜いてくる
        Dim blnResult As Boolean
        Dim DB As clsDB = Nothing
        Dim DR As OdbcDataReader = Nothing
        Dim intOldPrice As Integer
        Dim intNewPrice As Integer
        Dim intNowYMD As Integer
        Dim strSql As String = ""
        Dim blnCan As Boolean = False

        DB = New clsDB()
        DR = Nothing
        blnResult = False
        intNowYMD = 0
        ' The change date typed on the form, converted to an integer in yyyymmdd form. It filters
        ' which contracts are still open and is the first TblNohin day that gets repriced.
        intNowYMD = GF_DateToInt(Mtxt_ChangeYMD.Text, enuChangeYMD.ChangeYYYYMMDD)


        ' Selects this dealer's non-spot contracts for the product whose client is not deleted and
        ' which are still running. A running contract has an end date after the change date, or an
        ' end date of 0 or null. An end date equal to intNowYMD is excluded because the comparison
        ' is strict.
        strSql = " SELECT TblContract.* FROM TblContract "
        strSql &= " INNER JOIN TblClient ON (TblContract.HanbaitenID = TblClient.HanbaitenID) AND (TblContract.ClientID = TblClient.ClientID) "

        strSql &= " WHERE TblContract.HanbaitenID = " & gintHanbaitenId
        strSql &= " AND TblClient.DEL_FLG = 0 "
        strSql &= " AND SpotFlg = '0' "

        strSql &= " AND TblContract.Syo_ID = " & intSyohinID
        strSql &= " AND ("
        strSql &= " TblContract.DeliveryEndYMD > " & intNowYMD & " OR "
        strSql &= " TblContract.DeliveryEndYMD = 0 OR TblContract.DeliveryEndYMD Is Null"
        strSql &= ") "

        ' Rows are ordered by client and contract. PF_MakeNohinSeikyuCalc runs once per contract
        ' row, so a client with several matching contracts is recalculated once for each.
        strSql &= " ORDER BY TblContract.ClientID, ContractID "

        Try
            'DBオープン
            If Not DB.GF_DBOpen Then Throw New Exception

            'SELECT実行
            If Not DB.GF_DBReader(strSql, DR, CType(-1, CommandBehavior)) Then Throw New Exception


            '取得できた場合（ゼロあるいは１の場合)
            If DR.HasRows Then

                ' Marks that rows were found, so the Catch block shows its message only when
                ' processing a row failed. It then names the client from the row DR is on.
                blnCan = True

                ' Loops while DR.Read returns True.
                Do Until DR.Read <> True
                    '初期設定
                    '契約単価(基準日時点)を取得

                    '消費税対応の為Windows版修正　2013/08/02
                    If gstrVersionSeries = "1.6" Then
                        ' The starting point is the contract price as of the base day intInputYMD,
                        ' not its current price.
                        intOldPrice = PF_GetBaseDayPrice(DR("ClientID"), DR("ContractID"), DR("ShopID"))
                    Else
                        intOldPrice = PF_GetBaseDayPrice(DR("ClientID"), DR("ContractID"))
                    End If


                    ' With a limit, blnCheck True treats the limit as a ceiling and False as a
                    ' floor. Ceiling example: old 100, adjust 30, limit 120 gives 130 > 120, so
                    ' the price becomes 120; an old price of 120 is skipped. Floor example: old
                    ' 100, adjust -30, limit 80 gives 70 < 80, so the price becomes 80; an old
                    ' price of 80 is skipped. From here intOldPrice holds the new price.
                    If intLimitGaku <> 0 Then
                        If blnCheck = True Then
                            '履歴が残るデータがあった場合は、Greatest,Least関数は社内基幹的にNGなので値を再設定する
                            If intOldPrice >= intLimitGaku Then
                                ' A skipped contract gets no history row, no TblNohin update and
                                ' no billing recalculation.
                                Continue Do
                            ElseIf CInt(intOldPrice + intAdjustGaku) > intLimitGaku Then
                                intOldPrice = intLimitGaku
                            Else
                                intOldPrice += intAdjustGaku
                            End If
                        Else
                            '履歴が残るデータがあった場合は、Greatest,Least関数は社内基幹的にNGなので値を再設定する
                            If intOldPrice <= intLimitGaku Then
                                Continue Do
                            ElseIf CInt(intOldPrice + intAdjustGaku) < intLimitGaku Then
                                intOldPrice = intLimitGaku
                            Else
                                intOldPrice += intAdjustGaku
                            End If
                        End If
                    Else
                        ' A limit of 0 means no bound is applied, so the price is simply base
                        ' price plus adjustment.
                        intOldPrice += intAdjustGaku
                    End If


                    '消費税対応の為Windows版修正　2013/08/02
                    If gstrVersionSeries = "1.6" Then
                        '価格変更があった場合は履歴を抜いておく
                        If Not PF_MakePriceChangeRireki(DR("ClientID"), DR("ContractID"), intOldPrice, DR("ShopID")) Then Throw New Exception
                        ' TblNohin is repriced from intNowYMD onward, while the contract start
                        ' date written to TblContract is derived separately inside
                        ' PF_MakePriceChangeRireki.
                        If Not PF_ChangePrice_Nohin(DR("ClientID"), DR("ContractID"), intOldPrice, intNowYMD, DR("ShopID")) Then Throw New Exception
                        '請求に反映
                        If Not PF_MakeNohinSeikyuCalc(DR("ClientID"), DR("ShopID")) Then Throw New Exception
                    Else
                        '価格変更があった場合は履歴を抜いておく
                        If Not PF_MakePriceChangeRireki(DR("ClientID"), DR("ContractID"), intOldPrice) Then Throw New Exception
                        ' Any step returning False throws and ends the loop. Contracts already
                        ' processed are not revisited.
                        If Not PF_ChangePrice_Nohin(DR("ClientID"), DR("ContractID"), intOldPrice, intNowYMD) Then Throw New Exception
                        '請求に反映
                        If Not PF_MakeNohinSeikyuCalc(DR("ClientID"), 1) Then Throw New Exception
                    End If


                Loop

                ' Set whenever rows were found and the loop finished, even if the limit caused
                ' every row to be skipped.
                blnChangeFlg = True

            Else
                'なにもしない
            End If

            ' Also True when no contract matched; in that case blnChangeFlg is left untouched.
            blnResult = True
        Catch ex As Exception

            ' Looks up the client (from the current DR row) and the product to build the error
            ' message. If either lookup fails, it returns False without a message; the Finally
            ' block still runs before the Return.
            If blnCan = True Then
                '■□■□■□■□db クライアント名 ■□■□■□■□
                Dim strClientCode As String = ""
                Dim strClientName As String = ""
                If GF_GetClientInfo(DR("ClientID"), strClientCode, strClientName) = False Then
                    blnResult = False
                    Return blnResult
                End If

                Dim strSyohinCode As String = ""
                Dim strSyohinName As String = ""
                Dim strSyohinTaniName As String = ""
                '商品取得
                If PF_GetSyohinInfo(intSyohinID, strSyohinCode, strSyohinName, strSyohinTaniName) = False Then
                    blnResult = False
                    Return blnResult
                End If


                GS_OkOnlyCriticalMSG("顧客：" & strClientCode & " " & strClientName & vbCrLf &
                "商品：" & strSyohinCode & " " & strSyohinName & " " & strSyohinTaniName & vbCrLf &
                "処理中にエラーが発生しました。" & vbCrLf &
                "申し訳ありませんが画面はそのままで（株）サンプルシステムまでご連絡ください。")
            End If

            ' Reached after the message, or directly when the failure happened before any row was
            ' found.
            blnResult = False

        Finally
            ' The reader is closed before the connection, on every exit path.
            Call DB.GS_DRClose(DR)
            Call DB.GS_DBClose()
        End Try

        PF_ChangePrice_Main = blnResult

    End Function

    ''' <summary>
    ''' Returns the contract price as it stood on the form-level base day intInputYMD. It fills only
    ''' the key fields and lets PF_GetSelectDay_ContractInfo supply the rest of ConInfo. ShopID
    ''' defaults to 1 for callers outside series "1.6".
    ''' </summary>
    Private Function PF_GetBaseDayPrice(ByVal intClientID As Integer, ByVal intContractID As Integer, Optional ByVal intShopID As Integer = 1) As Integer
        Dim ConInfo As ContractInfo = Nothing

        ConInfo.intClientID = intClientID
        ConInfo.intContractID = intContractID
        ConInfo.intShopID = intShopID
        '00定期契約基準日対応００２
        Call PF_GetSelectDay_ContractInfo(intInputYMD, ConInfo)
        PF_GetBaseDayPrice = ConInfo.intPrice
    End Function

#End Region

    ''' <summary>
    ''' 契約履歴　契約単価変更をして、その旨を履歴に記載する(消費税対応外修正バージョン)
    ''' </summary>
    Private Function PF_MakePriceChangeRireki(ByVal intClientID As Integer, ByVal intContractID As Integer, ByVal intNewPrice As Integer, Optional ByVal intShopID As Integer = 1) As Boolean

        ' 初期設定
        Dim ConInfo As ContractInfo = Nothing
        Dim DC As clsDaityoContractRireki
        Dim DB As clsDB = Nothing
        Dim DR As OdbcDataReader = Nothing

        Dim intResult As Integer = 0

        Dim blnResult As Boolean
        Dim strColumn As String = ""
        Dim strColumn2 As String = ""
        Dim strSql As String = ""
        Dim intStartDate As Integer

        blnResult = False
        strColumn = ""
        strColumn2 = ""
        strSql = ""

        '変更前価格の送り先とルートを取得_商品履歴から
        DB = New clsDB
        DR = Nothing
        ' Loads the client's contract data for the shop and positions it on this contract, so
        ' GF_GetRirekiStartDay can report the start day relevant to the base day.
        DC = New clsDaityoContractRireki
        DC.GS_GetContractDailyData(intClientID, intShopID, Date.MinValue)

        DC.GS_SetRirekiInx(intContractID)

        ' The new start date is the later of that history start day and intInputYMD. If the
        ' history start day is after the base day it wins; otherwise the base day is used.
        If DC.GF_GetRirekiStartDay(intInputYMD, 0) > intInputYMD Then
            intStartDate = DC.GF_GetRirekiStartDay(intInputYMD, 0)
        Else
            intStartDate = intInputYMD
        End If


        ConInfo.intClientID = intClientID
        ConInfo.intContractID = intContractID
        ConInfo.intShopID = intShopID


        '00単価変更前00_の最新の商品IDを取得（00商品洗い替え普通00）
        Call PF_GetCurrent_ContractInfo(ConInfo)

        Try
            '消費税対応の為Windows版修正　2013/08/02
            'SQL文 契約マスタ表更新
            strSql = "UPDATE TblContract SET "
            strSql += " Price = " & intNewPrice & ", "
            strSql += " DeliveryStartYMD = " & intStartDate & ", "
            strSql += " MODDATE = " & GF_Change_SQL_DATE(True)
            strSql += " WHERE HanbaitenID = " & gintHanbaitenId
            strSql += " AND ClientID = " & intClientID
            strSql += " AND ContractID = " & intContractID
            'DBオープン
            If Not DB.GF_DBOpen Then Throw New Exception

            'UPDATT実行
            If Not DB.GF_DBExecute(strSql, False) Then Throw New Exception

            '切断
            DB.GS_DBClose()


            '----------------------------------
            '履歴追加
            '----------------------------------
            '初期設定
            strColumn = ""
            strColumn2 = ""
            strSql = ""
            strColumn = "ClientID, "
            strColumn2 = intClientID & ", "
            strColumn += "ContractID, "
            strColumn2 &= intContractID & ", "
            strColumn += "HanbaitenID, "
            strColumn2 &= gintHanbaitenId & ", "
            strColumn += "ChangeDate, "
            strColumn2 &= Format(Now(), "yyyyMMdd") & ", "
            strColumn += "RirekiID, "
            ' The history number is per contract under the dealer; -1 aborts after the TblContract
            ' UPDATE has already executed.
            intResult = PF_GetContractRirekiID(intContractID)
            If intResult = -1 Then Throw New Exception
            strColumn2 &= intResult & ", "
            strColumn += "AddNewFlg, "
            strColumn2 &= "1, " '新しいレコードであるというフラグ-1-を設定
            strColumn += "ActionID, "
            strColumn2 &= "6, "

            strColumn += "PSyohinID, "
            strColumn2 &= ConInfo.intSyohinID & ", "
            strColumn += "PSyohinRecordID, "
            strColumn2 &= ConInfo.intSyohinRecordID & ", "
            strColumn += "PDeliveryCourseKBN, "
            strColumn2 &= "0, "
            strColumn += "PDeliveryTypeID, "
            strColumn2 &= ConInfo.intDeliveryTypeID & ", "
            strColumn += "PDeliveryTypeData, "
            strColumn2 &= "'" & Replace(ConInfo.strDeliveryTypeData, "'", "''") & "', "
            strColumn += "PHoliDayDeliveryTypeID, "
            strColumn2 &= ConInfo.intHolidayDeliveryTypeID & ", "
            strColumn += "PMon, "
            strColumn2 &= ConInfo.intMon & ", "
            strColumn += "PTue, "
            strColumn2 &= ConInfo.intTue & ", "
            strColumn += "PWed, "
            strColumn2 &= ConInfo.intWed & ", "
            strColumn += "PThu, "
            strColumn2 &= ConInfo.intThu & ", "
            strColumn += "PFri, "
            strColumn2 &= ConInfo.intFri & ", "
            strColumn += "PSat, "
            strColumn2 &= ConInfo.intSat & ", "
            strColumn += "PSun, "
            strColumn2 &= ConInfo.intSun & ", "

            '消費税対応の為Windows版修正　2013/08/02
            strColumn += "PPrice, "
            strColumn2 &= ConInfo.intPrice & ", "

            strColumn += "PDeliveryStartYMD, "
            strColumn2 &= ConInfo.intDeliveryStartYMD & ", "
            strColumn += "PDeliveryEndYMD, "
            strColumn2 &= ConInfo.intDeliveryEndYMD & ", "
            strColumn += "PDeliveryStopStartYMD, "
            strColumn2 &= ConInfo.intDeliveryStopStartYMD & ", "
            strColumn += "PDeliveryStopEndYMD, "
            strColumn2 &= ConInfo.intDeliveryStopEndYMD & ", "
            strColumn += "PEmp_ID, "
            strColumn2 &= ConInfo.intEmpID & ", "
            strColumn += "SyohinID, "
            strColumn2 &= ConInfo.intSyohinID & ", "
            strColumn += "SyohinRecordID, "
            strColumn2 &= ConInfo.intSyohinRecordID & ", "
            strColumn += "DeliveryCourseKBN, "
            strColumn2 &= "0, "
            strColumn += "DeliveryTypeID, "
            strColumn2 &= ConInfo.intDeliveryTypeID & ", "
            strColumn += "DeliveryTypeData, "
            strColumn2 &= "'" & Replace(ConInfo.strDeliveryTypeData, "'", "''") & "', "
            strColumn += "HoliDayDeliveryTypeID, "
            strColumn2 &= ConInfo.intHolidayDeliveryTypeID & ", "
            strColumn += "Mon, "
            strColumn2 &= ConInfo.intMon & ", "
            strColumn += "Tue, "
            strColumn2 &= ConInfo.intTue & ", "
            strColumn += "Wed, "
            strColumn2 &= ConInfo.intWed & ", "
            strColumn += "Thu, "
            strColumn2 &= ConInfo.intThu & ", "
            strColumn += "Fri, "
            strColumn2 &= ConInfo.intFri & ", "
            strColumn += "Sat, "
            strColumn2 &= ConInfo.intSat & ", "
            strColumn += "Sun, "
            strColumn2 &= ConInfo.intSun & ", "

            '消費税対応の為Windows版修正　2013/08/02
            strColumn += "Price, "
            ' The new-side price is the computed intNewPrice; PPrice above keeps the price ConInfo
            ' held before the update.
            strColumn2 &= intNewPrice & ", "

            strColumn += "DeliveryStartYMD, "
            strColumn2 &= intStartDate & ", "
            strColumn += "DeliveryEndYMD, "
            strColumn2 &= ConInfo.intDeliveryEndYMD & ", "
            strColumn += "DeliveryStopStartYMD, "
            strColumn2 &= "0, "


            strColumn += "DeliveryStopEndYMD, "
            strColumn2 &= "0, "
            strColumn += "Emp_ID, "
            strColumn2 &= ConInfo.intEmpID & ", "
            strColumn += "PCNAME, "
            strColumn2 &= "'" & Replace(gstrPCName, "'", "''") & "', "
            strColumn += "USERNAME, "
            strColumn2 &= "'" & Replace(gstrUserId, "'", "''") & "', "
            strColumn += "ADDDATE "
            strColumn2 += GF_Change_SQL_DATE(True) & " "

            '消費税対応の為Windows版修正　2013/08/02
            If gstrVersionSeries = "1.6" Then
                strColumn += ", ShopID"
                strColumn2 += ", " & intShopID
            End If

            ' The two lists are wrapped in a VALUES clause, so their lengths and order must match
            ' exactly.
            strSql = "INSERT INTO TblContractRireki (" & strColumn & ") VALUES (" & strColumn2 & ")"

            '------------
            'DBオープン
            If Not DB.GF_DBOpen Then Throw New Exception

            'UPDATT実行
            If Not DB.GF_DBExecute(strSql, False) Then Throw New Exception

            DB.GS_DBClose()
            '------------
            blnResult = True

        Catch ex As Exception
            ' Any failure, including the -1 history number, ends as False with no message;
            ' PF_ChangePrice_Main turns that False into an exception.
            blnResult = False

        Finally
            DB.GS_DBClose()
        End Try

        PF_MakePriceChangeRireki = blnResult

    End Function

    ''' <summary>
    ''' Returns the next free history number as the current maximum plus 1, scoped by dealer and
    ''' ContractID but not ClientID. For existing numbers 1 to 3 it returns 4. With no history yet,
    ''' MAX is null and it returns 1. It returns -1 on any failure.
    ''' </summary>
    Private Function PF_GetContractRirekiID(ByVal intContractID As Integer) As Integer

        ' 初期設定
        Dim DB As clsDB = Nothing
        Dim DR As OdbcDataReader = Nothing

        Dim strSql As String = ""


        DB = New clsDB
        DR = Nothing

        strSql = " SELECT Max(RirekiID) As MaxID FROM TblContractRireki "
        strSql = strSql & " WHERE HanbaitenID = " & gintHanbaitenId
        strSql = strSql & " AND ContractID = " & intContractID

        Try
            'DBオープン
            If Not DB.GF_DBOpen Then PF_GetContractRirekiID = -1 : Throw New Exception

            'SELECT実行
            If Not DB.GF_DBReader(strSql, DR, CType(-1, CommandBehavior)) Then PF_GetContractRirekiID = -1 : Throw New Exception

            '取得できた場合（ゼロあるいは１の場合)
            If Not DR.HasRows Then PF_GetContractRirekiID = -1 : Exit Function


            DR.Read()
            ' DR("MaxID") + 1 relies on late binding to add to the database value; the null check
            ' must come first.
            If IsDBNull(DR("MaxID")) Then PF_GetContractRirekiID = 1 Else PF_GetContractRirekiID = DR("MaxID") + 1

        Catch ex As Exception
            PF_GetContractRirekiID = -1

        Finally
            Call DB.GS_DRClose(DR)
            Call DB.GS_DBClose()
        End Try

    End Function

    ''' <summary>
    ''' 単価変更に伴う納品単価を更新する処理
    ''' </summary>
    Private Function PF_ChangePrice_Nohin(ByVal intClientID As Integer, ByVal intContractID As Integer, ByVal intNewPrice As Integer, ByVal intDeliveryStartYMD As Integer, Optional ByVal intShopID As Integer = 1) As Boolean
        Dim DB As clsDB = Nothing
        Dim blnResult As Boolean
        Dim strSql As String = ""

        DB = New clsDB
        blnResult = False
        'SQL文 納品テーブル更新

        strSql = " UPDATE TblNohin SET "
        ' Both the unit price and its P-prefixed counterpart receive the new price, so rows in
        ' range no longer keep the previous price in either column.
        strSql += " ItemUnit = " & intNewPrice & ", " '納品用に設定
        strSql += " PItemUnit = " & intNewPrice & ", " '納品用に設定
        strSql += " PCNAME = '" & Replace(gstrPCName, "'", "''") & "',"
        strSql += " USERNAME = '" & Replace(gstrUserId, "'", "''") & "',"
        strSql += " MODDATE = " & GF_Change_SQL_DATE(True)
        strSql += " WHERE HanbaitenID = " & gintHanbaitenId
        strSql += " AND ClientID = " & intClientID
        strSql += " AND ContractID = " & intContractID
        ' Every delivery row of the contract dated on or after the given day is repriced,
        ' including that day itself; earlier rows keep their prices.
        strSql += " AND Ymd >= " & intDeliveryStartYMD

        'UPDATT実行
        Try
            If Not DB.GF_DBOpen Then Throw New Exception
            If Not DB.GF_DBExecute(strSql, False) Then Throw New Exception
            blnResult = True
        Catch ex As Exception
            blnResult = False
        Finally
            ' The connection is closed whether or not the UPDATE succeeded; errors only surface as
            ' a False return.
            DB.GS_DBClose()
        End Try
        PF_ChangePrice_Nohin = blnResult
    End Function


End Class
