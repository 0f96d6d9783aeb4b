' Rebuilds the per-day delivery counts and prices of one contract, held in
' p_usrContract(p_intDataInx), after a product or price change, over the date range that
' PS_GetStartAndEndDate derives from clsSime. The main function first calls GS_AddContract. It
' then walks the range twice from the change start day. The first pass checks the history's
' per-weekday item counts against the original weekday pattern and returns True when they cannot
' be reconciled. The second pass maps those counts onto the new pattern through PS_ReItemCnt and
' PF_MoveItem, gets the date's delivery count from the history's delivery type, and writes it or
' shifts it by the holiday rules. Holiday counts that fall outside the range are then added to the
' last or first usable entry, and PF_GetSelectDayPrice separately reads the database history rows
' for the price in force on a given day.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.Odbc

Partial Public Class clsDaityoLower

    '==========================================================================================
    '   機能    ：契約情報内のデータを新規で作成する
    '　　　　　　　（商品変更・価格変更）
    '   説明    ：
    '   備考    ：GS_GetAllContractの後に実行する
    '==========================================================================================
    '   Arguments      ：　(IO)      clsContract         ：契約情報

    '   Return Value   ：

    '   調査    ：
    '   作成日  ：2007/12/11
    '==========================================================================================
    Public Function GS_AddContractToNohinFromDeliveryChange(ByVal clsContract As clsDaityoContract, ByVal clsSime As clsDaityoSime, ByVal clsDBInfo As clsDB, ByVal intDeliveryID As Integer, ByVal intForPattern() As Integer, ByVal intOrgPattern() As Integer, ByVal dteChangeStartDay As DateTime, ByVal clsContractRireki As clsDaityoContractRireki, ByVal intShopID As Integer) As Boolean
        ' Returns True only when the first pass finds a date whose counts fit neither
        ' reconciliation rule; otherwise it returns False, including when an exception is
        ' swallowed at the end. Assigning Nothing sets the Boolean result to False.
        GS_AddContractToNohinFromDeliveryChange = Nothing
        ' Working per-weekday counts for the new pattern. The value is declared outside the date
        ' loops, so it carries over between dates. PS_ReItemCnt fills it, and the delivery-type
        ' helpers read it.
        Dim udtPattern As WeekPattern
        Dim udtForPattern As WeekPattern
        Dim udtOrgPattern As WeekPattern

        ' Per-weekday counts read from the history for the current date. PF_GetContractInfo and
        ' PF_MoveItem rewrite these fields in place.
        Dim udtCount As WeekPattern

        Dim dteEndDay As DateTime
        Dim dteStartDay As DateTime

        Dim intIndex As Integer
        Dim intDeliverySu As Integer
        Dim intOrgDeliverySu As Integer
        Dim intMotoItemCnt As Integer
        ' Holds the count carried forward by the "one day after" holiday rule until the next date
        ' that has a delivery.
        Dim intPMotoItemCnt As Integer
        ' Index into usrDaily of the entry being changed.
        Dim intSpMotoItemCnt As Integer
        Dim intWeekChangeCnt As Integer
        Dim intWk As Integer
        Dim intPWk As Integer
        ' Double-delivery flag written with the next delivery: 3 after a carried holiday count,
        ' otherwise 0.
        Dim intPatternP As Integer
        Dim intRet As Integer
        Dim dtewk As DateTime
        Dim Ret As Integer
        ' When True, PF_MoveItem skips weekdays marked -1 instead of consuming them.
        Dim blnPlusMinus As Boolean

        intPatternP = 0
        intWeekChangeCnt = 0

        With udtPattern
            ' Both arrays must have at least seven elements, with 0 = Monday through 6 = Sunday.
            For intIndex = 0 To 6
                Select Case intIndex
                    Case 0
                        udtForPattern.Mon = intForPattern(intIndex)
                        udtOrgPattern.Mon = intOrgPattern(intIndex)
                    Case 1
                        udtForPattern.Tue = intForPattern(intIndex)
                        udtOrgPattern.Tue = intOrgPattern(intIndex)
                    Case 2
                        udtForPattern.Wed = intForPattern(intIndex)
                        udtOrgPattern.Wed = intOrgPattern(intIndex)
                    Case 3
                        udtForPattern.Thu = intForPattern(intIndex)
                        udtOrgPattern.Thu = intOrgPattern(intIndex)
                    Case 4
                        udtForPattern.Fri = intForPattern(intIndex)
                        udtOrgPattern.Fri = intOrgPattern(intIndex)
                    Case 5
                        udtForPattern.Sat = intForPattern(intIndex)
                        udtOrgPattern.Sat = intOrgPattern(intIndex)
                    Case 6
                        udtForPattern.Sun = intForPattern(intIndex)
                        udtOrgPattern.Sun = intOrgPattern(intIndex)
                End Select
            Next

            ' The sum equals the number of original delivery weekdays when the entries are 0 or 1.
            ' For example, Monday, Wednesday and Friday set to 1 gives 3.
            intOrgDeliverySu = udtOrgPattern.Mon + udtOrgPattern.Tue + _
                               udtOrgPattern.Wed + udtOrgPattern.Thu + _
                               udtOrgPattern.Fri + udtOrgPattern.Sat + _
                               udtOrgPattern.Sun

            ' The writes below go to p_usrContract(p_intDataInx), so they depend on that index
            ' pointing at this contract once this call has run. The early True return happens
            ' after this call.
            Call GS_AddContract(clsContract.ContractID)

            ' These unqualified names are not part of udtPattern, even inside the With block; they
            ' resolve to members of this class.
            RenkeiID = clsContract.RenkeiID
            SyohinName = clsContract.SyohinNameR
            SyohinID = clsContract.SyohinID
            SyohinRecordID = clsContract.SyohinRecordID

            p_usrContract(p_intDataInx).intTaxKbn = clsContract.TaxKbn
            p_usrContract(p_intDataInx).intDeliveryID = intDeliveryID
            '----------------------------------------------------------------------------
            ' 締め日を基に納品をチェック
            '----------------------------------------------------------------------------

            Call PS_GetStartAndEndDate(dteEndDay, dteStartDay, clsSime)

            ' The loop starts at dteEndDay and runs while the date is no later than dteStartDay,
            ' so dteEndDay is the earlier bound here. If dteEndDay is later than dteStartDay, the
            ' range is empty.
            dtewk = dteEndDay
            Do While dteStartDay >= dtewk

                intWk = 0
                intPWk = 0

                ' Dates before the change start are skipped without reading any history.
                If dtewk < dteChangeStartDay Then
                    dtewk = DateAdd(DateInterval.Day, 1, dtewk)
                    Continue Do
                Else
                    Call clsContractRireki.GS_GetRirekiItemCnt(GF_DateToInt(dtewk, enuChangeYMD.ChangeYYYYMMDD), intWeekChangeCnt, udtCount.Mon, udtCount.Tue, udtCount.Wed, udtCount.Thu, udtCount.Fri, udtCount.Sat, udtCount.Sun)
                End If

                ' Tallies the weekdays. intWk counts every nonzero result. intPWk goes down by one
                ' for each weekday the original pattern expects but the history gives 0 for, so
                ' intWk + intPWk is the number of weekdays with a positive count.
                For intIndex = 0 To 6

                    Select Case intIndex
                        Case 0
                            intRet = PF_GetContractInfo(udtOrgPattern.Mon, udtCount.Mon)
                        Case 1
                            intRet = PF_GetContractInfo(udtOrgPattern.Tue, udtCount.Tue)
                        Case 2
                            intRet = PF_GetContractInfo(udtOrgPattern.Wed, udtCount.Wed)
                        Case 3
                            intRet = PF_GetContractInfo(udtOrgPattern.Thu, udtCount.Thu)
                        Case 4
                            intRet = PF_GetContractInfo(udtOrgPattern.Fri, udtCount.Fri)
                        Case 5
                            intRet = PF_GetContractInfo(udtOrgPattern.Sat, udtCount.Sat)
                        Case 6
                            intRet = PF_GetContractInfo(udtOrgPattern.Sun, udtCount.Sun)
                    End Select

                    ' For example, take an original pattern of Monday, Wednesday and Friday and
                    ' counts of Monday 2, Wednesday 0 and Friday 1. Wednesday becomes -1, which
                    ' gives intWk 3 and intPWk -1.
                    If intRet > 0 Then
                        intWk = intWk + 1
                    ElseIf intRet < 0 Then
                        intWk = intWk + 1
                        intPWk = intPWk - 1
                    End If

                Next

                ' The date passes if either the nonzero count or the positive count equals the
                ' original number of delivery days. For example, adding Tuesday 1 gives 4 and 3,
                ' which passes; adding Saturday 1 as well gives 5 and 4, which returns True.
                If intWk <> intOrgDeliverySu Then
                    If intWk + intPWk <> intOrgDeliverySu Then
                        Return True
                    End If
                End If

                dtewk = DateAdd(DateInterval.Day, 1, dtewk)

            Loop


            ' Second pass over the same dates. It rereads the counts because the first pass
            ' changed udtCount in place.
            dtewk = dteEndDay

            intWk = 0
            intPWk = 0

            Do While dteStartDay >= dtewk

                If dtewk < dteChangeStartDay Then
                    dtewk = DateAdd(DateInterval.Day, 1, dtewk)
                    Continue Do
                Else
                    Call clsContractRireki.GS_GetRirekiItemCnt(GF_DateToInt(dtewk, enuChangeYMD.ChangeYYYYMMDD), intWeekChangeCnt, udtCount.Mon, udtCount.Tue, udtCount.Wed, udtCount.Thu, udtCount.Fri, udtCount.Sat, udtCount.Sun)
                End If

                ' Same tally as the first pass; it also marks the original delivery weekdays that
                ' have a count of 0 as -1 again.
                For intIndex = 0 To 6
                    Select Case intIndex
                        Case 0
                            Ret = PF_GetContractInfo(udtOrgPattern.Mon, udtCount.Mon)

                        Case 1
                            Ret = PF_GetContractInfo(udtOrgPattern.Tue, udtCount.Tue)

                        Case 2
                            Ret = PF_GetContractInfo(udtOrgPattern.Wed, udtCount.Wed)

                        Case 3
                            Ret = PF_GetContractInfo(udtOrgPattern.Thu, udtCount.Thu)

                        Case 4
                            Ret = PF_GetContractInfo(udtOrgPattern.Fri, udtCount.Fri)

                        Case 5
                            Ret = PF_GetContractInfo(udtOrgPattern.Sat, udtCount.Sat)

                        Case 6
                            Ret = PF_GetContractInfo(udtOrgPattern.Sun, udtCount.Sun)

                    End Select

                    If Ret > 0 Then
                        intWk = intWk + 1
                    ElseIf Ret < 0 Then
                        intWk = intWk + 1
                        intPWk = intPWk - 1
                    End If
                Next

                ' Plus-minus mode is used when only the positive counts match the original number
                ' of delivery days and at least one weekday was marked -1.
                If intWk + intPWk = intOrgDeliverySu Then
                    If intPWk <> 0 Then
                        blnPlusMinus = True
                    End If
                End If

                'カウンタの再計算
                For intIndex = 0 To 6

                    ' Fills each new-pattern weekday, Monday to Sunday, from the earliest unused
                    ' weekday count of the same date. Because udtCount is passed by reference,
                    ' each count is used only once per date.
                    Select Case intIndex
                        Case 0
                            Call PS_ReItemCnt(udtForPattern.Mon, udtPattern.Mon, udtCount, blnPlusMinus)
                        Case 1
                            Call PS_ReItemCnt(udtForPattern.Tue, udtPattern.Tue, udtCount, blnPlusMinus)
                        Case 2
                            Call PS_ReItemCnt(udtForPattern.Wed, udtPattern.Wed, udtCount, blnPlusMinus)
                        Case 3
                            Call PS_ReItemCnt(udtForPattern.Thu, udtPattern.Thu, udtCount, blnPlusMinus)
                        Case 4
                            Call PS_ReItemCnt(udtForPattern.Fri, udtPattern.Fri, udtCount, blnPlusMinus)
                        Case 5
                            Call PS_ReItemCnt(udtForPattern.Sat, udtPattern.Sat, udtCount, blnPlusMinus)
                        Case 6
                            Call PS_ReItemCnt(udtForPattern.Sun, udtPattern.Sun, udtCount, blnPlusMinus)
                    End Select
                Next
                ' Called for each date on or after the change start, before the stop check, so
                ' stopped dates are also passed to the delete.
                Call PS_NohinDeleteFromDeliveryChange(clsDBInfo, clsContract.ClientID, clsContract.ContractID, dtewk, intShopID)

                '一時停止かのチェック
                If clsContractRireki.GF_GetRirekiStopInfo(GF_DateToInt(dtewk, enuChangeYMD.ChangeYYYYMMDD), intWeekChangeCnt) Then
                    ' On a stopped date, no daily entry is written, and the counters are reset for
                    ' the next date.
                    dtewk = DateAdd(DateInterval.Day, 1, dtewk)
                    intWk = 0
                    intPWk = 0
                    Continue Do
                Else
                    ' Types 2, 4, 5 and 6 share one helper with the values 1 to 4. Type 3 passes
                    ' the history's type data as an integer. Any other type leaves intDeliverySu
                    ' at 0, so nothing is written.
                    Select Case clsContractRireki.GF_GetRirekiDeliveryType(GF_DateToInt(dtewk, enuChangeYMD.ChangeYYYYMMDD), intWeekChangeCnt)
                        Case 1
                            intDeliverySu = PF_EveryWeekFromDeliveryChange(dtewk, clsContract, udtPattern)
                        Case 2
                            intDeliverySu = PF_AnotherWeekFromDeliveryChange(dtewk, clsContract, 1, udtPattern, clsContractRireki)
                        Case 3
                            intDeliverySu = PF_ReservedWeekFromDeliveryChange(dtewk, clsContract, CInt(clsContractRireki.GF_GetRirekiDeliveryTypeData(GF_DateToInt(dtewk, enuChangeYMD.ChangeYYYYMMDD), intWeekChangeCnt)), dteEndDay, udtPattern)
                        Case 4
                            intDeliverySu = PF_AnotherWeekFromDeliveryChange(dtewk, clsContract, 2, udtPattern, clsContractRireki)
                        Case 5
                            intDeliverySu = PF_AnotherWeekFromDeliveryChange(dtewk, clsContract, 3, udtPattern, clsContractRireki)
                        Case 6
                            intDeliverySu = PF_AnotherWeekFromDeliveryChange(dtewk, clsContract, 4, udtPattern, clsContractRireki)
                    End Select

                    ' Holiday rule from the history: 0 delivers as usual, 1 drops the delivery, 2
                    ' moves it to an earlier entry, 3 carries it to the next delivery date. Any
                    ' other value falls through to the normal write.
                    If GF_ChkTodayIsHoliday(dtewk, "") Then
                        Select Case clsContractRireki.GF_GetRirekiHolidayType(GF_DateToInt(dtewk, enuChangeYMD.ChangeYYYYMMDD), intWeekChangeCnt)
                            Case 0
                                GoTo NEXTROOP
                            Case 1
                                ' The delivery on this holiday is discarded, and no entry is
                                ' written for the date.
                                intDeliverySu = 0
                                GoTo NEXTROOP

                            Case 2 '一日前
                                ' With nothing to move, the date is treated as an ordinary date
                                ' with no delivery.
                                If intDeliverySu = 0 Then
                                    GoTo NEXTROOP
                                End If

                                'データが無い場合は無いデータを作成する必要がある
                                intSpMotoItemCnt = p_usrContract(p_intDataInx).intDataInx

                                Try
                                    Dim blnFind As Boolean = False
                                    ' Scans backwards for the latest entry that is not flagged 4
                                    ' and not deleted. The holiday's count is added to that entry,
                                    ' and if there is none, only the placeholder below is written.
                                    For intIndex = p_usrContract(p_intDataInx).intDataCnt - 1 To 0 Step -1
                                        '取消していない日の中で
                                        If Not p_usrContract(p_intDataInx).usrDaily(intIndex).intDoubleDeliveryFLG = 4 Then
                                            If Not p_usrContract(p_intDataInx).usrDaily(intIndex).blnDeleteFLG Then
                                                '一番最後の日を変更する
                                                intSpMotoItemCnt = intIndex
                                                blnFind = True
                                                Exit For
                                            End If
                                        End If
                                    Next

                                    '該当データが無い
                                    If Not blnFind Then
                                        GoTo NOHAS1
                                    End If

                                    'ストップが入っていないかチェックする
                                    If clsContractRireki.GF_GetRirekiRestInfo(p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intYmd, 0) Then
                                        ' If the found entry's date is a rest day, only the P
                                        ' count grows. The entry is still flagged 2.
                                        p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intPItemCnt = p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intPItemCnt + intDeliverySu
                                        p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intDoubleDeliveryFLG = 2
                                        GoTo NOHAS1
                                    End If
                                    ' Otherwise both counts grow by the holiday's delivery, and
                                    ' the entry is flagged 2. Exceptions in this block are
                                    ' swallowed, and processing continues at NOHAS1.
                                    p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intItemCnt = p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intItemCnt + intDeliverySu
                                    p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intPItemCnt = p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intPItemCnt + intDeliverySu
                                    p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intDoubleDeliveryFLG = 2
                                Catch exp As System.Exception
                                End Try
