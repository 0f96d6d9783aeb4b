' Finds delivery counts on holidays next to a date, derives billing-period dates, and keeps an
' in-memory list of contracts with their daily records. The two holiday functions step one day at
' a time forward or backward from a target date. They skip rest periods, get each day's item count
' from the weekly, alternate-week or week-of-month helpers, and add up the counts of holiday
' delivery days until they reach a delivery day that is not a holiday. The billing-period subs
' turn p_strYM and p_intSeikyuSime into a start and end date and clamp them to the clsSime range.
' The add, move and search members share p_usrContract, p_intDataCnt and the cursor p_intDataInx,
' so DayAdd and PS_GetFrontIndex act on whichever contract GS_AddContract or the move subs last
' selected.
Option Strict Off
Option Explicit On

Partial Public Class clsDaityoLower

    '変更履歴

    '20110718 ADD START NOTE:請求期間について
    '----------------------------------------------------------------------------------------------------------------------------------------------------------------
    'XX締日前提

    '<30の場合(例　２５日)
    '契約する年月データより１ヶ月前XX日～年月データのXX日
    'ex:契約する年月データ201106の場合
    '     201105/26 ～201106/25
    '<30の場合(例　３１日)
    '   契約する年月データより月末前XX日～年月データのXX日
    'ex:契約する年月データ201106の場合
    '     20110501～20110530

    '>=30の場合
    '    契約する年月データより月末前XX日～１ヶ月後の月末XX日
    'ex:契約する年月データ201106の場合
    '    201106/1～201106/30
    '20110718 ADD END NOTE:請求期間について
    '----------------------------------------------------------------------------------------------------------------------------------------------------------------

    '20170330 ADD START 
    '状況把握シート出力条件変更

    '停止日を考慮した営業日取得関数（自動停止処理で停止日が設定されている場合は特別対応）
    Private Function PF_GetNextPrevHolidayDeliveryFromDaityo(ByVal clsContract As clsDaityoContract, ByVal clsContractRireki As clsDaityoContractRireki, ByVal dteTarget As Date, ByVal intHolidayType As Integer, ByVal blnReOrHoliday As Boolean) As Integer
        '引数：契約月の商品情報プロパティ
        '引数：契約月の契約履歴情報プロパティ
        '引数：取得したい基準の日付
        '引数：取得したいのは次の営業日か前の営業日か
        '     2:次の営業日、3:前の営業日
        '     その他の場合は0を返す
        '引数：変動を考慮せずに日付を取る場合はTrue、
        '　　　考慮して取る場合Falseを設定する事
        '戻り値：取得結果

        Dim dteCntMotome As Date = Nothing
        ' Running total of items on holiday delivery days crossed before the search stops; this
        ' total, not the count of the stopping day, is what the function returns.
        Dim intGoukeiItemCnt As Integer = 0
        Dim intItemCnt As Integer = 0
        Dim srtItemCnt As clsDaityoLower.WeekPattern
        Dim dteSearchDate As Date = Nothing
        Dim blnTeishiHiFlg As Boolean = False       '停止日考慮フラグ

        '契約の停止状況により処理を分ける
        If clsContract.ContractID < 0 Then
            ' A negative ContractID makes the loop use the contract's own RestStartYMD/RestEndYMD
            ' and its base Pattern instead of the history records, for both rest-day skipping and
            ' item counting.
            blnTeishiHiFlg = True
        End If

        ' Only 2 (forward) and 3 (backward) are served. The walk starts one day away from
        ' dteTarget, so the target date itself is never counted.
        If intHolidayType = 2 Then
            dteCntMotome = DateAdd(DateInterval.Day, 1, dteTarget)
        ElseIf intHolidayType = 3 Then
            dteCntMotome = DateAdd(DateInterval.Day, -1, dteTarget)
        Else
            Return 0
        End If

        ' The loop ends when the date leaves the contract range or lands on a delivery day that is
        ' not a holiday. Example with type 2 and a Friday target: Saturday is a holiday with 2
        ' items, Sunday has 0, Monday is a business day with 1 item, so 2 is returned and Monday's
        ' count is not added.
        Do
            ' A date before StartYMD ends the search. When EndYMD is set, a date equal to or after
            ' it also ends the search, so the end date itself is never examined.
            If clsContract.StartYMD <= dteCntMotome Then
                '契約開始日チェック
                If clsContract.EndYMD <> Nothing And clsContract.EndYMD <= dteCntMotome Then
                    Exit Do
                End If
            Else
                Exit Do
            End If

            ' A stopped contract skips every day inside its own rest period without counting it.
            ' The date still moves in the search direction, so the walk cannot stall.
            If blnTeishiHiFlg Then
                '20170330 ADD START
                '停止日の場合
                If clsContract.RestStartYMD <= dteCntMotome And clsContract.RestEndYMD >= dteCntMotome Then
                    '20170330 ADD END  
                    If intHolidayType = 2 Then
                        dteCntMotome = DateAdd(DateInterval.Day, 1, dteCntMotome)
                    Else
                        dteCntMotome = DateAdd(DateInterval.Day, -1, dteCntMotome)
                    End If
                    Continue Do
                End If
            ElseIf clsContractRireki.GF_GetRirekiRestInfo(GF_DateToInt(dteCntMotome, enuChangeYMD.ChangeYYYYMMDD), 0) = True Then
                ' The history marks this date as a rest day: step one day in the search direction
                ' and test again without counting.
                If intHolidayType = 2 Then
                    dteCntMotome = DateAdd(DateInterval.Day, 1, dteCntMotome)
                Else
                    dteCntMotome = DateAdd(DateInterval.Day, -1, dteCntMotome)
                End If
                Continue Do
            End If

            '切替日
            If blnReOrHoliday = True Or blnTeishiHiFlg = True Then
                ' The contract's base pattern is used when the caller asks to ignore changes or
                ' the contract is stopped. A Gentei pattern assigns nothing, so intItemCnt keeps
                ' its earlier value.
                Select Case clsContract.Pattern
                    Case enuKadouType.Gentei
                    Case enuKadouType.tob_EveryWeek
                        intItemCnt = PF_EveryWeek(dteCntMotome, clsContract)
                    Case enuKadouType.tob_AnotherWeek
                        intItemCnt = PF_AnotherWeek(dteCntMotome, clsContract, 1)
                    Case enuKadouType.tob_ReservedWeek
                        ' dteSearchDate is never assigned here, and PF_ReservedWeek does not read
                        ' that argument in this file.
                        intItemCnt = PF_ReservedWeek(dteCntMotome, clsContract, dteSearchDate)
                    Case enuKadouType.tob_TwoWeekLater
                        intItemCnt = PF_AnotherWeek(dteCntMotome, clsContract, 2)
                    Case enuKadouType.tob_ThreeWeekLater
                        intItemCnt = PF_AnotherWeek(dteCntMotome, clsContract, 3)
                    Case enuKadouType.tob_FourWeekLater
                        intItemCnt = PF_AnotherWeek(dteCntMotome, clsContract, 4)
                End Select
            Else
                ' Loads the per-weekday counts in force on this date from the history into
                ' srtItemCnt. The history's delivery type for the same date then picks the
                ' FromDeliveryChange helper that reads them.
                clsContractRireki.GS_GetRirekiItemCnt(GF_DateToInt(dteCntMotome, enuChangeYMD.ChangeYYYYMMDD), 0, srtItemCnt.Mon, srtItemCnt.Tue, srtItemCnt.Wed, srtItemCnt.Thu, srtItemCnt.Fri, srtItemCnt.Sat, srtItemCnt.Sun)
                Select Case clsContractRireki.GF_GetRirekiDeliveryType(GF_DateToInt(dteCntMotome, enuChangeYMD.ChangeYYYYMMDD), 0)
                    Case enuKadouType.Gentei
                    Case enuKadouType.tob_EveryWeek
                        intItemCnt = PF_EveryWeekFromDeliveryChange(dteCntMotome, clsContract, srtItemCnt)
                    Case enuKadouType.tob_AnotherWeek
                        intItemCnt = PF_AnotherWeekFromDeliveryChange(dteCntMotome, clsContract, 1, srtItemCnt, clsContractRireki)
                    Case enuKadouType.tob_ReservedWeek
                        intItemCnt = PF_ReservedWeekFromDeliveryChange(dteCntMotome, clsContract, clsContractRireki.GF_GetRirekiDeliveryTypeData(GF_DateToInt(dteCntMotome, enuChangeYMD.ChangeYYYYMMDD), 0), dteSearchDate, srtItemCnt)
                    Case enuKadouType.tob_TwoWeekLater
                        intItemCnt = PF_AnotherWeekFromDeliveryChange(dteCntMotome, clsContract, 2, srtItemCnt, clsContractRireki)
                    Case enuKadouType.tob_ThreeWeekLater
                        intItemCnt = PF_AnotherWeekFromDeliveryChange(dteCntMotome, clsContract, 3, srtItemCnt, clsContractRireki)
                    Case enuKadouType.tob_FourWeekLater
                        intItemCnt = PF_AnotherWeekFromDeliveryChange(dteCntMotome, clsContract, 4, srtItemCnt, clsContractRireki)
                End Select
            End If

            ' A non-zero count means a delivery is due. A non-holiday delivery day stops the walk
            ' before its count is added, and a holiday adds its count and the walk continues.
            If intItemCnt <> 0 Then
                If GF_ChkTodayIsHoliday(dteCntMotome) = False Then
                    Exit Do
                End If
                ' Cases 0 and 1 cannot occur here, because any type other than 2 or 3 has already
                ' returned 0.
                Select Case intHolidayType
                    Case 0
                    Case 1
                    Case 2
                        intGoukeiItemCnt = intGoukeiItemCnt + intItemCnt
                    Case 3
                        intGoukeiItemCnt = intGoukeiItemCnt + intItemCnt
                    Case Else
                        'No Use
                End Select
                '20170330 ADD START
                '停止日チェック
                If blnTeishiHiFlg = True Then
                    '停止日
                    If clsContract.RestStartYMD <= dteCntMotome And clsContract.RestEndYMD >= dteCntMotome Then
                        intGoukeiItemCnt = 0
                    End If
                Else
                    '停止日
                    If clsContractRireki.GF_GetRirekiRestInfo(GF_DateToInt(dteCntMotome, enuChangeYMD.ChangeYYYYMMDD), 0) = True Then
                        intGoukeiItemCnt = 0
                    End If
                End If
                '20170330 ADD END
            End If

            ' Moves one day in the search direction; the rest-day branches above do their own step
            ' before Continue Do.
            If intHolidayType = 2 Then
                dteCntMotome = DateAdd(DateInterval.Day, 1, dteCntMotome)
            Else
                dteCntMotome = DateAdd(DateInterval.Day, -1, dteCntMotome)
            End If
        Loop

        ' Returns 0 when the first delivery day in the search direction is a business day, or when
        ' the contract range ends before any holiday delivery is found.
        Return intGoukeiItemCnt

    End Function

    '変動日付を考慮した営業日を返す
    Private Function PF_GetNextPrevHolidayDeliveryFromDeliveryChange(ByVal clsContract As clsDaityoContract, ByVal clsContractRireki As clsDaityoContractRireki, ByVal dteTarget As Date, ByVal intHolidayType As Integer, ByVal srtForPattern As clsDaityoLower.WeekPattern, ByVal srtOrgPattern As clsDaityoLower.WeekPattern, ByVal intOriginCnt As Integer) As Integer
        ' Set when the weekday count only matches intOriginCnt after removing negative weekdays.
        ' Nothing in this function clears it, so once set it stays True for later dates in the
        ' same call.
        Dim blnRestCntFlg As Boolean
        Dim dteCntMotome As Date
        Dim intDeliveryItemCnt As Integer
        Dim intGoukeiItemCnt As Integer
        Dim intItemCntSum As Integer
        Dim intMinusCntSum As Integer
        Dim intForItemCnt As Integer
        Dim dteStopYMD As Date = Nothing
        Dim srtItemCnt As clsDaityoLower.WeekPattern
        Dim srtForItemCnt As clsDaityoLower.WeekPattern
        Dim intItemCnt As Integer
        ' Same meaning as in PF_GetNextPrevHolidayDeliveryFromDaityo: True makes rest days come
        ' from the contract's own rest range instead of the history.
        Dim blnTeishiHiFlg As Boolean = False       '停止日考慮フラグ

        '契約の停止状況により処理を分ける
        If clsContract.ContractID < 0 Then
            ' A negative ContractID selects the contract's own rest range; other contracts use the
            ' history's rest flags.
            blnTeishiHiFlg = True
        End If

        ' As in the function above, only 2 (forward) and 3 (backward) are served, and the walk
        ' starts one day past dteTarget.
        If intHolidayType = 2 Then
            dteCntMotome = DateAdd(DateInterval.Day, 1, dteTarget)
        ElseIf intHolidayType = 3 Then
            dteCntMotome = DateAdd(DateInterval.Day, -1, dteTarget)
        Else
            Return 0
        End If

        Do
            ' The contract range bounds the walk the same way as above: before StartYMD, or on or
            ' after a set EndYMD, ends it.
            If clsContract.StartYMD <= dteCntMotome Then
                '契約開始日チェック
                If clsContract.EndYMD <> Nothing And clsContract.EndYMD <= dteCntMotome Then
                    Exit Do
                End If
            Else
                Exit Do
            End If

            If blnTeishiHiFlg Then
                '20170330 ADD START
                '停止日の場合
                If clsContract.RestStartYMD <= dteCntMotome And clsContract.RestEndYMD >= dteCntMotome Then
                    '20170330 ADD END  
                    If intHolidayType = 2 Then
                        dteCntMotome = DateAdd(DateInterval.Day, 1, dteCntMotome)
                    Else
                        dteCntMotome = DateAdd(DateInterval.Day, -1, dteCntMotome)
                    End If
                    Continue Do
                End If
            ElseIf clsContractRireki.GF_GetRirekiRestInfo(GF_DateToInt(dteCntMotome, enuChangeYMD.ChangeYYYYMMDD), 0) = True Then
                ' A rest day in the history is skipped in the search direction without counting.
                If intHolidayType = 2 Then
                    dteCntMotome = DateAdd(DateInterval.Day, 1, dteCntMotome)
                Else
                    dteCntMotome = DateAdd(DateInterval.Day, -1, dteCntMotome)
                End If
                Continue Do
            End If

            ' Reads the history's per-weekday counts for this date into srtForItemCnt.
            ' intForItemCnt is passed as the second argument and is still 0 here.
            clsContractRireki.GS_GetRirekiItemCnt(GF_DateToInt(dteCntMotome, enuChangeYMD.ChangeYYYYMMDD), intForItemCnt, srtForItemCnt.Mon, srtForItemCnt.Tue, srtForItemCnt.Wed, srtForItemCnt.Thu, srtForItemCnt.Fri, srtForItemCnt.Sat, srtForItemCnt.Sun)

            ' Both sums are reset for each date, so one date's comparison never carries into the
            ' next.
            intItemCntSum = 0
            intMinusCntSum = 0
            ' Compares the original pattern with the history pattern for each weekday through
            ' PF_GetContractInfo. Each non-zero result counts as one weekday, and each negative
            ' result also lowers intMinusCntSum. Example: three positive and one negative weekday
            ' give intItemCntSum 4 and intMinusCntSum -1, so the date matches an intOriginCnt of 4
            ' or 3.
            For intCnt As Integer = 0 To 6
                Select Case intCnt
                    Case 0
                        intItemCnt = PF_GetContractInfo(srtOrgPattern.Mon, srtForItemCnt.Mon)
                    Case 1
                        intItemCnt = PF_GetContractInfo(srtOrgPattern.Tue, srtForItemCnt.Tue)
                    Case 2
                        intItemCnt = PF_GetContractInfo(srtOrgPattern.Wed, srtForItemCnt.Wed)
                    Case 3
                        intItemCnt = PF_GetContractInfo(srtOrgPattern.Thu, srtForItemCnt.Thu)
                    Case 4
                        intItemCnt = PF_GetContractInfo(srtOrgPattern.Fri, srtForItemCnt.Fri)
                    Case 5
                        intItemCnt = PF_GetContractInfo(srtOrgPattern.Sat, srtForItemCnt.Sat)
                    Case 6
                        intItemCnt = PF_GetContractInfo(srtOrgPattern.Sun, srtForItemCnt.Sun)
                End Select
                If intItemCnt > 0 Then
                    intItemCntSum = intItemCntSum + 1
                ElseIf intItemCnt < 0 Then
                    intItemCntSum = intItemCntSum + 1
                    intMinusCntSum = intMinusCntSum - 1
                End If
            Next intCnt

            '契約されている曜日数が元と違うのは対象外
            If intItemCntSum <> intOriginCnt _
                And intItemCntSum + intMinusCntSum <> intOriginCnt _
                Then
                ' The weekday count differs from intOriginCnt in both forms, so the date is
                ' skipped without checking for a delivery or a holiday.
                If intHolidayType = 2 Then
                    dteCntMotome = DateAdd(DateInterval.Day, 1, dteCntMotome)
                Else
                    dteCntMotome = DateAdd(DateInterval.Day, -1, dteCntMotome)
                End If
            Else
                ' The match was reached only after removing the negative weekdays, so PS_ReItemCnt
                ' is told to treat those weekdays as rest.
                If intItemCntSum + intMinusCntSum = intOriginCnt _
                    And intMinusCntSum <> 0 Then
                    blnRestCntFlg = True
                End If
                ' Builds srtItemCnt one weekday at a time from srtForPattern, with the history
                ' counts and the rest flag; the delivery-type helpers below then read it.
                For intCnt As Integer = 0 To 6
                    Select Case intCnt
                        Case 0
                            Call PS_ReItemCnt(srtForPattern.Mon, srtItemCnt.Mon, srtForItemCnt, blnRestCntFlg)
                        Case 1
                            Call PS_ReItemCnt(srtForPattern.Tue, srtItemCnt.Tue, srtForItemCnt, blnRestCntFlg)
                        Case 2
                            Call PS_ReItemCnt(srtForPattern.Wed, srtItemCnt.Wed, srtForItemCnt, blnRestCntFlg)
                        Case 3
                            Call PS_ReItemCnt(srtForPattern.Thu, srtItemCnt.Thu, srtForItemCnt, blnRestCntFlg)
                        Case 4
                            Call PS_ReItemCnt(srtForPattern.Fri, srtItemCnt.Fri, srtForItemCnt, blnRestCntFlg)
                        Case 5
                            Call PS_ReItemCnt(srtForPattern.Sat, srtItemCnt.Sat, srtForItemCnt, blnRestCntFlg)
                        Case 6
                            Call PS_ReItemCnt(srtForPattern.Sun, srtItemCnt.Sun, srtForItemCnt, blnRestCntFlg)
                    End Select
                Next intCnt

                ' The history's delivery type for this date picks the helper that turns srtItemCnt
                ' into the count for this day. Gentei assigns nothing, so intDeliveryItemCnt keeps
                ' its earlier value.
                Select Case clsContractRireki.GF_GetRirekiDeliveryType(GF_DateToInt(dteCntMotome, enuChangeYMD.ChangeYYYYMMDD), 0)
                    Case enuKadouType.Gentei
                    Case enuKadouType.tob_EveryWeek
                        intDeliveryItemCnt = PF_EveryWeekFromDeliveryChange(dteCntMotome, clsContract, srtItemCnt)
                    Case enuKadouType.tob_AnotherWeek
                        intDeliveryItemCnt = PF_AnotherWeekFromDeliveryChange(dteCntMotome, clsContract, 1, srtItemCnt, clsContractRireki)
                    Case enuKadouType.tob_ReservedWeek
                        ' dteStopYMD stays at its initial value in this function.
                        intDeliveryItemCnt = PF_ReservedWeekFromDeliveryChange(dteCntMotome, clsContract, clsContractRireki.GF_GetRirekiDeliveryTypeData(GF_DateToInt(dteCntMotome, enuChangeYMD.ChangeYYYYMMDD), 0), dteStopYMD, srtItemCnt)
                    Case enuKadouType.tob_TwoWeekLater
                        intDeliveryItemCnt = PF_AnotherWeekFromDeliveryChange(dteCntMotome, clsContract, 2, srtItemCnt, clsContractRireki)
                    Case enuKadouType.tob_ThreeWeekLater
                        intDeliveryItemCnt = PF_AnotherWeekFromDeliveryChange(dteCntMotome, clsContract, 3, srtItemCnt, clsContractRireki)
                    Case enuKadouType.tob_FourWeekLater
                        intDeliveryItemCnt = PF_AnotherWeekFromDeliveryChange(dteCntMotome, clsContract, 4, srtItemCnt, clsContractRireki)
                End Select

                ' Same stop rule as above: a non-holiday delivery day ends the walk without adding
                ' its count, and a holiday adds its count and the walk continues.
                If intDeliveryItemCnt <> 0 Then
                    If GF_ChkTodayIsHoliday(dteCntMotome) = False Then
                        Exit Do
                    End If
                    Select Case intHolidayType
                        Case 0
                        Case 1
                        Case 2
                            intGoukeiItemCnt = intGoukeiItemCnt + intDeliveryItemCnt
                        Case 3
                            intGoukeiItemCnt = intGoukeiItemCnt + intDeliveryItemCnt
                        Case Else
                            'No Use
                    End Select
                    '20170330 ADD START
                    '停止日チェック
                    If blnTeishiHiFlg = True Then
                        '停止日
                        If clsContract.RestStartYMD <= dteCntMotome And clsContract.RestEndYMD >= dteCntMotome Then
                            intGoukeiItemCnt = 0
                        End If
                    Else
                        '停止日
                        If clsContractRireki.GF_GetRirekiRestInfo(GF_DateToInt(dteCntMotome, enuChangeYMD.ChangeYYYYMMDD), 0) = True Then
                            intGoukeiItemCnt = 0
                        End If
                    End If
                    '20170330 ADD END
                End If

                ' This step only runs on the matched branch; the mismatch branch above moves the
                ' date itself.
                If intHolidayType = 2 Then
                    dteCntMotome = DateAdd(DateInterval.Day, 1, dteCntMotome)
                Else
                    dteCntMotome = DateAdd(DateInterval.Day, -1, dteCntMotome)
                End If
            End If
        Loop

        ' Returns 0 when no holiday delivery is found before a business delivery day or the end of
        ' the contract range.
        Return intGoukeiItemCnt

    End Function

    'メインの商品情報の融通分、振替を含めた配送開始日を返す
    Private Function PF_GetMainDeliStartYMD(ByVal intContractID As Integer) As Integer
        ' Opens its own connection, reads the history rows for the contract and closes the
        ' connection on every exit path.
        Dim clsDB As New clsDB
        Dim objRireki As Odbc.OdbcDataReader = Nothing
        Dim strSQL As String
        Dim intDeliveryStartYMD As Integer = 0

        ' Selects rows whose AddNewFlg is 0 or 2 with the add-item action, or 1 or 2 with the
        ' change-item action, ordered by RirekiID. intContractID is an Integer, so only digits are
        ' concatenated into the SQL.
        strSQL = " SELECT "
        strSQL = strSQL & " TblContractRireki.DeliveryStartYMD "
        strSQL = strSQL & " FROM TblContractRireki "
        strSQL = strSQL & " WHERE TblContractRireki.ContractID = " & intContractID
        strSQL = strSQL & " AND (((TblContractRireki.AddNewFlg = 0 OR TblContractRireki.AddNewFlg = 2) "
        strSQL = strSQL & " AND TblContractRireki.ActionID = " & CON_MNU_ADD_ITEM & ") "
        strSQL = strSQL & " OR ((TblContractRireki.AddNewFlg = 1 OR TblContractRireki.AddNewFlg = 2) "
        strSQL = strSQL & " AND TblContractRireki.ActionID = " & CON_MNU_CHANGE_ITEM & ")) "
        strSQL = strSQL & " ORDER BY TblContractRireki.RirekiID "

        ' If the connection cannot be opened, it is closed and 0 is returned, the same value as
        ' "no rows".
        If clsDB.GF_DBOpen = False Then
            clsDB.GS_DBClose()
            Return 0
        End If

        '読み込む
        If clsDB.GF_DBReader(strSQL, objRireki, CType(-1, CommandBehavior)) = False Then
            clsDB.GS_DRClose(objRireki)
            clsDB.GS_DBClose()
            Return 0
        End If

        ' Each row overwrites the value, so the result is the DeliveryStartYMD of the matching row
        ' with the highest RirekiID.
        Do While objRireki.Read = True
            intDeliveryStartYMD = objRireki("DeliveryStartYMD")
        Loop

        clsDB.GS_DRClose(objRireki)
        clsDB.GS_DBClose()

        ' Returns 0 when no row matches or the read fails.
        Return intDeliveryStartYMD

    End Function

    '前の要素を返す
    Private Function PS_GetFrontIndex(ByVal dteYMD As Date) As Integer
        ' Works on the daily list of the current contract (p_intDataInx), which DayAdd keeps
        ' sorted by date.
        Dim dteWork As Date
        Dim intFrontIndex As Integer = -1

        ' Stops at the first entry on or after dteYMD, which relies on that sort. The last earlier
        ' entry that has items and is not the second of a double delivery wins, and -1 means none
        ' exists.
        For intCnt As Integer = 0 To p_usrContract(p_intDataInx).intDataCnt - 1
            dteWork = GF_IntToDate(p_usrContract(p_intDataInx).usrDaily(intCnt).intYmd)
            If dteWork >= dteYMD Then
                Exit For
            End If

            If p_usrContract(p_intDataInx).usrDaily(intCnt).intItemCnt <> 0 And p_usrContract(p_intDataInx).usrDaily(intCnt).intDoubleDeliveryFLG <> enuDoubleDeliveryFLGType.Double Then
                '重複している日の2つめは処理対象外
                intFrontIndex = intCnt
            End If
        Next

        Return intFrontIndex

    End Function

    'p_strYM を基準にして、請求期間開始日付と終了日付を求める
    Private Sub PS_GetStartAndEndDate(ByRef dteStartDate As Date, ByRef dteEndDate As Date, ByVal clsSime As clsDaityoSime)

        ' Expects p_strYM as yyyymm: the first four characters give the year and the last two give
        ' the month.
        Dim strDate As String
        Dim intMonthEnd As Integer

        strDate = Left(p_strYM, 4) & "/" & Right(p_strYM, 2)
        intMonthEnd = PF_MonthEnd(p_strYM)

        '初めの日付を取得する
        If p_intSeikyuSime >= 30 Then
            ' A closing day of 30 or more means the calendar month. Example: 201106 gives
            ' 2011/06/01 to 2011/06/30.
            dteStartDate = CDate(strDate & "/1")

            dteEndDate = CDate(strDate & "/" & intMonthEnd)

        Else
            ' A closing day below 30 runs from the day after the closing day in the previous month
            ' to the closing day in this month. Example: 201106 with closing day 25 gives
            ' 2011/06/26 minus one month, 2011/05/26, to 2011/06/25.
            dteStartDate = DateAdd(DateInterval.Month, -1, CDate(strDate & "/" & p_intSeikyuSime + 1))
            dteEndDate = CDate(strDate & "/" & p_intSeikyuSime)

        End If

        ' Clamps the period to the closing range. The start is always clamped, and the end is
        ' clamped only when SimeEndYMD is set.
        If dteStartDate < clsSime.SimeStartYMD Then dteStartDate = clsSime.SimeStartYMD
        '20160913 Mod START NOTE：締め終了日チェック変更
        If dteEndDate > clsSime.SimeEndYMD And clsSime.SimeEndYMD <> Nothing Then dteEndDate = clsSime.SimeEndYMD
        '20160913 Mod END

    End Sub

    'Overloads:
    Private Sub PS_GetStartAndEndDate(ByVal strYM As String, ByRef dteStartDate As Date, ByRef dteEndDate As Date, ByVal clsSime As clsDaityoSime)

        ' Same rules as the version above, but for the given strYM instead of p_strYM.
        Dim strDate As String
        Dim intMonthEnd As Integer

        strDate = Left(strYM, 4) & "/" & Right(strYM, 2)
        intMonthEnd = PF_MonthEnd(strYM)

        '初めの日付を取得する
        If p_intSeikyuSime >= 30 Then
            dteStartDate = CDate(strDate & "/1")


            dteEndDate = CDate(strDate & "/" & intMonthEnd)
        Else
            ' Here the start day comes from clsSime.SeikyuSime, while the branch test and the end
            ' day use p_intSeikyuSime.
            dteStartDate = DateAdd(DateInterval.Month, -1, CDate(strDate & "/" & clsSime.SeikyuSime + 1))
            dteEndDate = CDate(strDate & "/" & p_intSeikyuSime)

        End If

        If dteStartDate < clsSime.SimeStartYMD Then dteStartDate = clsSime.SimeStartYMD
        '20160913 Mod START NOTE：締め終了日チェック変更
        If dteEndDate > clsSime.SimeEndYMD And clsSime.SimeEndYMD <> Nothing Then dteEndDate = clsSime.SimeEndYMD
        '20160913 Mod END

    End Sub

    'p_strYM を基準にして、先月の請求期間開始日付と終了日付を求める
    Private Sub PS_GetPrevStartAndEndDate(ByRef dteStartDate As Date, ByRef dteEndDate As Date, ByVal clsSime As clsDaityoSime)

        Dim strDate As String
        Dim intMonthEnd As Integer

        strDate = Left(p_strYM, 4) & "/" & Right(p_strYM, 2)
        ' Moves the base month back one month before applying the same rules as
        ' PS_GetStartAndEndDate.
        strDate = Format(DateAdd(DateInterval.Month, -1, CDate(strDate & "/01")), "")
        ' The month-end day count is taken from p_strYM, not from the shifted month.
        intMonthEnd = PF_MonthEnd(p_strYM)

        '指定日付があらわす月の先月初めの日付を取得する
        If p_intSeikyuSime >= 30 Then
            dteStartDate = CDate(strDate & "/1")
            dteEndDate = CDate(strDate & "/" & intMonthEnd)

        Else
            dteStartDate = DateAdd(DateInterval.Month, -1, CDate(strDate & "/" & p_intSeikyuSime + 1))
            dteEndDate = CDate(strDate & "/" & p_intSeikyuSime)

        End If

        ' The same clamp to the closing range as in PS_GetStartAndEndDate.
        If dteStartDate < clsSime.SimeStartYMD Then dteStartDate = clsSime.SimeStartYMD
        '20160913 Mod START NOTE：締め終了日チェック変更
        If dteEndDate > clsSime.SimeEndYMD And clsSime.SimeEndYMD <> Nothing Then dteEndDate = clsSime.SimeEndYMD
        '20160913 Mod END

    End Sub

    'p_strYM を基準にして、来月の請求期間開始日付と終了日付を求める。
    Private Sub PS_GetNextStartAndEndDate(ByRef dteStartDate As Date, ByRef dteEndDate As Date, ByVal clsSime As clsDaityoSime)

        Dim strDate As String
        Dim intMonthEnd As Integer

        '指定日付があらわす月の来月初めの日付を取得する
        strDate = Left(p_strYM, 4) & "/" & Right(p_strYM, 2)
        ' Moves the base month forward one month; the period rules and the clamp below are the
        ' same as in PS_GetStartAndEndDate.
        strDate = Format(DateAdd(DateInterval.Month, 1, CDate(strDate & "/01")), "")
        ' As in the previous-month version, the month-end day count comes from p_strYM.
        intMonthEnd = PF_MonthEnd(p_strYM)

        If p_intSeikyuSime >= 30 Then
            dteStartDate = CDate(strDate & "/1")
            dteEndDate = CDate(strDate & "/" & intMonthEnd)

        Else
            dteStartDate = DateAdd(DateInterval.Month, -1, CDate(strDate & "/" & p_intSeikyuSime + 1))
            dteEndDate = CDate(strDate & "/" & p_intSeikyuSime)

        End If

        If dteStartDate < clsSime.SimeStartYMD Then dteStartDate = clsSime.SimeStartYMD
        '20160913 Mod START NOTE：締め終了日チェック変更
        If dteEndDate > clsSime.SimeEndYMD And clsSime.SimeEndYMD <> Nothing Then dteEndDate = clsSime.SimeEndYMD
        '20160913 Mod END

    End Sub

    '配送数を返す
    Private Function PF_EveryWeek(ByVal dteNowDate As Date, ByVal clsContract As clsDaityoContract) As Integer

        ' With Sunday as the first day, Weekday returns 1 for Sunday through 7 for Saturday, and
        ' each value maps to the contract's count for that weekday.
        Select Case Weekday(dteNowDate, FirstDayOfWeek.Sunday)
            Case 2 '月曜日
                Return clsContract.Mon

            Case 3 '火曜日
                Return clsContract.Tue

            Case 4 '水曜日
                Return clsContract.Wed

            Case 5 '木曜日
                Return clsContract.Thu

            Case 6 '金曜日
                Return clsContract.Fri

            Case 7 '土曜日
                Return clsContract.Sat

            Case 1 '日曜日
                Return clsContract.Sun
        End Select

    End Function

    '週間隔パターンの場合の振分
    Private Function PF_AnotherWeek(ByVal dteNowDate As Date, ByVal clsContract As clsDaityoContract, ByVal intAidaWeek As Integer, Optional ByVal clsContractRireki As clsDaityoContractRireki = Nothing) As Integer

        Dim intModAns As Integer
        Dim intDateDiff As Integer

        If clsContractRireki Is Nothing Then
            ' Days elapsed since the contract start. The callers here only pass dates on or after
            ' StartYMD, so the difference is not negative.
            intDateDiff = DateDiff(DateInterval.Day, clsContract.StartYMD, dteNowDate, FirstDayOfWeek.Sunday)
        Else
            ' When a history object is given, the count starts from the delivery-pattern start day
            ' in force on dteNowDate.
            intDateDiff = DateDiff(DateInterval.Day, GF_IntToDate(clsContractRireki.GF_GetDeliPatternStartDay(GF_DateToInt(dteNowDate, enuChangeYMD.ChangeYYYYMMDD))), dteNowDate, FirstDayOfWeek.Sunday)

        End If

        ' The cycle length is 7 × (intAidaWeek + 1) days, and only its first seven days deliver.
        ' Example: with intAidaWeek 1 the cycle is 14, so a difference of 15 gives 1 and delivers,
        ' while 9 gives 9 and returns 0.
        intModAns = intDateDiff Mod (7 + (7 * intAidaWeek))

        If intModAns < 7 Then
            If clsContractRireki Is Nothing Then
                Select Case Weekday(dteNowDate, FirstDayOfWeek.Sunday)
                    Case 2 '月曜日
                        Return clsContract.Mon

                    Case 3 '火曜日
                        Return clsContract.Tue

                    Case 4 '水曜日
                        Return clsContract.Wed

                    Case 5 '木曜日
                        Return clsContract.Thu

                    Case 6 '金曜日
                        Return clsContract.Fri

                    Case 7 '土曜日
                        Return clsContract.Sat

                    Case 1 '日曜日
                        Return clsContract.Sun
                End Select
            Else
                ' With a history object, the count comes from the history for that date, whatever
                ' the weekday.
                Return clsContractRireki.GF_GetRirekiItemCnt(GF_DateToInt(dteNowDate, enuChangeYMD.ChangeYYYYMMDD))
            End If
        Else
            Return 0
        End If
    End Function

    '指定週パターンの場合の振分
    Private Function PF_ReservedWeek(ByVal dteNowDate As Date, ByVal clsContract As clsDaityoContract, ByVal dteStartYMD As Date, Optional ByVal clsContractRireki As clsDaityoContractRireki = Nothing) As Integer
        ' clsContract.PatternData 月内の指定週を示す
        Dim intMainbi As Integer
        Dim intShuAns As Integer

        ' Week of the month = (day − 1) \ 7 + 1, so days 1–7 are week 1 and days 29–31 are week 5.
        ' Example: day 15 gives 14 \ 7 + 1 = 3.
        intMainbi = DateAndTime.Day(dteNowDate)
        intMainbi = intMainbi - 1
        intShuAns = CInt((intMainbi \ 7)) + 1        '当月の何週目かを求める
        ' InStr tests whether the week digit appears anywhere in PatternData; for example "13"
        ' matches weeks 1 and 3. dteStartYMD is not read.
        If InStr(clsContract.PatternData, CStr(intShuAns)) > 0 Then
            If clsContractRireki Is Nothing Then
                Select Case Weekday(dteNowDate, FirstDayOfWeek.Sunday)
                    Case 2 '月曜日
                        Return clsContract.Mon

                    Case 3 '火曜日
                        Return clsContract.Tue

                    Case 4 '水曜日
                        Return clsContract.Wed

                    Case 5 '木曜日
                        Return clsContract.Thu

                    Case 6 '金曜日
                        Return clsContract.Fri

                    Case 7 '土曜日
                        Return clsContract.Sat

                    Case 1 '日曜日
                        Return clsContract.Sun
                End Select
            Else
                Return clsContractRireki.GF_GetRirekiItemCnt(GF_DateToInt(dteNowDate, enuChangeYMD.ChangeYYYYMMDD))
            End If
        Else
            Return 0
        End If

    End Function

