' Looks up which contract-history settings apply to a given day and works out per-day delivery
' counts for a contract's delivery pattern. The lookups each follow the same path: build a
' TblContractRireki query, open their own clsDB connection, and read the rows in RirekiID order,
' letting each later matching row overwrite the result. The day is compared as an integer against
' the row's DeliveryStartYMD, PDeliveryStartYMD and the stop columns. PF_ChkSelectDay_Stop reports
' whether a day falls in a stop gap and hands back a RirekiID through ByRef, which is the kind of
' value the other lookups take as their optional lower bound. The pattern helpers turn a date plus
' a WeekPattern into a count for that weekday, and PS_NohinDeleteFromDeliveryChange deletes the
' TblNohin rows for one day through a connection the caller owns.
Imports System.Data.Odbc

Partial Public Class clsDaityoLower

    '未使用関数
#Region "PF_GetSelectDayItemCnt :指定日に対応した数量を返す"
    '------------------------------------------------------------------------------------------------
    ' 機能      :指定日に対応した数量を返す
    '
    ' 機能説明  :
    '
    ' 返り値    :個数データ
    '
    ' 備考      :
    '------------------------------------------------------------------------------------------------
    Private Function PF_GetSelectDayItemCnt(ByVal intItemCnt As Integer, ByVal intContractID As Integer, ByVal intSelectDay As Integer, ByVal intWeek As Integer, ByVal intShopID As Integer, Optional ByVal intRirekiID As Integer = 0) As Integer

        ' Each lookup opens its own clsDB connection here and closes it on every exit path, so
        ' callers need no open connection.
        Dim clsDBInfo As New clsDB
        Dim WR_ContractRireki As OdbcDataReader = Nothing

        Dim intReturn As Integer = 0                       '戻り値

        ' The passed-in count is the default and is returned unchanged when no history row covers
        ' the day. A failed open or read returns 0 instead, so callers cannot tell a failure from
        ' a zero count.
        intReturn = intItemCnt

        Dim strSqlBuf As String

        '契約履歴の取得
        strSqlBuf = " SELECT "
        ' The P-prefixed weekday columns are used for days before the row's DeliveryStartYMD, and
        ' the plain columns for days on or after it.
        strSqlBuf = strSqlBuf & " TblContractRireki.PMon, "
        strSqlBuf = strSqlBuf & " TblContractRireki.PTue, "
        strSqlBuf = strSqlBuf & " TblContractRireki.PWed, "
        strSqlBuf = strSqlBuf & " TblContractRireki.PThu, "
        strSqlBuf = strSqlBuf & " TblContractRireki.PFri, "
        strSqlBuf = strSqlBuf & " TblContractRireki.PSat, "
        strSqlBuf = strSqlBuf & " TblContractRireki.PSun, "
        strSqlBuf = strSqlBuf & " TblContractRireki.Mon, "
        strSqlBuf = strSqlBuf & " TblContractRireki.Tue, "
        strSqlBuf = strSqlBuf & " TblContractRireki.Wed, "
        strSqlBuf = strSqlBuf & " TblContractRireki.Thu, "
        strSqlBuf = strSqlBuf & " TblContractRireki.Fri, "
        strSqlBuf = strSqlBuf & " TblContractRireki.Sat, "
        strSqlBuf = strSqlBuf & " TblContractRireki.Sun, "
        strSqlBuf = strSqlBuf & " TblContractRireki.PDeliveryStartYMD, "
        strSqlBuf = strSqlBuf & " TblContractRireki.DeliveryStartYMD "
        strSqlBuf = strSqlBuf & " FROM TblContractRireki "
        ' Every filter value is an integer concatenated straight into the SQL text.
        strSqlBuf = strSqlBuf & " WHERE TblContractRireki.ContractID = " & intContractID & " "
        ' Only two kinds of row are read: rows with AddNewFlg 1 and the CON_MNU_MULTIPLY_ITEM
        ' action, and rows with AddNewFlg 0 and the CON_MNU_ADD_ITEM action.
        strSqlBuf = strSqlBuf & " AND ((TblContractRireki.AddNewFlg = 1 "
        strSqlBuf = strSqlBuf & " AND TblContractRireki.ActionID = " & CON_MNU_MULTIPLY_ITEM & ") "
        strSqlBuf = strSqlBuf & " OR (TblContractRireki.AddNewFlg = 0 "
        strSqlBuf = strSqlBuf & " AND TblContractRireki.ActionID = " & CON_MNU_ADD_ITEM & ")) "
        ' Only rows after intRirekiID are considered, so a caller can skip history up to a known
        ' row. With the default of 0, the bound is RirekiID > 0.
        strSqlBuf = strSqlBuf & " AND TblContractRireki.RirekiID > " & intRirekiID
        ' The shop filter is added only when gstrVersionSeries is "1.6". If g_MltiBasedFlg is set,
        ' the caller's shop is used; otherwise shop 1 is used. Other version series apply no shop
        ' filter.
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSqlBuf = strSqlBuf & " AND TblContractRireki.ShopID = " & intShopID
            Else
                strSqlBuf = strSqlBuf & " AND TblContractRireki.ShopID = 1"
            End If
        End If
        strSqlBuf = strSqlBuf & " AND TblContractRireki.HanbaitenID = " & gintHanbaitenId
        ' The ascending RirekiID order matters because the loop keeps the value from the last
        ' matching row, so the newest applicable change wins.
        strSqlBuf = strSqlBuf & " ORDER BY TblContractRireki.RirekiID "

        'DBオープン
        If clsDBInfo.GF_DBOpen = False Then
            clsDBInfo.GS_DBClose()
            ' GS_DBClose is called even on a failed open, so clsDB must tolerate closing a
            ' connection that never opened.
            Return 0
        End If

        'レコードセット取得

        If clsDBInfo.GF_DBReader(strSqlBuf, WR_ContractRireki, CType(-1, CommandBehavior)) = False Then
            clsDBInfo.GS_DRClose(WR_ContractRireki)
            clsDBInfo.GS_DBClose()
            Return 0
        End If

        'レコードセットへ
        If WR_ContractRireki.HasRows Then
            ' No row stops the loop early. Each row that covers the day overwrites intReturn, and
            ' rows that do not cover it leave the previous value in place.
            Do While WR_ContractRireki.Read = True

                ' If the P start is later than the new start, every day before DeliveryStartYMD
                ' takes the P value and every later day takes the plain value. For example, with P
                ' start 30, start 20 and day 15, the P column is read. With day 25, the plain
                ' column is read.
                If WR_ContractRireki("PDeliveryStartYMD") > WR_ContractRireki("DeliveryStartYMD") Then
                    If intSelectDay < WR_ContractRireki("DeliveryStartYMD") Then
                        ' intWeek is 0 for Monday through 6 for Sunday. Any other value leaves
                        ' intReturn as it was.
                        Select Case intWeek
                            Case 0
                                intReturn = WR_ContractRireki("PMon")
                            Case 1
                                intReturn = WR_ContractRireki("PTue")
                            Case 2
                                intReturn = WR_ContractRireki("PWed")
                            Case 3
                                intReturn = WR_ContractRireki("PThu")
                            Case 4
                                intReturn = WR_ContractRireki("PFri")
                            Case 5
                                intReturn = WR_ContractRireki("PSat")
                            Case 6
                                intReturn = WR_ContractRireki("PSun")
                        End Select
                    ElseIf WR_ContractRireki("DeliveryStartYMD") <= intSelectDay Then
                        Select Case intWeek
                            Case 0
                                intReturn = WR_ContractRireki("Mon")
                            Case 1
                                intReturn = WR_ContractRireki("Tue")
                            Case 2
                                intReturn = WR_ContractRireki("Wed")
                            Case 3
                                intReturn = WR_ContractRireki("Thu")
                            Case 4
                                intReturn = WR_ContractRireki("Fri")
                            Case 5
                                intReturn = WR_ContractRireki("Sat")
                            Case 6
                                intReturn = WR_ContractRireki("Sun")
                        End Select
                    End If
                Else

                    ' For the usual order (P start ≤ start), a day in [P start, start) gets the P
                    ' value and a day on or after both starts gets the plain value. Example: P
                    ' start 10, start 20. Day 15 reads PMon-style columns, day 25 reads Mon-style
                    ' columns, and day 5 matches neither, keeping the earlier result.
                    If WR_ContractRireki("PDeliveryStartYMD") <= intSelectDay And intSelectDay < WR_ContractRireki("DeliveryStartYMD") Then
                        Select Case intWeek
                            Case 0
                                intReturn = WR_ContractRireki("PMon")
                            Case 1
                                intReturn = WR_ContractRireki("PTue")
                            Case 2
                                intReturn = WR_ContractRireki("PWed")
                            Case 3
                                intReturn = WR_ContractRireki("PThu")
                            Case 4
                                intReturn = WR_ContractRireki("PFri")
                            Case 5
                                intReturn = WR_ContractRireki("PSat")
                            Case 6
                                intReturn = WR_ContractRireki("PSun")
                        End Select
                    ElseIf WR_ContractRireki("PDeliveryStartYMD") <= intSelectDay And WR_ContractRireki("DeliveryStartYMD") <= intSelectDay Then
                        Select Case intWeek
                            Case 0
                                intReturn = WR_ContractRireki("Mon")
                            Case 1
                                intReturn = WR_ContractRireki("Tue")
                            Case 2
                                intReturn = WR_ContractRireki("Wed")
                            Case 3
                                intReturn = WR_ContractRireki("Thu")
                            Case 4
                                intReturn = WR_ContractRireki("Fri")
                            Case 5
                                intReturn = WR_ContractRireki("Sat")
                            Case 6
                                intReturn = WR_ContractRireki("Sun")
                        End Select
                    End If
                End If
            Loop

        End If

        'レコードセットクローズ
        clsDBInfo.GS_DRClose(WR_ContractRireki)
        clsDBInfo.GS_DBClose()

        Return intReturn

    End Function