' The holiday date itself then gets a zeroed entry flagged 4, with no price.
NOHAS1:
                                Try
                                    ' Find-or-create: if the search throws or returns -1, a new
                                    ' day is added, and its index is read from intDataInx.
                                    intSpMotoItemCnt = PF_DaySearch2(Format(dtewk, "yyyyMMdd"))
                                Catch ex As Exception
                                    DayAdd(Format(dtewk, "yyyyMMdd"))
                                    intSpMotoItemCnt = p_usrContract(p_intDataInx).intDataInx
                                End Try

                                If intSpMotoItemCnt = -1 Then
                                    DayAdd(Format(dtewk, "yyyyMMdd"))
                                    intSpMotoItemCnt = p_usrContract(p_intDataInx).intDataInx
                                End If

                                p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intItemCnt = 0
                                p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intPItemCnt = 0
                                p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).decPlanPrice = Nothing
                                p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).decPrice = Nothing
                                p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).blnChangeFLG = True
                                p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intDoubleDeliveryFLG = 4

                                ' Clearing the count keeps the normal write at NEXTROOP from
                                ' adding the moved delivery again.
                                intDeliverySu = 0
                                GoTo NEXTROOP

                            Case 3 '一日後
                                ' For example, if Monday is a holiday with 2 deliveries and
                                ' Tuesday has 1, Monday gets a zeroed entry flagged 4. Tuesday is
                                ' then written with 3 and flag 3. A run of such holidays keeps
                                ' adding to the carry.
                                If intDeliverySu <> 0 Then
                                    intPMotoItemCnt = intPMotoItemCnt + intDeliverySu
                                    intDeliverySu = 0
                                    Try
                                        intSpMotoItemCnt = PF_DaySearch2(Format(dtewk, "yyyyMMdd"))
                                    Catch ex As Exception
                                        DayAdd(Format(dtewk, "yyyyMMdd"))
                                        intSpMotoItemCnt = p_usrContract(p_intDataInx).intDataInx
                                    End Try
                                    If intSpMotoItemCnt = -1 Then
                                        DayAdd(Format(dtewk, "yyyyMMdd"))
                                        intSpMotoItemCnt = p_usrContract(p_intDataInx).intDataInx
                                    End If
                                    p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intItemCnt = 0
                                    p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intPItemCnt = 0
                                    p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).decPlanPrice = Nothing
                                    p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).decPrice = Nothing
                                    p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).blnChangeFLG = True
                                    p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intDoubleDeliveryFLG = 4
                                    intPatternP = 3
                                End If

                        End Select
                    End If