#Region "データの追加"

    Public Sub GS_AddContract(ByVal intContractID As Integer)
        ' Appends one contract and moves the cursor onto it. Example: with p_intDataCnt 0, ReDim
        ' Preserve to upper bound 0 makes one element, and the count becomes 1.
        p_intDataInx = p_intDataCnt

        ReDim Preserve p_usrContract(p_intDataCnt)
        p_intDataCnt = p_usrContract.Length

        p_usrContract(p_intDataInx).intContractID = intContractID

    End Sub

    Public Sub DayAdd(ByVal strYmd As String)
        ' Appends a daily entry to the current contract and fills its date and its Sunday-based
        ' weekday from strYmd. Option Strict Off lets the string go into the integer field.
        p_usrContract(p_intDataInx).intDataInx = p_usrContract(p_intDataInx).intDataCnt

        ReDim Preserve p_usrContract(p_intDataInx).usrDaily(p_usrContract(p_intDataInx).intDataCnt)
        p_usrContract(p_intDataInx).intDataCnt = p_usrContract(p_intDataInx).usrDaily.Length
        p_usrContract(p_intDataInx).usrDaily(p_usrContract(p_intDataInx).intDataInx).intYmd = strYmd
        p_usrContract(p_intDataInx).usrDaily(p_usrContract(p_intDataInx).intDataInx).intWeekDay = Weekday(GF_IntToDate(strYmd))

        'ソート処理
        Call PS_SortYMD()

        ' Sorting can move the new entry, so its index is found again by date and intDataInx
        ' points to it.
        p_usrContract(p_intDataInx).intDataInx = PF_DaySearch(strYmd)

    End Sub

    Public Sub DayAdd()
        ' Appends an empty daily entry to the current contract and points intDataInx at it. Unlike
        ' the version above, it does not sort.
        p_usrContract(p_intDataInx).intDataInx = p_usrContract(p_intDataInx).intDataCnt


        ReDim Preserve p_usrContract(p_intDataInx).usrDaily(p_usrContract(p_intDataInx).intDataCnt)
        p_usrContract(p_intDataInx).intDataCnt = p_usrContract(p_intDataInx).usrDaily.Length

    End Sub

#End Region

#Region "データの移動"

    Public Sub NextData()
        ' The check runs before the increment, so the cursor can reach p_intDataCnt, one past the
        ' last element.
        If p_intDataInx >= p_intDataCnt Then
            Throw New ArgumentOutOfRangeException
        End If
        p_intDataInx = p_intDataInx + 1

    End Sub

    Public Sub PrevData()
        ' The check runs before the decrement, so the cursor can reach -1.
        If p_intDataInx < 0 Then
            Throw New ArgumentOutOfRangeException
        End If
        p_intDataInx = p_intDataInx - 1
    End Sub

    Public Sub FirstData()
        p_intDataInx = 0
    End Sub

    Public Sub LastData()
        ' With no contracts added, this sets the cursor to -1.
        p_intDataInx = p_intDataCnt - 1
    End Sub

#End Region

#Region "データの検索"

    Private Function PF_IDSearch(ByVal intID As Integer) As Integer

        ' Linear search that returns the index of the first contract with this ID, or -1 when none
        ' matches.
        For intCnt As Integer = 0 To p_intDataCnt - 1
            If p_usrContract(intCnt).intContractID = intID Then
                Return intCnt
            End If
        Next intCnt

        Return -1
    End Function

#End Region

End Class