#End Region

#Region "PF_GetSelectDeliveryType    :指定日に対応した配送区分を返す"
    '------------------------------------------------------------------------------------------------
    ' 機能      :指定日に対応した配送区分を返す
    '
    ' 機能説明  :
    '
    ' 返り値    :配送区分データ
    '
    ' 備考      :
    '------------------------------------------------------------------------------------------------
    Private Function PF_GetSelectDeliveryType(ByVal intTypeID As Integer, ByVal intTypeData As Integer, ByVal intContractID As Integer, _
                                              ByVal intSelectDay As Integer, ByVal blnChk As Boolean, ByVal intShopID As Integer, Optional ByVal intRirekiID As Integer = 0) As Integer

        Dim clsDBInfo As New clsDB
        Dim WR_ContractRireki As OdbcDataReader = Nothing

        Dim intReturn As Integer = 0                       '戻り値

        ' blnChk picks which value is looked up: True means the type ID columns, False means the
        ' type data columns. The same choice sets the default returned when no row matches.
        If blnChk = True Then
            intReturn = intTypeID
        Else
            intReturn = intTypeData
        End If

        Dim strSqlBuf As String = ""

        '契約履歴の取得
        strSqlBuf = " SELECT "
        strSqlBuf = strSqlBuf & " TblContractRireki.PDeliveryTypeID, "
        strSqlBuf = strSqlBuf & " TblContractRireki.PDeliveryTypeData, "
        strSqlBuf = strSqlBuf & " TblContractRireki.DeliveryTypeID, "
        strSqlBuf = strSqlBuf & " TblContractRireki.DeliveryTypeData, "
        strSqlBuf = strSqlBuf & " TblContractRireki.PDeliveryStartYMD, "
        strSqlBuf = strSqlBuf & " TblContractRireki.DeliveryStartYMD "
        strSqlBuf = strSqlBuf & " FROM TblContractRireki "
        strSqlBuf = strSqlBuf & " WHERE TblContractRireki.ContractID = " & intContractID & " "
        ' Unlike the count lookup, CON_MNU_MULTIPLY_ITEM rows are taken whatever their AddNewFlg.
        ' The CON_MNU_ADD_ITEM rows still need AddNewFlg 0.
        strSqlBuf = strSqlBuf & " AND ((TblContractRireki.ActionID = " & CON_MNU_MULTIPLY_ITEM & ") "
        strSqlBuf = strSqlBuf & " OR (TblContractRireki.AddNewFlg = 0 "
        strSqlBuf = strSqlBuf & " AND TblContractRireki.ActionID = " & CON_MNU_ADD_ITEM & ")) "
        strSqlBuf = strSqlBuf & " AND TblContractRireki.RirekiID > " & intRirekiID
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSqlBuf = strSqlBuf & " AND TblContractRireki.ShopID = " & intShopID
            Else
                strSqlBuf = strSqlBuf & " AND TblContractRireki.ShopID = 1"
            End If
        End If
        strSqlBuf = strSqlBuf & " AND TblContractRireki.HanbaitenID = " & gintHanbaitenId
        strSqlBuf = strSqlBuf & " ORDER BY TblContractRireki.RirekiID "

        'DBオープン
        If clsDBInfo.GF_DBOpen = False Then
            clsDBInfo.GS_DBClose()
            ' Failure returns 0 rather than the default ID or data passed in.
            Return 0
        End If

        'レコードセット取得
        If clsDBInfo.GF_DBReader(strSqlBuf, WR_ContractRireki, CType(-1, CommandBehavior)) = False Then
            clsDBInfo.GS_DRClose(WR_ContractRireki)
            clsDBInfo.GS_DBClose()
            Return 0
        End If

        'レコードセットへ
        If WR_ContractRireki.HasRows Then
            Do While WR_ContractRireki.Read = True

                ' The date rules are the same as in PF_GetSelectDayItemCnt. Each branch only
                ' chooses between the P-prefixed and plain delivery type columns, with blnChk
                ' deciding ID or data.
                If WR_ContractRireki("PDeliveryStartYMD") > WR_ContractRireki("DeliveryStartYMD") Then
                    If intSelectDay < WR_ContractRireki("DeliveryStartYMD") Then
                        If blnChk = True Then
                            intReturn = WR_ContractRireki("PDeliveryTypeID")
                        Else
                            intReturn = WR_ContractRireki("PDeliveryTypeData")
                        End If
                    ElseIf WR_ContractRireki("DeliveryStartYMD") <= intSelectDay Then
                        If blnChk = True Then
                            intReturn = WR_ContractRireki("DeliveryTypeID")
                        Else
                            intReturn = WR_ContractRireki("DeliveryTypeData")
                        End If
                    End If
                Else
                    If WR_ContractRireki("PDeliveryStartYMD") <= intSelectDay And intSelectDay < WR_ContractRireki("DeliveryStartYMD") Then
                        If blnChk = True Then
                            intReturn = WR_ContractRireki("PDeliveryTypeID")
                        Else
                            intReturn = WR_ContractRireki("PDeliveryTypeData")
                        End If
                    ElseIf WR_ContractRireki("PDeliveryStartYMD") <= intSelectDay And WR_ContractRireki("DeliveryStartYMD") <= intSelectDay Then
                        If blnChk = True Then
                            intReturn = WR_ContractRireki("DeliveryTypeID")
                        Else
                            intReturn = WR_ContractRireki("DeliveryTypeData")
                        End If
                    End If
                End If
            Loop
        End If

        'レコードセットクローズ
        clsDBInfo.GS_DRClose(WR_ContractRireki)
        clsDBInfo.GS_DBClose()

        Return intReturn

    End Function