' Writes the date's delivery, plus any carried holiday count, into its daily entry with the
' history price. Dates with a result of 0 get no entry here.
NEXTROOP:
                    '----------------------------------------------
                    '2009/11/28   追加
                    '商品移行の場合の元納品数の計算方法を変更する
                    '----------------------------------------------
                    If intDeliverySu <> 0 Then

                        Try
                            intSpMotoItemCnt = PF_DaySearch2(Format(dtewk, "yyyyMMdd"))
                        Catch ex As Exception
                            DayAdd(Format(dtewk, "yyyyMMdd"))
                            intSpMotoItemCnt = p_usrContract(p_intDataInx).intDataInx
                        End Try

                        '該当データが無い
                        If intSpMotoItemCnt = -1 Then
                            DayAdd(Format(dtewk, "yyyyMMdd"))
                            intSpMotoItemCnt = p_usrContract(p_intDataInx).intDataInx
                        End If

                        ' On a rest day, the item count is 0 and only the P count holds the
                        ' delivery.
                        If clsContractRireki.GF_GetRirekiRestInfo(GF_DateToInt(dtewk, enuChangeYMD.ChangeYYYYMMDD), intWeekChangeCnt) Then
                            p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intItemCnt = 0
                            p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intPItemCnt = intDeliverySu + intPMotoItemCnt
                            p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).decPlanPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dtewk, enuChangeYMD.ChangeYYYYMMDD), intWeekChangeCnt)
                            p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).decPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dtewk, enuChangeYMD.ChangeYYYYMMDD), intWeekChangeCnt)
                            p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).blnChangeFLG = True
                            p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intDoubleDeliveryFLG = intPatternP

                        Else

                            p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intItemCnt = intDeliverySu + intPMotoItemCnt
                            p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intPItemCnt = intDeliverySu + intPMotoItemCnt

                            p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).decPlanPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dtewk, enuChangeYMD.ChangeYYYYMMDD), intWeekChangeCnt)
                            p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).decPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dtewk, enuChangeYMD.ChangeYYYYMMDD), intWeekChangeCnt)
                            p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).blnChangeFLG = True
                            p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intDoubleDeliveryFLG = intPatternP

                        End If

                        ' The carry and flag are used once and then reset, so later dates start
                        ' clean.
                        intPMotoItemCnt = 0
                        intDeliverySu = 0
                        intPatternP = 0
                    End If

                    dtewk = DateAdd(DateInterval.Day, 1, dtewk)
                    intWk = 0
                    intPWk = 0
                    ' intWeekChangeCnt goes back to 0 before the next date's history lookups. The
                    ' stop path does not do this reset.
                    intWeekChangeCnt = 0
                End If
            Loop


            'ノートに対応するために前へ移動した数の取得
            Try
                ' HolidayType 2 looks at the last daily entry, and 3 looks at the first. Each asks
                ' PF_GetNextPrevHolidayDeliveryFromDeliveryChange for the count moved across the
                ' range boundary.
                If clsContract.HolidayType = 2 Then
                    'ループ対策
                    Dim blnFind As Boolean = False
                    intSpMotoItemCnt = p_usrContract(p_intDataInx).intDataCnt - 1

                    intMotoItemCnt = PF_GetNextPrevHolidayDeliveryFromDeliveryChange(clsContract,
                                                                                     clsContractRireki,
                                                                                     GF_IntToDate(p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intYmd),
                                                                                     clsContract.HolidayType,
                                                                                     udtForPattern,
                                                                                     udtOrgPattern,
                                                                                     intOrgDeliverySu)

                    ' Walks backwards to the latest entry that is not flagged 4, not a rest day
                    ' and not deleted.
                    For intIndex = p_usrContract(p_intDataInx).intDataCnt - 1 To 0 Step -1
                        'ストップが入っていないかチェックする
                        If Not p_usrContract(p_intDataInx).usrDaily(intIndex).intDoubleDeliveryFLG = 4 _
                            And Not clsContractRireki.GF_GetRirekiRestInfo(p_usrContract(p_intDataInx).usrDaily(intIndex).intYmd, 0) _
                            And Not p_usrContract(p_intDataInx).usrDaily(intIndex).blnDeleteFLG Then
                            intSpMotoItemCnt = intIndex
                            blnFind = True
                            Exit For
                        End If
                    Next

                    If Not blnFind Then
                        Exit Try
                    End If

                    ' Nothing is changed when no entry qualifies or the moved count is 0.
                    If intMotoItemCnt = 0 Then
                        Exit Try
                    End If

                    ' The moved count is added to both counts, and the entry is flagged 2, as with
                    ' the in-range "one day before" rule.
                    p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intItemCnt = p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intItemCnt + intMotoItemCnt
                    p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intPItemCnt = p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intPItemCnt + intMotoItemCnt
                    p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intDoubleDeliveryFLG = 2

                ElseIf clsContract.HolidayType = 3 Then
                    'ループ対策
                    Dim blnFind As Boolean = False
                    intMotoItemCnt = PF_GetNextPrevHolidayDeliveryFromDeliveryChange(clsContract,
                                                                                     clsContractRireki,
                                                                                     GF_IntToDate(p_usrContract(p_intDataInx).usrDaily(0).intYmd),
                                                                                     clsContract.HolidayType,
                                                                                     udtForPattern,
                                                                                     udtOrgPattern,
                                                                                     intOrgDeliverySu)

                    ' Walks forwards to the earliest qualifying entry, using the same three
                    ' conditions.
                    For intIndex = 0 To p_usrContract(p_intDataInx).intDataCnt - 1
                        '二重納品になっていないか
                        'ストップが入っていないかチェックする
                        If Not p_usrContract(p_intDataInx).usrDaily(intIndex).intDoubleDeliveryFLG = 4 _
                            And Not clsContractRireki.GF_GetRirekiRestInfo(p_usrContract(p_intDataInx).usrDaily(intIndex).intYmd, 0) _
                            And Not p_usrContract(p_intDataInx).usrDaily(intIndex).blnDeleteFLG Then
                            intSpMotoItemCnt = intIndex
                            blnFind = True
                            Exit For
                        End If
                    Next

                    If Not blnFind Then
                        Exit Try
                    End If

                    ' The moved count is added, and the entry is flagged 3, matching the flag used
                    ' for carried deliveries.
                    If Not intMotoItemCnt = 0 Then
                        p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intItemCnt = p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intItemCnt + intMotoItemCnt
                        p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intPItemCnt = p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intPItemCnt + intMotoItemCnt
                        p_usrContract(p_intDataInx).usrDaily(intSpMotoItemCnt).intDoubleDeliveryFLG = 3
                    End If
                End If

            Catch exp As System.Exception
                ' Any failure in the boundary adjustment is discarded, and the function still
                ' returns False.
                Err.Clear()
            End Try

        End With

        Return False

    End Function

    '==========================================================================================
    '   機能    ：
    '　　　　　　　配達日数
    '   説明    ：
    '   備考    ：
    '==========================================================================================
    '   Arguments      ：

    '   Return Value   ：

    '   調査    ：
    '   作成日  ：2006/02/14
    '==========================================================================================
    Private Function PF_GetContractInfo(ByVal intChk As Integer, ByRef intItemCnt As Integer) As Integer

        ' Checks one weekday. If the original pattern is 1 and the count is 0, the count is set to
        ' -1 and -1 is returned; otherwise the count is returned unchanged. For example, (1, 0)
        ' gives -1, (1, 2) gives 2 and (0, 1) gives 1.
        PF_GetContractInfo = Nothing

        If intChk = 1 Then
            If intItemCnt = 0 Then
                intItemCnt = -1
                Return -1
            Else
                Return intItemCnt
            End If
        Else
            Return intItemCnt
        End If

    End Function

    '==========================================================================================
    '   機能    ：
    '　　　　　　　判定
    '   説明    ：
    '   備考    ：
    '==========================================================================================
    '   Arguments      ：

    '   Return Value   ：

    '   調査    ：
    '   作成日  ：2006/02/14
    '==========================================================================================
    Private Function PF_OneOrZero(ByVal intChk As Integer) As Integer

        ' Maps any positive value to 1 and zero or a negative value to 0.
        If intChk > 0 Then
            Return 1
        Else
            Return 0
        End If

    End Function

    '==========================================================================================
    '   機能    ：
    '　　　　　　　アイテムのカウントを数える
    '   説明    ：
    '   備考    ：
    '==========================================================================================
    '   Arguments      ：

    '   Return Value   ：

    '   調査    ：
    '   作成日  ：2006/02/14
    '==========================================================================================
    Private Sub PS_ReItemCnt(ByVal intChk As Integer, ByRef intWeek As Integer, ByRef srtItemCnt As WeekPattern, ByVal blnPlusMinus As Boolean)

        ' For a delivery weekday of the new pattern, it takes the first weekday count that
        ' PF_MoveItem accepts, from Monday on. For example, with counts Monday 2, Wednesday -1 and
        ' Friday 1, Tuesday and Thursday get 2 and 0 normally, or 2 and 1 in plus-minus mode.
        If intChk = 1 Then
            For intIndex As Integer = 0 To 6
                Select Case intIndex
                    Case 0
                        If PF_MoveItem(blnPlusMinus, intWeek, srtItemCnt.Mon) Then
                            Exit For
                        End If
                    Case 1
                        If PF_MoveItem(blnPlusMinus, intWeek, srtItemCnt.Tue) Then
                            Exit For
                        End If
                    Case 2
                        If PF_MoveItem(blnPlusMinus, intWeek, srtItemCnt.Wed) Then
                            Exit For
                        End If
                    Case 3
                        If PF_MoveItem(blnPlusMinus, intWeek, srtItemCnt.Thu) Then
                            Exit For
                        End If
                    Case 4
                        If PF_MoveItem(blnPlusMinus, intWeek, srtItemCnt.Fri) Then
                            Exit For
                        End If
                    Case 5
                        If PF_MoveItem(blnPlusMinus, intWeek, srtItemCnt.Sat) Then
                            Exit For
                        End If
                    Case 6
                        If PF_MoveItem(blnPlusMinus, intWeek, srtItemCnt.Sun) Then
                            Exit For
                        End If

                End Select
            Next
        Else
            ' Non-delivery weekdays get 0. A delivery weekday with no acceptable count keeps its
            ' value from the previous date.
            intWeek = 0
        End If
    End Sub

    Private Function PF_MoveItem(ByVal blnChk As Boolean, ByRef intWeek As Integer, ByRef intItemCnt As Integer) As Boolean

        ' The default False is the result when no count was taken.
        PF_MoveItem = Nothing

        ' Normal mode takes any nonzero count and turns a -1 marker into 0 deliveries. In both
        ' modes, the source count is cleared so it is not used twice.
        If Not blnChk Then
            If Not intItemCnt = 0 Then
                If intItemCnt = -1 Then
                    intWeek = 0
                Else
                    intWeek = intItemCnt
                End If
                intItemCnt = 0
                Return True
            End If
        Else
            ' Plus-minus mode takes only positive counts, so -1 markers are skipped.
            If intItemCnt > 0 Then
                intWeek = intItemCnt
                intItemCnt = 0
                Return True
            End If
        End If

    End Function

    '==========================================================================================
    '   機能        :   件数変更履歴より選択日に対応する契約情報を取得する
    '                  （商品変更・価格変更）
    '
    '   用途        :   値段
    '                   契約ID
    '                   選択日情報
    '                   店舗ID
    '                   履歴ID
    '   戻り値      :   値段（取得できない場合は契約情報より取得）
    '
    '   作成日      :   
    '   変更者      :   
    '   変更日      :   
    '   調査情報    :   
    '   備考        :   
    '==========================================================================================

    Private Function PF_GetSelectDayPrice(ByVal intPrice As Integer, _
                                          ByVal intContractID As Integer, _
                                          ByVal intSelectDay As Integer, _
                                          ByVal intShopID As Integer, _
                                          Optional ByVal intRirekiID As Integer = 0) As Integer

        Dim clsDB As New clsDB
        Dim drDB As OdbcDataReader = Nothing
        Dim strSQL As String

        PF_GetSelectDayPrice = 0
        ' The price passed in is the result when no history row changes it.
        PF_GetSelectDayPrice = intPrice

        strSQL = " SELECT "
        strSQL = strSQL & " TblContractRireki.AddNewFlg, "
        strSQL = strSQL & " TblContractRireki.PPrice, "
        strSQL = strSQL & " TblContractRireki.Price, "
        strSQL = strSQL & " TblContractRireki.PDeliveryStartYMD, "
        strSQL = strSQL & " TblContractRireki.DeliveryStartYMD, "
        strSQL = strSQL & " TblContractRireki.PDeliveryStopEndYMD "
        strSQL = strSQL & " FROM TblContractRireki "
        ' Selects add-item rows with AddNewFlg 0 and all price-change rows for the contract, newer
        ' than intRirekiID and for the current dealer.
        strSQL = strSQL & " WHERE ((TblContractRireki.AddNewFlg = 0 "
        strSQL = strSQL & " AND TblContractRireki.ActionID = " & CON_MNU_ADD_ITEM & ") "
        strSQL = strSQL & " OR TblContractRireki.ActionID = " & CON_MNU_CHANGE_PRICE & ") "
        strSQL = strSQL & " AND TblContractRireki.ContractID = " & intContractID
        strSQL = strSQL & " AND TblContractRireki.RirekiID > " & intRirekiID

        ' The shop filter is added only for version series "1.6". It uses the given shop when
        ' multi-based and shop 1 otherwise.
        If gstrVersionSeries = "1.6" Then
            '----------------------------------------------------------------------------
            ' 2015/03/02　商品変更　店舗ID条件追加
            '   相違リスト No.44
            '----------------------------------------------------------------------------
            If g_MltiBasedFlg = True Then
                strSQL = strSQL & " AND TblContractRireki.ShopID = " & intShopID
            Else
                strSQL = strSQL & " AND TblContractRireki.ShopID = 1"
            End If
        End If

        strSQL = strSQL & " AND TblContractRireki.HanbaitenID = " & gintHanbaitenId
        ' Rows are read in RirekiID order, and each matching row overwrites the result, so the
        ' last matching row decides the price.
        strSQL = strSQL & " ORDER BY TblContractRireki.RirekiID "

        ' A failed open or query returns 0, not the price passed in.
        If Not clsDB.GF_DBOpen() Then
            Call clsDB.GS_DBClose()
            Return 0
        End If

        If Not clsDB.GF_DBReader(strSQL, drDB, CType(-1, CommandBehavior)) Then
            Call clsDB.GS_DRClose(drDB)
            Call clsDB.GS_DBClose()
            Return 0
        End If

        If drDB.HasRows Then
            While drDB.Read

                'パターンＣ
                If drDB("AddNewFlg") <= 1 Then
                    ' Option Strict Off lets these Object column values be compared directly with
                    ' integers. When the previous start is later than the new start, the price
                    ' switches at DeliveryStartYMD.
                    If drDB("PDeliveryStartYMD") > drDB("DeliveryStartYMD") Then
                        If intSelectDay < drDB("DeliveryStartYMD") Then
                            PF_GetSelectDayPrice = drDB("PPrice")
                        ElseIf drDB("DeliveryStartYMD") <= intSelectDay Then
                            PF_GetSelectDayPrice = drDB("Price")
                        End If
                    ElseIf drDB("PDeliveryStartYMD") <= intSelectDay _
                        And intSelectDay < drDB("DeliveryStartYMD") Then
                        ' Otherwise the previous price applies from PDeliveryStartYMD up to
                        ' DeliveryStartYMD, and the new price from DeliveryStartYMD on. Days
                        ' before PDeliveryStartYMD leave the result unchanged.
                        PF_GetSelectDayPrice = drDB("PPrice")
                    ElseIf drDB("PDeliveryStartYMD") <= intSelectDay _
                        And drDB("DeliveryStartYMD") <= intSelectDay Then
                        PF_GetSelectDayPrice = drDB("Price")
                    End If
                    'パターンＢ・ＣＢ
                ElseIf drDB("DeliveryStartYMD") > drDB("PDeliveryStopEndYMD") Then
                    ' For rows with AddNewFlg above 1 whose new start is after the previous stop
                    ' end, a previous start also after that stop end skips the row. Otherwise
                    ' PPrice applies whatever the day.
                    If drDB("PDeliveryStartYMD") > drDB("PDeliveryStopEndYMD") Then
                        GoTo LSC_NEXT
                    Else
                        PF_GetSelectDayPrice = drDB("PPrice")
                    End If
                    'パターンＩＢ
                ElseIf drDB("PDeliveryStartYMD") > drDB("DeliveryStartYMD") Then
                    ' Same switch at DeliveryStartYMD as the earlier pattern, for a previous start
                    ' later than the new start.
                    If intSelectDay < drDB("DeliveryStartYMD") Then
                        PF_GetSelectDayPrice = drDB("PPrice")
                    ElseIf drDB("DeliveryStartYMD") <= intSelectDay Then
                        PF_GetSelectDayPrice = drDB("Price")
                    End If
                    'パターンＩ
                ElseIf drDB("PDeliveryStartYMD") <= intSelectDay _
                    And intSelectDay < drDB("DeliveryStartYMD") Then
                    ' Same window rule as for rows with AddNewFlg 0 or 1.
                    PF_GetSelectDayPrice = drDB("PPrice")
                ElseIf drDB("PDeliveryStartYMD") <= intSelectDay _
                    And drDB("DeliveryStartYMD") <= intSelectDay Then
                    PF_GetSelectDayPrice = drDB("Price")
                End If
LSC_NEXT:
            End While
        End If

        ' The reader and connection are closed on the normal path after all rows are read.
        Call clsDB.GS_DRClose(drDB)
        Call clsDB.GS_DBClose()

    End Function

End Class
