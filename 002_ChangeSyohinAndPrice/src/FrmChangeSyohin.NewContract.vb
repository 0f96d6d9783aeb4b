' Switches a contract to a new product from a selected day. One routine zeroes or removes the old
' contract's delivery rows from that day on, and the other creates a replacement contract with its
' history rows. Both work out the start day the same way: the later of the form's selected day
' intInputYMD and the contract history start returned for it. Contract settings come from form
' state: the chosen product in p_SyohinInfo_After, the employee combo and the master-price option.
' Database work goes through clsDB connections opened and closed around each statement, and each
' routine reports failure by returning False.
Option Explicit On 

Imports ObbeMex
Imports System.Math

Partial Public Class FrmChangeSyohin
    Inherits System.Windows.Forms.Form

    '選択日以降の納品データを停止
    Private Function PF_Set3Days_StopData(ByVal intClientID As Integer, ByVal intContractID As Integer, ByVal intShopID As Integer) As Boolean
        ' Keeps at most three delivery rows on or after the start day within its sales month, with
        ' their quantities set to zero, and deletes every later delivery row of the contract. When
        ' that month has no such rows, it deletes all rows from the start day on instead. Returns
        ' True only if every statement ran, and False on any failure.
        Dim objSime As New clsDaityoSime

        Dim objRirekiCmn As New clsDaityoContractRireki


        Dim strYMD As String
        Dim intYMD As Integer
        Dim intYM As Integer
        Dim intContractRirekiStartDay As Integer

        Dim strSQL As String
        Dim intCnt As Integer
        Dim intNohinYMD As Integer


        Dim blnRet As Boolean

        ' Points the shared global g_TblSimeRireki at the real closing-history table when it
        ' exists, otherwise at the work table, creating that table first if it is missing. This is
        ' set before the closing data is loaded below.
        If GF_TableCheck("TblSimeRireki") Then
            g_TblSimeRireki = "TblSimeRireki"
        Else
            If GF_TableCheck("WrkSimeRireki") = False Then
                GS_MakeWrkSimeRirekiTable()
            End If
            g_TblSimeRireki = "WrkSimeRireki"
        End If

        ' objSime is loaded here before GF_GetNowYMDToYM is asked for the sales month of the start
        ' day.
        Call objSime.GS_GetClientNowSime(intClientID, intShopID)
        ' Loads the daily contract history for the client and shop, then selects this contract's
        ' entry so that GF_GetRirekiStartDay answers for it.
        Call objRirekiCmn.GS_GetContractDailyData(intClientID, intShopID, Date.MinValue)
        Call objRirekiCmn.GS_SetRirekiInx(intContractID)
        ' The later of the two days wins: if the history start for the selected day falls after
        ' intInputYMD, changes begin there, otherwise at intInputYMD itself, so nothing before the
        ' selected day is touched.
        If objRirekiCmn.GF_GetRirekiStartDay(intInputYMD, 0) > intInputYMD Then
            intContractRirekiStartDay = objRirekiCmn.GF_GetRirekiStartDay(intInputYMD, 0)
        Else
            intContractRirekiStartDay = intInputYMD
        End If

        ' Only rows booked to this sales month are candidates for keeping; the deletes further
        ' down are not restricted by month.
        intYM = objSime.GF_GetNowYMDToYM(intContractRirekiStartDay)

        strSQL = ""
        Dim DBAccess As New clsDB
        Dim DBAccess2 As New clsDB
        Dim DRead As System.Data.Odbc.OdbcDataReader = Nothing

        ' TOP syntax differs between the Access and SQL Server back ends, so the form is chosen
        ' from the configured data source name.
        If g_strDataSource = "DMC For Access" Then
            strSQL = "SELECT Top 3  NohinID, Ymd FROM TblNohin "
        ElseIf g_strDataSource = "DMC For SQLServer" Then
            strSQL = "SELECT Top(3) NohinID, Ymd FROM TblNohin "
        End If
        strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
        strSQL = strSQL & " AND UriageYM = " & intYM
        strSQL = strSQL & " AND ClientID = " & intClientID
        strSQL = strSQL & " AND ContractID = " & intContractID
        strSQL = strSQL & " AND Ymd >= " & intContractRirekiStartDay
        ' Ordering by day then ID makes the loop end on the latest day among the kept rows.
        strSQL = strSQL & " ORDER BY Ymd, NohinID"

        Try
            If DBAccess.GF_DBOpen = False Then Throw New Exception


            ' A separate connection, DBAccess2, runs the updates and deletes while the reader on
            ' DBAccess is still open.
            If Not DBAccess.GF_DBReader(strSQL, DRead, CType(-1, CommandBehavior)) Then Throw New Exception

            If DRead.HasRows Then

                Do Until DRead.Read = False
                    ' After the loop intYMD holds the last, and so the greatest, Ymd read. For
                    ' example, kept rows on days 5, 6 and 6 leave 6, and the delete then removes
                    ' only days after 6.
                    intYMD = CInt(DRead("Ymd"))

                    '納品の各項目を0に
                    strSQL = "UPDATE TblNohin SET "
                    strSQL = strSQL & " ItemCnt = 0,"
                    strSQL = strSQL & " PItemCnt = 0,"
                    strSQL = strSQL & " ItemUnit = 0,"
                    strSQL = strSQL & " PItemUnit = 0 "
                    strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId & " "
                    strSQL = strSQL & " AND ClientID = " & intClientID & " "
                    strSQL = strSQL & " AND ContractID = " & intContractID & " "
                    ' NohinID and Ymd together pin the single row just read, so each update
                    ' touches only that row.
                    strSQL += " AND NohinID = " & DRead("NohinID") & " "
                    strSQL += " AND Ymd = " & DRead("Ymd") & " "

                    If Not DBAccess2.GF_DBOpen Then Throw New Exception
                    If Not DBAccess2.GF_DBExecute(strSQL, False) Then Throw New Exception
                    DBAccess2.GS_DBClose()
                Loop
                ' Rows on the same day as the last kept one survive even if they lay beyond the
                ' first three, since the filter is strictly greater than intYMD; those extra rows
                ' are also not zeroed.
                strSQL = "DELETE FROM TblNohin "
                strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
                strSQL = strSQL & " AND ClientID = " & intClientID
                strSQL = strSQL & " AND ContractID = " & intContractID
                strSQL = strSQL & " AND Ymd > " & intYMD
                If Not DBAccess2.GF_DBOpen Then Throw New Exception
                If Not DBAccess2.GF_DBExecute(strSQL, False) Then Throw New Exception
                DBAccess2.GS_DBClose()
            Else
                ' With no rows in that month from the start day, every delivery of the contract
                ' from the start day on is removed, in any month.
                strSQL = "DELETE FROM TblNohin "
                strSQL = strSQL & " WHERE HanbaitenID = " & gintHanbaitenId
                strSQL = strSQL & " AND ClientID = " & intClientID
                strSQL = strSQL & " AND ContractID = " & intContractID
                strSQL = strSQL & " AND Ymd >= " & intContractRirekiStartDay
                If Not DBAccess2.GF_DBOpen Then Throw New Exception
                If Not DBAccess2.GF_DBExecute(strSQL, False) Then Throw New Exception
                DBAccess2.GS_DBClose()
            End If

            Return True

        Catch ex As Exception
            Return False
        Finally
            ' The reader is closed before its connection, and DBAccess2 is closed again in case a
            ' throw skipped its close inside the loop.
            Call DBAccess.GS_DRClose(DRead)
            Call DBAccess.GS_DBClose()
            Call DBAccess2.GS_DBClose()
        End Try

    End Function

    '選択日からの新規契約を追加
    Private Function PF_MakeAddContractData(ByVal intClientID As Integer, ByVal intContractID As Integer, ByRef intNewContractID As Integer, ByVal intShopID As Integer, ByVal intDeliveryEndYMD As Integer) As Boolean


        ' Creates the replacement contract from the start day: one TblContract row and one or two
        ' TblContractRireki rows. intNewContractID is ByRef and receives the new ID once it is
        ' allocated, even if a later insert fails. An intDeliveryEndYMD of 0 means the end day is
        ' taken from PF_GetKaiyakuYMD.
        Dim ContractInfoBefore As ContractInfo
        Dim ContractInfoAfter As ContractInfo
        Dim blnRet2 As Boolean
        Dim intPrice As Integer
        Dim intDeliveryEndDay As Integer
        Dim intDeliveryStartDay As Integer

        Dim MstrSQL As String = ""
        Dim subSQL As String
        Dim strSQL As String = ""
        Dim DBAccess As New clsDB
        Dim objRirekiCmn As New clsDaityoContractRireki


        ' Same start-day rule as PF_Set3Days_StopData, giving the same day for the same inputs.
        Call objRirekiCmn.GS_GetContractDailyData(intClientID, intShopID, Date.MinValue)
        Call objRirekiCmn.GS_SetRirekiInx(intContractID)
        If objRirekiCmn.GF_GetRirekiStartDay(intInputYMD, 0) > intInputYMD Then
            intDeliveryStartDay = objRirekiCmn.GF_GetRirekiStartDay(intInputYMD, 0)
        Else
            intDeliveryStartDay = intInputYMD
        End If

        '商品,契約開始終了年月日取得

        With ContractInfoBefore
            ' Before describes the contract as it is now and feeds the P-prefixed columns of the
            ' first history row.
            .intClientID = intClientID
            .intContractID = intContractID
            .intShopID = intShopID
        End With

        PF_GetCurrent_ContractInfo(ContractInfoBefore)

        ' After is read as of the start day and supplies the schedule, delivery type and price of
        ' the new contract.
        With ContractInfoAfter
            .intClientID = intClientID
            .intContractID = intContractID
            .intShopID = intShopID
        End With

        PF_GetSelectDay_ContractInfo(intDeliveryStartDay, ContractInfoAfter)

        ' With the master-price option checked, the price read from the contract is replaced by
        ' the master price. Failure to get it aborts before any ID is allocated or any row is
        ' written.
        If rdo_UseMaster.Checked Then
            If Not PF_GetMasterPrice(ContractInfoAfter.intPrice) Then Return False
        End If

        ' A negative ID signals allocation failure and stops before any insert.
        intNewContractID = DBAccess.GF_GetMstID("TblContract", intShopID)
        If intNewContractID < 0 Then Return False


        ' IIf evaluates both arguments, so PF_GetKaiyakuYMD is always called, even when a non-zero
        ' end day was passed and its result is discarded.
        intDeliveryEndDay = CInt(IIf(intDeliveryEndYMD <> 0, intDeliveryEndYMD, PF_GetKaiyakuYMD(intClientID)))

        Try

            ' Column names and values are built as parallel lists and must stay in the same order.
            ' Each string value has its single quotes doubled before being quoted.
            MstrSQL = "HanbaitenID,"
            subSQL = gintHanbaitenId & ", "
            MstrSQL = MstrSQL & "ContractID,"
            subSQL = subSQL & intNewContractID & ", "
            MstrSQL = MstrSQL & "ClientID,"
            subSQL = subSQL & intClientID & ", "
            MstrSQL = MstrSQL & "Syo_ID,"
            ' The product comes from the form's chosen product, not from After, while the schedule
            ' and price come from After.
            subSQL = subSQL & p_SyohinInfo_After.intSyohinID & ", "
            MstrSQL = MstrSQL & "EmployeeID,"
            subSQL += GS_NullToIIf(cboEmployee.SelectedItem("Emp_ID"), 0) & ", "
            MstrSQL = MstrSQL & "Price,"
            subSQL = subSQL & ContractInfoAfter.intPrice & ", "
            MstrSQL = MstrSQL & "DeliveryTypeID,"
            subSQL = subSQL & ContractInfoAfter.intDeliveryTypeID & ", "
            MstrSQL = MstrSQL & "DeliveryTypeData,"
            subSQL = subSQL & "'" & Replace(ContractInfoAfter.strDeliveryTypeData, "'", "''") & "', "
            MstrSQL = MstrSQL & "HoliDayDeliveryTypeID,"
            subSQL = subSQL & ContractInfoAfter.intHolidayDeliveryTypeID & ", "
            MstrSQL = MstrSQL & "SpotFlg,"
            ' Spot, stop and spot-quantity fields all start at 0 for the new contract.
            subSQL = subSQL & "0, "
            MstrSQL = MstrSQL & "Mon,"
            subSQL = subSQL & ContractInfoAfter.intMon & ", "
            MstrSQL = MstrSQL & "Tue,"
            subSQL = subSQL & ContractInfoAfter.intTue & ", "
            MstrSQL = MstrSQL & "Wed,"
            subSQL = subSQL & ContractInfoAfter.intWed & ", "
            MstrSQL = MstrSQL & "Thu,"
            subSQL = subSQL & ContractInfoAfter.intThu & ", "
            MstrSQL = MstrSQL & "Fri,"
            subSQL = subSQL & ContractInfoAfter.intFri & ", "
            MstrSQL = MstrSQL & "Sat,"
            subSQL = subSQL & ContractInfoAfter.intSat & ", "
            MstrSQL = MstrSQL & "Sun,"
            subSQL = subSQL & ContractInfoAfter.intSun & ", "
            MstrSQL = MstrSQL & "DeliveryStartYMD,"
            subSQL = subSQL & intDeliveryStartDay & ", "
            MstrSQL = MstrSQL & "DeliveryEndYMD,"
            subSQL = subSQL & intDeliveryEndDay & ", "

            MstrSQL = MstrSQL & "DeliveryStopStartYMD,"
            subSQL = subSQL & "0, "
            MstrSQL = MstrSQL & "DeliveryStopEndYMD,"
            subSQL = subSQL & "0, "

            MstrSQL = MstrSQL & "SpotYMD,"
            subSQL = subSQL & "0, "
            MstrSQL = MstrSQL & "SpotItemCnt,"
            subSQL = subSQL & "0, "

            MstrSQL = MstrSQL & "PCNAME, "
            subSQL = subSQL & "'" & Replace(gstrPCName, "'", "''") & "', "
            MstrSQL = MstrSQL & "USERNAME, "
            subSQL = subSQL & "'" & Replace(gstrUserId, "'", "''") & "', "


            ' ADDDATE ends both lists without a trailing comma, so the optional ShopID can be
            ' appended with a leading one.
            MstrSQL = MstrSQL & "ADDDATE "
            subSQL += GF_Change_SQL_DATE(True) & " "

            ' Only the 1.6 version series gets a ShopID column and value.
            If gstrVersionSeries = "1.6" Then
                MstrSQL = MstrSQL & ",ShopID "
                subSQL = subSQL & ", " & intShopID
            End If

            strSQL = "INSERT INTO TblContract (" & MstrSQL & ") VALUES (" & subSQL & ")"

            If DBAccess.GF_DBOpen = False Then Throw New Exception
            If DBAccess.GF_DBExecute(strSQL, False) = False Then Throw New Exception
            DBAccess.GS_DBClose()

            '契約データ作成
            'Set 新規契約情報
            MstrSQL = ""
            subSQL = ""
            strSQL = ""

            ' First history row: RirekiID 1 with AddNewFlg 1 and ActionID 4, pairing the old
            ' contract's current state in the P columns with the new contract's state.
            MstrSQL = "ClientID, "
            subSQL = intClientID & ", "
            MstrSQL = MstrSQL & "ContractID, "
            subSQL = subSQL & intNewContractID & ", "
            MstrSQL = MstrSQL & "HanbaitenID, "
            subSQL = subSQL & gintHanbaitenId & ", "
            MstrSQL = MstrSQL & "ChangeDate, "
            ' ChangeDate is today's local date as an eight-digit yyyyMMdd number, not the start
            ' day.
            subSQL = subSQL & Format(Now(), "yyyyMMdd") & ", "
            MstrSQL = MstrSQL & "RirekiID, "
            subSQL = subSQL & "1, "
            MstrSQL = MstrSQL & "AddNewFlg, "
            subSQL = subSQL & "1, "
            MstrSQL = MstrSQL & "ActionID, "
            subSQL = subSQL & "4, "

            MstrSQL = MstrSQL & "PSyohinID, "
            subSQL = subSQL & ContractInfoBefore.intSyohinID & ", "

            MstrSQL = MstrSQL & "PSyohinRecordID, "
            subSQL = subSQL & ContractInfoBefore.intSyohinRecordID & ", "

            MstrSQL = MstrSQL & "PDeliveryCourseKBN, "
            subSQL = subSQL & "0, "

            MstrSQL = MstrSQL & "PDeliveryTypeID, "
            subSQL = subSQL & ContractInfoBefore.intDeliveryTypeID & ", "

            MstrSQL = MstrSQL & "PDeliveryTypeData, "
            subSQL = subSQL & "'" & Replace(ContractInfoBefore.strDeliveryTypeData, "'", "''") & "', "

            MstrSQL = MstrSQL & "PHoliDayDeliveryTypeID, "
            subSQL = subSQL & ContractInfoBefore.intHolidayDeliveryTypeID & ", "

            MstrSQL = MstrSQL & "PMon, "
            subSQL = subSQL & ContractInfoBefore.intMon & ", "

            MstrSQL = MstrSQL & "PTue, "
            subSQL = subSQL & ContractInfoBefore.intTue & ", "

            MstrSQL = MstrSQL & "PWed, "
            subSQL = subSQL & ContractInfoBefore.intWed & ", "

            MstrSQL = MstrSQL & "PThu, "
            subSQL = subSQL & ContractInfoBefore.intThu & ", "

            MstrSQL = MstrSQL & "PFri, "
            subSQL = subSQL & ContractInfoBefore.intFri & ", "

            MstrSQL = MstrSQL & "PSat, "
            subSQL = subSQL & ContractInfoBefore.intSat & ", "

            MstrSQL = MstrSQL & "PSun, "
            subSQL = subSQL & ContractInfoBefore.intSun & ", "

            MstrSQL = MstrSQL & "PPrice, "
            subSQL = subSQL & ContractInfoBefore.intPrice & ", "

            MstrSQL = MstrSQL & "PDeliveryStartYMD, "
            subSQL = subSQL & ContractInfoBefore.intDeliveryStartYMD & ", "

            MstrSQL = MstrSQL & "PDeliveryEndYMD, "
            ' PDeliveryEndYMD records the start day rather than the old contract's stored end, so
            ' the previous state ends where the new one begins.
            subSQL = subSQL & intDeliveryStartDay & ", "

            MstrSQL = MstrSQL & "PDeliveryStopStartYMD, "
            subSQL = subSQL & ContractInfoBefore.intDeliveryStopStartYMD & ", "

            MstrSQL = MstrSQL & "PDeliveryStopEndYMD, "
            subSQL = subSQL & ContractInfoBefore.intDeliveryStopEndYMD & ", "

            MstrSQL = MstrSQL & "PEmp_ID, "
            ' The same combo employee fills EmployeeID, PEmp_ID and Emp_ID, with 0 as the second
            ' argument to GS_NullToIIf.
            subSQL += GS_NullToIIf(cboEmployee.SelectedItem("Emp_ID"), 0) & ", "

            MstrSQL = MstrSQL & "SyohinID, "
            subSQL = subSQL & p_SyohinInfo_After.intSyohinID & ", "

            MstrSQL = MstrSQL & "SyohinRecordID, "
            subSQL = subSQL & p_SyohinInfo_After.intRecordID & ", "

            MstrSQL = MstrSQL & "DeliveryCourseKBN, "
            subSQL = subSQL & "0, "

            MstrSQL = MstrSQL & "DeliveryTypeID, "
            subSQL = subSQL & ContractInfoAfter.intDeliveryTypeID & ", "

            MstrSQL = MstrSQL & "DeliveryTypeData, "
            subSQL = subSQL & "'" & Replace(ContractInfoAfter.strDeliveryTypeData, "'", "''") & "', "

            MstrSQL = MstrSQL & "HoliDayDeliveryTypeID, "
            subSQL = subSQL & ContractInfoAfter.intHolidayDeliveryTypeID & ", "

            MstrSQL = MstrSQL & "Mon, "
            subSQL = subSQL & ContractInfoAfter.intMon & ", "

            MstrSQL = MstrSQL & "Tue, "
            subSQL = subSQL & ContractInfoAfter.intTue & ", "

            MstrSQL = MstrSQL & "Wed, "
            subSQL = subSQL & ContractInfoAfter.intWed & ", "

            MstrSQL = MstrSQL & "Thu, "
            subSQL = subSQL & ContractInfoAfter.intThu & ", "

            MstrSQL = MstrSQL & "Fri, "
            subSQL = subSQL & ContractInfoAfter.intFri & ", "

            MstrSQL = MstrSQL & "Sat, "
            subSQL = subSQL & ContractInfoAfter.intSat & ", "

            MstrSQL = MstrSQL & "Sun, "
            subSQL = subSQL & ContractInfoAfter.intSun & ", "

            MstrSQL = MstrSQL & "Price, "
            subSQL = subSQL & ContractInfoAfter.intPrice & ", "

            MstrSQL = MstrSQL & "DeliveryStartYMD, "
            subSQL = subSQL & intDeliveryStartDay & ", "

            MstrSQL = MstrSQL & "DeliveryEndYMD, "
            ' This row leaves the end open at 0; a fixed end, if any, is recorded by the second
            ' row.
            subSQL = subSQL & "0, "

            MstrSQL = MstrSQL & "DeliveryStopStartYMD, "
            subSQL = subSQL & "0, "

            MstrSQL = MstrSQL & "DeliveryStopEndYMD, "
            subSQL = subSQL & "0, "


            MstrSQL = MstrSQL & "Emp_ID, "
            subSQL += GS_NullToIIf(cboEmployee.SelectedItem("Emp_ID"), 0) & ", "

            MstrSQL = MstrSQL & "PCNAME, "
            subSQL = subSQL & "'" & Replace(gstrPCName, "'", "''") & "', "
            MstrSQL = MstrSQL & "USERNAME, "
            subSQL = subSQL & "'" & Replace(gstrUserId, "'", "''") & "', "

            MstrSQL = MstrSQL & "ADDDATE "
            subSQL += GF_Change_SQL_DATE(True) & " "

            If gstrVersionSeries = "1.6" Then
                MstrSQL = MstrSQL & ", ShopID"
                subSQL = subSQL & ", " & intShopID
            End If

            strSQL = "INSERT INTO TblContractRireki (" & MstrSQL & ") VALUES (" & subSQL & ")"

            If DBAccess.GF_DBOpen = False Then Throw New Exception
            If DBAccess.GF_DBExecute(strSQL, False) = False Then Throw New Exception
            DBAccess.GS_DBClose()

            ' A second history row is written only when an end day is known; with 0 from both
            ' sources, the contract stays open-ended.
            If intDeliveryEndDay <> 0 Then
                '契約データ作成
                'Set 解約情報
                MstrSQL = ""
                subSQL = ""
                strSQL = ""

                MstrSQL = "ClientID, "
                subSQL = intClientID & ", "
                MstrSQL = MstrSQL & "ContractID, "
                subSQL = subSQL & intNewContractID & ", "
                MstrSQL = MstrSQL & "HanbaitenID, "
                subSQL = subSQL & gintHanbaitenId & ", "
                MstrSQL = MstrSQL & "ChangeDate, "
                subSQL = subSQL & Format(Now(), "yyyyMMdd") & ", "
                MstrSQL = MstrSQL & "RirekiID, "
                ' RirekiID 2 with ActionID 2: its P columns repeat the new values of the first
                ' row, and only DeliveryEndYMD changes, to the end day.
                subSQL = subSQL & "2, "
                MstrSQL = MstrSQL & "AddNewFlg, "
                subSQL = subSQL & "1, "
                MstrSQL = MstrSQL & "ActionID, "
                subSQL = subSQL & "2, "

                MstrSQL = MstrSQL & "PSyohinID, "
                subSQL = subSQL & p_SyohinInfo_After.intSyohinID & ", "

                MstrSQL = MstrSQL & "PSyohinRecordID, "
                subSQL = subSQL & p_SyohinInfo_After.intRecordID & ", "

                MstrSQL = MstrSQL & "PDeliveryCourseKBN, "
                subSQL = subSQL & "0, "

                MstrSQL = MstrSQL & "PDeliveryTypeID, "
                subSQL = subSQL & ContractInfoAfter.intDeliveryTypeID & ", "

                MstrSQL = MstrSQL & "PDeliveryTypeData, "
                subSQL = subSQL & "'" & Replace(ContractInfoAfter.strDeliveryTypeData, "'", "''") & "', "

                MstrSQL = MstrSQL & "PHoliDayDeliveryTypeID, "
                subSQL = subSQL & ContractInfoAfter.intHolidayDeliveryTypeID & ", "

                MstrSQL = MstrSQL & "PMon, "
                subSQL = subSQL & ContractInfoAfter.intMon & ", "

                MstrSQL = MstrSQL & "PTue, "
                subSQL = subSQL & ContractInfoAfter.intTue & ", "

                MstrSQL = MstrSQL & "PWed, "
                subSQL = subSQL & ContractInfoAfter.intWed & ", "

                MstrSQL = MstrSQL & "PThu, "
                subSQL = subSQL & ContractInfoAfter.intThu & ", "

                MstrSQL = MstrSQL & "PFri, "
                subSQL = subSQL & ContractInfoAfter.intFri & ", "

                MstrSQL = MstrSQL & "PSat, "
                subSQL = subSQL & ContractInfoAfter.intSat & ", "

                MstrSQL = MstrSQL & "PSun, "
                subSQL = subSQL & ContractInfoAfter.intSun & ", "

                MstrSQL = MstrSQL & "PPrice, "
                subSQL = subSQL & ContractInfoAfter.intPrice & ", "

                MstrSQL = MstrSQL & "PDeliveryStartYMD, "
                subSQL = subSQL & intDeliveryStartDay & ", "

                MstrSQL = MstrSQL & "PDeliveryEndYMD, "
                subSQL = subSQL & "0, "

                MstrSQL = MstrSQL & "PDeliveryStopStartYMD, "
                subSQL = subSQL & "0, "

                MstrSQL = MstrSQL & "PDeliveryStopEndYMD, "
                subSQL = subSQL & "0, "

                MstrSQL = MstrSQL & "PEmp_ID, "
                subSQL += GS_NullToIIf(cboEmployee.SelectedItem("Emp_ID"), 0) & ", "

                MstrSQL = MstrSQL & "SyohinID, "
                subSQL = subSQL & p_SyohinInfo_After.intSyohinID & ", "

                MstrSQL = MstrSQL & "SyohinRecordID, "
                subSQL = subSQL & p_SyohinInfo_After.intRecordID & ", "

                MstrSQL = MstrSQL & "DeliveryCourseKBN, "
                subSQL = subSQL & "0, "

                MstrSQL = MstrSQL & "DeliveryTypeID, "
                subSQL = subSQL & ContractInfoAfter.intDeliveryTypeID & ", "

                MstrSQL = MstrSQL & "DeliveryTypeData, "
                subSQL = subSQL & "'" & Replace(ContractInfoAfter.strDeliveryTypeData, "'", "''") & "', "

                MstrSQL = MstrSQL & "HoliDayDeliveryTypeID, "
                subSQL = subSQL & ContractInfoAfter.intHolidayDeliveryTypeID & ", "

                MstrSQL = MstrSQL & "Mon, "
                subSQL = subSQL & ContractInfoAfter.intMon & ", "

                MstrSQL = MstrSQL & "Tue, "
                subSQL = subSQL & ContractInfoAfter.intTue & ", "

                MstrSQL = MstrSQL & "Wed, "
                subSQL = subSQL & ContractInfoAfter.intWed & ", "

                MstrSQL = MstrSQL & "Thu, "
                subSQL = subSQL & ContractInfoAfter.intThu & ", "

                MstrSQL = MstrSQL & "Fri, "
                subSQL = subSQL & ContractInfoAfter.intFri & ", "

                MstrSQL = MstrSQL & "Sat, "
                subSQL = subSQL & ContractInfoAfter.intSat & ", "

                MstrSQL = MstrSQL & "Sun, "
                subSQL = subSQL & ContractInfoAfter.intSun & ", "

                MstrSQL = MstrSQL & "Price, "
                subSQL = subSQL & ContractInfoAfter.intPrice & ", "

                MstrSQL = MstrSQL & "DeliveryStartYMD, "
                subSQL = subSQL & intDeliveryStartDay & ", "

                MstrSQL = MstrSQL & "DeliveryEndYMD, "
                subSQL = subSQL & intDeliveryEndDay & ", "

                MstrSQL = MstrSQL & "DeliveryStopStartYMD, "
                subSQL = subSQL & "0, "

                MstrSQL = MstrSQL & "DeliveryStopEndYMD, "
                subSQL = subSQL & "0, "

                MstrSQL = MstrSQL & "Emp_ID, "
                subSQL += GS_NullToIIf(cboEmployee.SelectedItem("Emp_ID"), 0) & ", "

                MstrSQL = MstrSQL & "PCNAME, "
                subSQL = subSQL & "'" & Replace(gstrPCName, "'", "''") & "', "
                MstrSQL = MstrSQL & "USERNAME, "
                subSQL = subSQL & "'" & Replace(gstrUserId, "'", "''") & "', "

                MstrSQL = MstrSQL & "ADDDATE "
                subSQL += GF_Change_SQL_DATE(True) & " "

                If gstrVersionSeries = "1.6" Then
                    MstrSQL = MstrSQL & ", ShopID"
                    subSQL = subSQL & ", " & intShopID
                End If

                strSQL = "INSERT INTO TblContractRireki (" & MstrSQL & ") VALUES (" & subSQL & ")"

                If DBAccess.GF_DBOpen = False Then Throw New Exception
                ' Unlike the earlier inserts, this one goes through GF_TranDBExecute. The
                ' connection is kept open so that GS_ContractRireki works on the same DBAccess
                ' before it is closed.
                If DBAccess.GF_TranDBExecute(strSQL, False) = False Then Throw New Exception

                '契約履歴の自動作成
                Call objRirekiCmn.GS_ContractRireki(DBAccess, intNewContractID, intShopID)


                DBAccess.GS_DBClose()

            End If

            ' Reached on success whether or not the end-day row was written.
            Return True

        Catch ex As Exception
            Return False
        Finally
            ' Closing again covers paths where a throw skipped the close after an execute.
            DBAccess.GS_DBClose()
        End Try
    End Function

End Class