#End Region

#Region "PF_GetSelectHolidayType :指定日に対応した休配処理区分を返す"
    '------------------------------------------------------------------------------------------------
    ' 機能      :指定日に対応した休配処理区分を返す
    '
    ' 機能説明  :
    '
    ' 返り値    :休配処理区分データ
    '
    ' 備考      :
    '------------------------------------------------------------------------------------------------
    Private Function PF_GetSelectHolidayType(ByVal intTypeID As Integer, ByVal intContractID As Integer, _
                                              ByVal intSelectDay As Integer, ByVal intShopID As Integer, Optional ByVal intRirekiID As Integer = 0) As Integer

        Dim clsDBInfo As New clsDB
        Dim WR_ContractRireki As OdbcDataReader = Nothing

        Dim intReturn As Integer = 0                       '戻り値

        ' The passed-in holiday type is kept when no row covers the day. Failure paths return 0.
        intReturn = intTypeID

        Dim strSqlBuf As String = ""

        '契約履歴の取得
        strSqlBuf = " SELECT "
        strSqlBuf = strSqlBuf & " TblContractRireki.PHoliDayDeliveryTypeID, "
        strSqlBuf = strSqlBuf & " TblContractRireki.HoliDayDeliveryTypeID, "
        strSqlBuf = strSqlBuf & " TblContractRireki.PDeliveryStartYMD, "
        strSqlBuf = strSqlBuf & " TblContractRireki.DeliveryStartYMD "
        strSqlBuf = strSqlBuf & " FROM TblContractRireki "
        strSqlBuf = strSqlBuf & " WHERE TblContractRireki.ContractID = " & intContractID & " "
        ' CON_MNU_CHANGE_HOLIDAY rows are taken with any AddNewFlg. CON_MNU_ADD_ITEM rows need
        ' AddNewFlg 0, as in the other lookups.
        strSqlBuf = strSqlBuf & " AND ((TblContractRireki.ActionID = " & CON_MNU_CHANGE_HOLIDAY & ") "
        strSqlBuf = strSqlBuf & " OR (TblContractRireki.AddNewFlg = 0 "
        strSqlBuf = strSqlBuf & " AND TblContractRireki.ActionID = " & CON_MNU_ADD_ITEM & ")) "
        strSqlBuf = strSqlBuf & " AND TblContractRireki.RirekiID > " & intRirekiID
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSqlBuf = strSqlBuf & " AND TblContractRireki.ShopID = " & intShopID
            Else
                strSqlBuf = strSqlBuf & " AND TblContractRireki.ShopID = 1"
            End If
        End If
        strSqlBuf = strSqlBuf & " AND TblContractRireki.HanbaitenID = " & gintHanbaitenId
        strSqlBuf = strSqlBuf & " ORDER BY TblContractRireki.RirekiID "

        'DBオープン
        If clsDBInfo.GF_DBOpen = False Then
            clsDBInfo.GS_DBClose()
            Return 0
        End If

        'レコードセット取得
        If clsDBInfo.GF_DBReader(strSqlBuf, WR_ContractRireki, CType(-1, CommandBehavior)) = False Then
            clsDBInfo.GS_DRClose(WR_ContractRireki)
            clsDBInfo.GS_DBClose()
            Return 0
        End If

        'レコードセットへ
        If WR_ContractRireki.HasRows Then
            Do While WR_ContractRireki.Read = True

                ' The date rules match the count and delivery type lookups, choosing between
                ' PHoliDayDeliveryTypeID and HoliDayDeliveryTypeID. A day before both starts
                ' leaves the value unchanged.
                If WR_ContractRireki("PDeliveryStartYMD") > WR_ContractRireki("DeliveryStartYMD") Then
                    If intSelectDay < WR_ContractRireki("DeliveryStartYMD") Then
                        intReturn = WR_ContractRireki("PHoliDayDeliveryTypeID")
                    ElseIf WR_ContractRireki("DeliveryStartYMD") <= intSelectDay Then
                        intReturn = WR_ContractRireki("HoliDayDeliveryTypeID")
                    End If
                Else
                    If WR_ContractRireki("PDeliveryStartYMD") <= intSelectDay And intSelectDay < WR_ContractRireki("DeliveryStartYMD") Then
                        intReturn = WR_ContractRireki("PHoliDayDeliveryTypeID")

                    ElseIf WR_ContractRireki("PDeliveryStartYMD") <= intSelectDay And WR_ContractRireki("DeliveryStartYMD") <= intSelectDay Then
                        intReturn = WR_ContractRireki("HoliDayDeliveryTypeID")
                    End If

                End If
            Loop
        End If

        'レコードセットクローズ
        clsDBInfo.GS_DRClose(WR_ContractRireki)
        clsDBInfo.GS_DBClose()

        Return intReturn

    End Function
#End Region

#Region "PF_GetSelectRestDate"
    '------------------------------------------------------------------------------------------------
    ' 機能      :お休み期間の開始日と期間を返す
    '
    ' 機能説明  :
    '
    ' 返り値    :設定年月日
    '
    ' 備考      :
    '------------------------------------------------------------------------------------------------
    Private Function PF_GetSelectRestDate(ByVal intRestStart As Integer, ByVal intRestEnd As Integer, ByVal intContractID As Integer, _
                                          ByVal intSelectDay As Integer, ByVal blnChk As Boolean, ByVal intShopID As Integer, Optional ByVal intRirekiID As Integer = 0) As Integer

        Dim clsDBInfo As New clsDB
        Dim WR_ContractRireki As OdbcDataReader = Nothing

        Dim intReturn As Integer = 0                       '戻り値

        ' blnChk True asks for the rest period's start and False for its end. The matching
        ' passed-in value is the default when no rest row covers the day.
        If blnChk = True Then
            intReturn = intRestStart
        Else
            intReturn = intRestEnd
        End If

        Dim strSqlBuf As String = ""

        '契約履歴の取得
        strSqlBuf = " SELECT "
        strSqlBuf = strSqlBuf & " TblContractRireki.PDeliveryStopStartYMD, "
        strSqlBuf = strSqlBuf & " TblContractRireki.PDeliveryStopEndYMD, "
        strSqlBuf = strSqlBuf & " TblContractRireki.DeliveryStopStartYMD, "
        strSqlBuf = strSqlBuf & " TblContractRireki.DeliveryStopEndYMD, "
        strSqlBuf = strSqlBuf & " TblContractRireki.PDeliveryStartYMD, "
        strSqlBuf = strSqlBuf & " TblContractRireki.DeliveryStartYMD "
        strSqlBuf = strSqlBuf & " FROM TblContractRireki "
        strSqlBuf = strSqlBuf & " WHERE TblContractRireki.ContractID = " & intContractID
        ' Only CON_MNU_REST_DELIVERY rows are read here. AddNewFlg is not checked.
        strSqlBuf = strSqlBuf & " AND (TblContractRireki.ActionID = " & CON_MNU_REST_DELIVERY & ") "
        strSqlBuf = strSqlBuf & " AND TblContractRireki.RirekiID > " & intRirekiID
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSqlBuf = strSqlBuf & " AND TblContractRireki.ShopID = " & intShopID
            Else
                strSqlBuf = strSqlBuf & " AND TblContractRireki.ShopID = 1"
            End If
        End If

        strSqlBuf = strSqlBuf & " AND TblContractRireki.HanbaitenID = " & gintHanbaitenId
        strSqlBuf = strSqlBuf & " ORDER BY TblContractRireki.RirekiID "

        'DBオープン
        If clsDBInfo.GF_DBOpen = False Then
            clsDBInfo.GS_DBClose()
            Return 0
        End If

        'レコードセット取得
        If clsDBInfo.GF_DBReader(strSqlBuf, WR_ContractRireki, CType(-1, CommandBehavior)) = False Then
            clsDBInfo.GS_DRClose(WR_ContractRireki)
            clsDBInfo.GS_DBClose()
            Return 0
        End If

        'レコードセットへ
        If WR_ContractRireki.HasRows Then
            Do While WR_ContractRireki.Read = True

                ' The stop range is inclusive at both ends. For example, stop start 10 and stop
                ' end 14 cover days 10 through 14. When several rest rows cover the day, the one
                ' with the highest RirekiID supplies the result. The P-prefixed stop columns and
                ' the delivery start columns are not used in the decision.
                If WR_ContractRireki("DeliveryStopStartYMD") <= intSelectDay And WR_ContractRireki("DeliveryStopEndYMD") >= intSelectDay Then
                    If blnChk = True Then
                        intReturn = WR_ContractRireki("DeliveryStopStartYMD")
                    Else
                        intReturn = WR_ContractRireki("DeliveryStopEndYMD")
                    End If
                End If

            Loop
        End If

        'レコードセットクローズ
        clsDBInfo.GS_DRClose(WR_ContractRireki)
        clsDBInfo.GS_DBClose()

        Return intReturn

    End Function
#End Region
#Region "PF_ChkSelectDay_Stop    :配送停止日チェック用"
    '------------------------------------------------------------------------------------------------
    ' 機能      :配送停止日チェック用
    '
    ' 機能説明  :
    '
    ' 返り値    :True false
    '
    ' 備考      :
    '------------------------------------------------------------------------------------------------
    Private Function PF_ChkSelectDay_Stop(ByVal intContractID As Integer, ByVal intSelectDay As Integer, ByRef intRirekiID As Integer) As Boolean

        Dim clsDBInfo As New clsDB
        Dim WR_ContractRireki As OdbcDataReader = Nothing

        Dim strSqlBuf As String                      'SQLバッファ

        '契約履歴の取得
        strSqlBuf = " SELECT "
        ' Unlike the lookups above, this query has no shop, HanbaitenID or RirekiID filter. It
        ' reads every CON_MNU_MULTIPLY_ITEM row of the contract.
        strSqlBuf = strSqlBuf & " PDeliveryEndYMD, "
        strSqlBuf = strSqlBuf & " DeliveryStartYMD, "
        strSqlBuf = strSqlBuf & " RirekiID "
        strSqlBuf = strSqlBuf & " FROM TblContractRireki "
        strSqlBuf = strSqlBuf & " WHERE ContractID = " & intContractID
        strSqlBuf = strSqlBuf & " AND ActionID = " & CON_MNU_MULTIPLY_ITEM
        strSqlBuf = strSqlBuf & " ORDER BY RirekiID"

        'DBオープン
        If clsDBInfo.GF_DBOpen = False Then
            clsDBInfo.GS_DBClose()
            Return False
        End If

        'レコードセット取得
        If clsDBInfo.GF_DBReader(strSqlBuf, WR_ContractRireki, CType(-1, CommandBehavior)) = False Then
            clsDBInfo.GS_DRClose(WR_ContractRireki)
            clsDBInfo.GS_DBClose()
            Return False
        End If


        If WR_ContractRireki.HasRows Then
            ' A null or zero PDeliveryEndYMD skips the row, since GS_NullToIIf maps null to 0
            ' before the test. A row whose end is after the day is also skipped. Only rows whose
            ' end is on or before the day are considered further.
            Do While WR_ContractRireki.Read = True
                '手前での停止情報を持っていた場合
                If GS_NullToIIf(WR_ContractRireki("PDeliveryEndYMD"), 0) = 0 Then
                ElseIf WR_ContractRireki("PDeliveryEndYMD") > intSelectDay Then
                    '指定日より後で停止情報がある
                Else
                    ' intRirekiID is updated by ByRef for each qualifying row, so after the loop
                    ' it holds the highest such RirekiID. If no row qualifies, it keeps the value
                    ' the caller passed in.
                    intRirekiID = WR_ContractRireki("RirekiID")
                    ' A day on or after PDeliveryEndYMD but before the next DeliveryStartYMD is
                    ' inside a stop gap. For example, end 10 and start 15 make days 10 through 14
                    ' return False. The reader and connection are closed before the early return.
                    If WR_ContractRireki("PDeliveryEndYMD") <= intSelectDay And WR_ContractRireki("DeliveryStartYMD") > intSelectDay Then
                        clsDBInfo.GS_DRClose(WR_ContractRireki)
                        clsDBInfo.GS_DBClose()
                        Return False
                    End If
                End If
            Loop
        End If

        'レコードセットクローズ
        clsDBInfo.GS_DRClose(WR_ContractRireki)
        clsDBInfo.GS_DBClose()

        ' True means no stop gap covers the day. False is also returned when the database cannot
        ' be opened or read, so callers see a failure as a stopped day.
        Return True

    End Function
#End Region

#Region "PF_EveryWeekFromDeliveryChange「毎週契約に変更する」"
    '------------------------------------------------------------------------------------------------
    ' 機能      :「毎週契約に変更する」の処理
    ' 
    ' 機能説明  :「毎週契約に変更する」の情報より、入数の変更を戻す
    '
    ' 返り値    :入数
    '
    ' 備考      :
    '------------------------------------------------------------------------------------------------
    Private Function PF_EveryWeekFromDeliveryChange(ByVal dteNowDate As Date, _
                                                   ByVal clsContract As clsDaityoContract, _
                                                   ByVal TmpWeekPattern As WeekPattern) As Integer

        ' Weekday with Sunday as the first day returns 1 for Sunday through 7 for Saturday, which
        ' equals the FirstDayOfWeek enum values. Every result therefore hits one case and returns
        ' that weekday's count from TmpWeekPattern.
        Select Case Weekday(dteNowDate, FirstDayOfWeek.Sunday)
            Case FirstDayOfWeek.Monday : Return TmpWeekPattern.Mon   '月
            Case FirstDayOfWeek.Tuesday : Return TmpWeekPattern.Tue  '火
            Case FirstDayOfWeek.Wednesday : Return TmpWeekPattern.Wed  '水
            Case FirstDayOfWeek.Thursday : Return TmpWeekPattern.Thu  '木
            Case FirstDayOfWeek.Friday : Return TmpWeekPattern.Fri  '金
            Case FirstDayOfWeek.Saturday : Return TmpWeekPattern.Sat  '土
            Case FirstDayOfWeek.Sunday : Return TmpWeekPattern.Sun  '日
        End Select

    End Function
#End Region

#Region "PF_AnotherWeekFromDeliveryChange「隔週契約に変更する」の処理"
    '------------------------------------------------------------------------------------------------
    ' 機能      :「隔週契約に変更する」の処理
    ' 
    ' 機能説明  :「隔週契約に変更する」の情報より、入数の変更を取得する
    '
    ' 返り値    :入数
    '
    ' 備考      :
    '------------------------------------------------------------------------------------------------
    Private Function PF_AnotherWeekFromDeliveryChange(ByVal dteNowDate As Date, _
                                                      ByVal clsContract As clsDaityoContract, _
                                                      ByVal intAidaWeek As Integer, _
                                                      ByVal TmpWeekPattern As WeekPattern, _
                                                      ByVal clsContractRireki As clsDaityoContractRireki) As Integer

        ' The pattern start date comes from the contract history for the current date. It is
        ' converted to a Date below so that the days elapsed since the start can be counted.
        Dim intDeliPatternStartDay As Integer = clsContractRireki.GF_GetDeliPatternStartDay(GF_DateToInt(dteNowDate, enuChangeYMD.ChangeYYYYMMDD))  '配送開始年月日

        '差日数の算出
        Dim intDiffDay As Integer = DateDiff(DateInterval.Day, GF_IntToDate(intDeliPatternStartDay), dteNowDate)
        '週差の算出
        Dim intDiffWeek As Integer = intDiffDay Mod (7 + (7 * intAidaWeek))

        ' The cycle is 7 × (1 + intAidaWeek) days, and only the first 7 days of each cycle
        ' deliver. With intAidaWeek 1, the cycle is 14: day 3 and day 17 (17 Mod 14 = 3) return
        ' the weekday count, and day 10 returns 0. VB Mod keeps the sign of the dividend, so a
        ' date before the pattern start gives a negative remainder, which is below 7 and counts as
        ' a delivery week.
        If intDiffWeek < 7 Then
            'YesYes
            Select Case Weekday(dteNowDate, FirstDayOfWeek.Sunday)
                Case FirstDayOfWeek.Monday : Return TmpWeekPattern.Mon   '月
                Case FirstDayOfWeek.Tuesday : Return TmpWeekPattern.Tue  '火
                Case FirstDayOfWeek.Wednesday : Return TmpWeekPattern.Wed  '水
                Case FirstDayOfWeek.Thursday : Return TmpWeekPattern.Thu  '木
                Case FirstDayOfWeek.Friday : Return TmpWeekPattern.Fri  '金
                Case FirstDayOfWeek.Saturday : Return TmpWeekPattern.Sat  '土
                Case FirstDayOfWeek.Sunday : Return TmpWeekPattern.Sun  '日
                Case Else : Return 0
            End Select
        Else
            'NoNo
            Return 0
        End If

    End Function
#End Region

#Region "PF_ReservedWeekFromDeliveryChange「予約設定情報に変更する」の処理"
    '------------------------------------------------------------------------------------------------
    ' 機能      :「予約設定情報に変更する」の処理
    ' 
    ' 機能説明  :「予約設定情報に変更する」の情報より、入数の変更を取得する
    '
    ' 返り値    :入数
    '
    ' 備考      :
    '------------------------------------------------------------------------------------------------
    Private Function PF_ReservedWeekFromDeliveryChange(ByVal dteNowDate As Date, _
                                                       ByVal clsContract As clsDaityoContract, _
                                                       ByVal intPatternData As Integer, _
                                                       ByVal dteStartYMD As Date, _
                                                       ByVal TmpWeekPattern As WeekPattern) As Integer
        Dim intNowDay As Integer = 0
        Dim intDiffWeek As Integer = 0

        ' The day of the month is made zero-based so that days 1 to 7 fall into the first week of
        ' the month.
        intNowDay = DateAndTime.Day(dteNowDate)
        intNowDay -= 1

        ' The integer division gives the week-of-month ordinal. Days 1 to 7 give 1, days 8 to 14
        ' give 2, and days 29 to 31 give 5.
        intDiffWeek = (intNowDay \ 7) + 1
        ' InStr converts both integers to text and looks for the week digit among the pattern's
        ' digits. With intPatternData 13, day 16 gives week 3, which is found, so that weekday's
        ' count is returned. Day 10 gives week 2, which is not found, so 0 is returned.
        If InStr(intPatternData, intDiffWeek) > 0 Then
            '一致
            Select Case Weekday(dteNowDate, FirstDayOfWeek.Sunday)
                Case FirstDayOfWeek.Monday : Return TmpWeekPattern.Mon   '月
                Case FirstDayOfWeek.Tuesday : Return TmpWeekPattern.Tue  '火
                Case FirstDayOfWeek.Wednesday : Return TmpWeekPattern.Wed  '水
                Case FirstDayOfWeek.Thursday : Return TmpWeekPattern.Thu  '木
                Case FirstDayOfWeek.Friday : Return TmpWeekPattern.Fri  '金
                Case FirstDayOfWeek.Saturday : Return TmpWeekPattern.Sat  '土
                Case FirstDayOfWeek.Sunday : Return TmpWeekPattern.Sun  '日
                Case Else : Return 0
            End Select
        Else
            '不一致
            Return 0
        End If

    End Function
#End Region

#Region "PS_NohinDeleteFromDeliveryChange「配送区分変更」の処理"
    '------------------------------------------------------------------------------------------------
    ' 機能      :出力しないに処理された納品データを削除する処理
    ' 
    ' 機能説明  :出力しないに処理された納品データを削除する処理
    '
    ' 返り値    :処理時エラーの発生有無
    '
    ' 備考      :
    '------------------------------------------------------------------------------------------------
    Private Sub PS_NohinDeleteFromDeliveryChange(ByVal clsDBInfo As clsDB, _
                                                 ByVal intClientID As Integer, _
                                                 ByVal intContractID As Integer, _
                                                ByVal dteTempData As Date, _
                                                ByVal intShopID As Integer)
        ' The clsDB instance comes from the caller and is not opened or closed here. The
        ' connection's life and any rollback are left to the caller.
        Dim strSQL As String = ""

        'SQL文の設定
        strSQL = "DELETE FROM TblNohin"
        strSQL &= " WHERE ClientID = " & intClientID
        strSQL &= " AND ContractID = " & intContractID
        ' The date is matched as an integer built from its yyyyMMdd text, which is the same
        ' integer form the Ymd column is compared with.
        strSQL &= " AND Ymd = " & CInt(Format(dteTempData, "yyyyMMdd"))
        ' The shop filter follows the same version and g_MltiBasedFlg rule as the lookups above.
        If gstrVersionSeries = "1.6" Then
            If g_MltiBasedFlg Then
                strSQL &= " AND ShopID =" & intShopID
            Else
                strSQL &= " AND ShopID = 1"
            End If
        End If
        strSQL &= " AND HanbaitenID =" & gintHanbaitenId & ";"

        'DB更新処理
        If clsDBInfo.GF_TranDBExecute(strSQL, False) = False Then
            ' A failed delete raises a plain Exception with no message and no inner detail. The
            ' caller must catch it to stop or undo the surrounding processing.
            Throw New Exception
        End If
    End Sub
#End Region

End Class
