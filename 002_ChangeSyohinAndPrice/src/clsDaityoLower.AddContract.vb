' Rebuilds the per-day delivery entries of one contract for the period taken from clsSime, writing
' them into p_usrContract(p_intDataInx).usrDaily and copying the contract's linkage ID and product
' fields into the current-product properties. GS_AddContractToNohin walks each day from the period
' start to its end and gets that day's quantity from the contract's pattern, or from the history
' in effect on that day when a history object is passed. It stores quantity, price, the change
' flag and a delivery flag in the day's slot, adding the slot if it is absent. On holidays the
' quantity is kept, dropped, added to the previous active day, or carried to the next delivery
' day. A closing pass then adds holiday quantities from outside the period to the last or first
' active entry. During a rest period intItemCnt is zeroed while intPItemCnt keeps the quantity.
Partial Public Class clsDaityoLower

#Region "誰用？"

    '---------------------------------------------------------------------------------------------------------
    ' 関数／サブルーチン名 : GS_AddContractToNohin()   クラスの呼出しあり
    ' 関数／サブルーチン機能 : 現在選択している契約を納品男に登録します
    ' 　→休止情報を更新した場合に使用
    '---------------------------------------------------------------------------------------------------------
    Public Sub GS_AddContractToNohin(ByVal clsContract As clsDaityoContract, ByVal clsSime As clsDaityoSime, ByVal intDeliveryID As Integer, Optional ByVal clsContractRireki As clsDaityoContractRireki = Nothing)
        Dim dtmStart As Date
        Dim dtmWork As Date
        Dim dtmEnd As Date

        Dim intItemCnt As Integer
        Dim intPItemCnt As Integer
        Dim intChangeInx As Integer
        Dim intFLG As Integer = 0
        Dim blnActive As Boolean
        Dim intIdx As Integer
        Dim intHolidayType As Integer

        '納品データをすべて削除
        Call GS_AddContract(clsContract.ContractID)

        '連携ID
        RenkeiID = clsContract.RenkeiID

        '商品名
        SyohinName = clsContract.SyohinNameR

        '商品ID
        SyohinID = clsContract.SyohinID

        '商品レコードID
        SyohinRecordID = clsContract.SyohinRecordID
        ' The tax category and the delivery ID passed in are stored on the contract entry itself,
        ' not per day.
        p_usrContract(p_intDataInx).intTaxKbn = clsContract.TaxKbn
        p_usrContract(p_intDataInx).intDeliveryID = intDeliveryID

        ' dtmStart and dtmEnd are filled here from clsSime, and the loop visits every day from
        ' dtmStart to dtmEnd inclusive. dtmStart is also passed on to PF_ReservedWeek.
        PS_GetStartAndEndDate(dtmStart, dtmEnd, clsSime)

        '処理の開始日を取得
        dtmWork = dtmStart
        '履歴クラスインデックス
        If clsContractRireki Is Nothing = False Then
            clsContractRireki.GS_SetRirekiInx(clsContract.ContractID)
        End If
        ' Each pass handles one day. Every path that does not exit the loop advances dtmWork by
        ' one day, either through Continue Do or at the bottom.
        Do Until dtmEnd < dtmWork
            If clsContract.SpotFlg = clsDaityoContract.enuSpot.Nomal Then
                Dim dtmCompFrom As Date
                ' 下へ行くほど優先順位が上
                If clsContractRireki Is Nothing Then
                    ' With no history, the contract start date is the lower bound. With history,
                    ' the bound is the start of the delivery pattern in effect on dtmWork,
                    ' converted to a yyyyMMdd integer and back.
                    dtmCompFrom = clsContract.StartYMD
                Else
                    dtmCompFrom = GF_IntToDate(clsContractRireki.GF_GetDeliPatternStartDay(GF_DateToInt(dtmWork, Mod_Const.enuChangeYMD.ChangeYYYYMMDD)))
                End If
                ' Days before the start bound are skipped one at a time, so no slot is created for
                ' them.
                If dtmCompFrom > dtmWork Then
                    dtmWork = DateAdd(DateInterval.Day, 1, dtmWork)
                    Continue Do
                End If
                ' A date equal to #12:00:00 AM# (the default Date) means the contract has no end.
                ' Otherwise the end day itself is excluded: with EndYMD on the 20th, the 19th is
                ' the last day processed.
                If clsContract.EndYMD <> #12:00:00 AM# And clsContract.EndYMD <= dtmWork Then
                    Exit Do
                End If
                If clsContractRireki Is Nothing Then
                    ' Pattern 1 uses PF_EveryWeek. Patterns 2, 4, 5 and 6 use PF_AnotherWeek with
                    ' 1, 2, 3 and 4 as its third argument. Pattern 3 uses PF_ReservedWeek with the
                    ' period start.
                    Select Case clsContract.Pattern
                        Case 1
                            intItemCnt = PF_EveryWeek(dtmWork, clsContract)
                        Case 2
                            intItemCnt = PF_AnotherWeek(dtmWork, clsContract, 1, Nothing)
                        Case 3
                            intItemCnt = PF_ReservedWeek(dtmWork, clsContract, dtmStart, Nothing)
                        Case 4
                            intItemCnt = PF_AnotherWeek(dtmWork, clsContract, 2, Nothing)
                        Case 5
                            intItemCnt = PF_AnotherWeek(dtmWork, clsContract, 3, Nothing)
                        Case 6
                            intItemCnt = PF_AnotherWeek(dtmWork, clsContract, 4, Nothing)
                    End Select
                Else
                    clsContractRireki.GS_SetRirekiInx(clsContract.ContractID)
                    ' The delivery type recorded in the history for that day replaces
                    ' clsContract.Pattern. For type 1 the count comes straight from the history
                    ' instead of from PF_EveryWeek.
                    Select Case clsContractRireki.GF_GetRirekiDeliveryType(GF_DateToInt(dtmWork, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0)
                        Case 1
                            intItemCnt = clsContractRireki.GF_GetRirekiItemCnt(GF_DateToInt(dtmWork, Mod_Const.enuChangeYMD.ChangeYYYYMMDD))
                        Case 2
                            intItemCnt = PF_AnotherWeek(dtmWork, clsContract, 1, clsContractRireki)
                        Case 3
                            intItemCnt = PF_ReservedWeek(dtmWork, clsContract, dtmStart, clsContractRireki)
                        Case 4
                            intItemCnt = PF_AnotherWeek(dtmWork, clsContract, 2, clsContractRireki)
                        Case 5
                            intItemCnt = PF_AnotherWeek(dtmWork, clsContract, 3, clsContractRireki)
                        Case 6
                            intItemCnt = PF_AnotherWeek(dtmWork, clsContract, 4, clsContractRireki)
                    End Select
                    '休止した日に新規が登録できてしまうため、休止日は登録しない
                    If clsContractRireki.GF_GetRirekiStopInfo(GF_DateToInt(dtmWork, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0) = True Then
                        dtmWork = DateAdd(DateInterval.Day, 1, dtmWork)
                        Continue Do
                    End If
                End If
                '休日登録対応
                If GF_ChkTodayIsHoliday(dtmWork, "") = True Then
                    If clsContractRireki Is Nothing Then
                        intHolidayType = clsContract.HolidayType
                    Else
                        intHolidayType = clsContractRireki.GF_GetRirekiHolidayType(GF_DateToInt(dtmWork, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0)
                    End If
                    ' 0 keeps the quantity, 1 drops it, 2 moves it onto the previous active entry,
                    ' and 3 carries it to the next day that has a quantity.
                    Select Case intHolidayType
                        Case 0
                        Case 1
                            intItemCnt = 0
                        Case 2
                            If intItemCnt <> 0 Then
                                ' This default index is used only if the backward search below
                                ' never assigns one.
                                intChangeInx = p_usrContract(p_intDataInx).intDataInx
                                Try
                                    '２伝票同日でエラー対応。
                                    ' 対象が２伝票目であればそこから後にさかのぼって検索する
                                    blnActive = False
                                    ' The search runs back from the last entry and skips entries
                                    ' flagged 4 (holiday slots already emptied) and deleted
                                    ' entries. Example: with Mon and Tue active and Wed a holiday
                                    ' of 1 unit, Tue gets +1 and flag 2.
                                    For intIdx = p_usrContract(p_intDataInx).intDataCnt - 1 To 0 Step -1
                                        If p_usrContract(p_intDataInx).usrDaily(intIdx).intDoubleDeliveryFLG <> 4 And Not p_usrContract(p_intDataInx).usrDaily(intIdx).blnDeleteFLG Then
                                            intChangeInx = intIdx
                                            blnActive = True
                                            Exit For
                                        End If
                                    Next intIdx
                                    ' If no active entry is found, the quantity is not added
                                    ' anywhere, but the holiday slot below is still emptied.
                                    If blnActive = False Then
                                        Exit Try
                                    End If
                                    If clsContractRireki Is Nothing = True Or clsContract.SpotFlg = clsDaityoContract.enuSpot.Spot Then
                                        ' チェック追加（標準納品画面側とあわせる）
                                        If clsContract.RestStartYMD <= dtmWork And clsContract.RestEndYMD >= dtmWork Then
                                            p_usrContract(p_intDataInx).usrDaily(intChangeInx).intPItemCnt += intItemCnt
                                            ' 納品済みフラグON
                                            p_usrContract(p_intDataInx).usrDaily(intChangeInx).intDoubleDeliveryFLG = 2
                                        Else
                                            p_usrContract(p_intDataInx).usrDaily(intChangeInx).intItemCnt += intItemCnt
                                            p_usrContract(p_intDataInx).usrDaily(intChangeInx).intPItemCnt += intItemCnt
                                            ' 納品済みフラグON
                                            p_usrContract(p_intDataInx).usrDaily(intChangeInx).intDoubleDeliveryFLG = 2
                                        End If
                                    Else
                                        '休止対応
                                        If clsContractRireki.GF_GetRirekiRestInfo(p_usrContract(p_intDataInx).usrDaily(intChangeInx).intYmd, 0) = True Then
                                            p_usrContract(p_intDataInx).usrDaily(intChangeInx).intPItemCnt += intItemCnt
                                            ' 納品済みフラグON
                                            p_usrContract(p_intDataInx).usrDaily(intChangeInx).intDoubleDeliveryFLG = 2
                                        Else
                                            p_usrContract(p_intDataInx).usrDaily(intChangeInx).intItemCnt += intItemCnt
                                            p_usrContract(p_intDataInx).usrDaily(intChangeInx).intPItemCnt += intItemCnt
                                            ' 納品済みフラグON
                                            p_usrContract(p_intDataInx).usrDaily(intChangeInx).intDoubleDeliveryFLG = 2
                                        End If
                                    End If

                                Catch ex As Exception
                                    ' エラー時は何もしない
                                End Try
                                Try
                                    intChangeInx = PF_DaySearch2(Format(dtmWork, "yyyyMMdd"))
                                Catch ex As Exception
                                    Call DayAdd(Format(dtmWork, "yyyyMMdd"))
                                    intChangeInx = p_usrContract(p_intDataInx).intDataInx
                                End Try
                                If intChangeInx = -1 Then
                                    Call DayAdd(Format(dtmWork, "yyyyMMdd"))
                                    intChangeInx = p_usrContract(p_intDataInx).intDataInx
                                End If

                                ' The holiday slot is zeroed and flagged 4, which makes the
                                ' backward and forward searches skip it.
                                p_usrContract(p_intDataInx).usrDaily(intChangeInx).intItemCnt = 0
                                p_usrContract(p_intDataInx).usrDaily(intChangeInx).intPItemCnt = 0
                                p_usrContract(p_intDataInx).usrDaily(intChangeInx).decPlanPrice = 0
                                p_usrContract(p_intDataInx).usrDaily(intChangeInx).decPrice = 0
                                p_usrContract(p_intDataInx).usrDaily(intChangeInx).blnChangeFLG = True
                                p_usrContract(p_intDataInx).usrDaily(intChangeInx).intDoubleDeliveryFLG = 4

                                intItemCnt = 0
                            End If
                        Case 3
                            If intItemCnt <> 0 Then
                                ' The quantity builds up in intPItemCnt across consecutive
                                ' holidays until a day with its own quantity is written.
                                intPItemCnt += intItemCnt
                                intItemCnt = 0
                                Try
                                    intChangeInx = PF_DaySearch2(Format(dtmWork, "yyyyMMdd"))
                                Catch ex As Exception
                                    Call DayAdd(Format(dtmWork, "yyyyMMdd"))
                                    intChangeInx = p_usrContract(p_intDataInx).intDataInx
                                End Try
                                If intChangeInx = -1 Then
                                    Call DayAdd(Format(dtmWork, "yyyyMMdd"))
                                    intChangeInx = p_usrContract(p_intDataInx).intDataInx
                                End If
                                p_usrContract(p_intDataInx).usrDaily(intChangeInx).intItemCnt = 0
                                p_usrContract(p_intDataInx).usrDaily(intChangeInx).intPItemCnt = 0
                                p_usrContract(p_intDataInx).usrDaily(intChangeInx).decPlanPrice = 0
                                p_usrContract(p_intDataInx).usrDaily(intChangeInx).decPrice = 0
                                p_usrContract(p_intDataInx).usrDaily(intChangeInx).blnChangeFLG = True
                                p_usrContract(p_intDataInx).usrDaily(intChangeInx).intDoubleDeliveryFLG = 4
                                ' intFLG stays 3 until the next write, which stamps it on that day
                                ' and resets it. Example: Mon is a holiday with 2, Tue has 1; Tue
                                ' is written with 3 in both counts and flag 3.
                                intFLG = 3
                            End If
                    End Select
                End If
            Else
                ' A spot contract produces one delivery only, on SpotYMD, with the contract's item
                ' count.
                If dtmWork <> clsContract.SpotYMD Then
                    dtmWork = DateAdd(DateInterval.Day, 1, dtmWork)
                    Continue Do
                End If
                intItemCnt = clsContract.ItemCnt
            End If

            ' Days with no quantity are left untouched. A carried intPItemCnt waits until a day
            ' with a quantity comes up.
            If intItemCnt <> 0 Then
                Try
                    intChangeInx = PF_DaySearch2(Format(dtmWork, "yyyyMMdd"))
                Catch ex As Exception
                    Call DayAdd(Format(dtmWork, "yyyyMMdd"))
                    intChangeInx = p_usrContract(p_intDataInx).intDataInx
                End Try
                If intChangeInx = -1 Then
                    Call DayAdd(Format(dtmWork, "yyyyMMdd"))
                    intChangeInx = p_usrContract(p_intDataInx).intDataInx
                End If

                ' Without history, or for a spot contract, the contract's own price and rest range
                ' apply.
                If clsContractRireki Is Nothing Or clsContract.SpotFlg = clsDaityoContract.enuSpot.Spot Then
                    ' チェック追加（標準納品画面側とあわせる）
                    If clsContract.RestStartYMD <= dtmWork And clsContract.RestEndYMD >= dtmWork Then
                        ' During rest the actual count is 0, but intPItemCnt still records the
                        ' quantity, carry included.
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).intItemCnt = 0
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).intPItemCnt = intItemCnt + intPItemCnt
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).decPlanPrice = clsContract.Price
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).decPrice = clsContract.Price
                        ' ースフラグON!
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).blnChangeFLG = True
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).intDoubleDeliveryFLG = intFLG
                    Else

                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).intItemCnt = intItemCnt + intPItemCnt
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).intPItemCnt = intItemCnt + intPItemCnt
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).decPlanPrice = clsContract.Price
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).decPrice = clsContract.Price
                        ' ースフラグON!
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).blnChangeFLG = True
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).intDoubleDeliveryFLG = intFLG
                    End If
                Else
                    '休止対応
                    If clsContractRireki.GF_GetRirekiRestInfo(GF_DateToInt(dtmWork, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0) = True Then
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).intItemCnt = 0
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).intPItemCnt = intItemCnt + intPItemCnt
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).decPlanPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dtmWork, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0)
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).decPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dtmWork, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0)
                        ' ースフラグON!
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).blnChangeFLG = True
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).intDoubleDeliveryFLG = intFLG
                    Else
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).intItemCnt = intItemCnt + intPItemCnt
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).intPItemCnt = intItemCnt + intPItemCnt
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).decPlanPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dtmWork, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0)
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).decPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dtmWork, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0)
                        ' ースフラグON!
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).blnChangeFLG = True
                        p_usrContract(p_intDataInx).usrDaily(intChangeInx).intDoubleDeliveryFLG = intFLG
                    End If
                End If
                ' The carry, count and flag are cleared only after a write, so carried holiday
                ' quantities reach exactly one later day.
                intPItemCnt = 0
                intItemCnt = 0
                intFLG = 0
            End If

            dtmWork = DateAdd(DateInterval.Day, 1, dtmWork)
        Loop
        '休日登録対応
        '締めた変に 休日の前後に納品済みがある場合は以下で反映を行っている
        'デフォルト締め日時では、休日鉄板納品が反映されないバグがあるため対応
        Try
            ' In the history case, the holiday type is read for the date of the last usrDaily
            ' element. The search below instead starts from intDataCnt - 1.
            If clsContractRireki Is Nothing Then
                intHolidayType = clsContract.HolidayType
            Else
                'InxはTo指定で読み込んでいるから最後１つを指定して取得してください
                intHolidayType = clsContractRireki.GF_GetRirekiHolidayType(p_usrContract(p_intDataInx).usrDaily(p_usrContract(p_intDataInx).usrDaily.Length - 1).intYmd, 0)
            End If
            '前倒し
            If intHolidayType = 2 Then
                Dim blnTarget As Boolean
                Dim intData As Integer
                blnTarget = False
                intChangeInx = p_usrContract(p_intDataInx).intDataCnt - 1
                If clsContractRireki Is Nothing Then
                    ' The holiday quantity is looked up from the date of the last entry by
                    ' position. The next lines choose the last active entry to receive it.
                    intItemCnt = PF_GetNextPrevHolidayDelivery(clsContract, GF_IntToDate(p_usrContract(p_intDataInx).usrDaily(intChangeInx).intYmd), intHolidayType, Nothing)
                Else
                    intItemCnt = PF_GetNextPrevHolidayDelivery(clsContract, GF_IntToDate(p_usrContract(p_intDataInx).usrDaily(intChangeInx).intYmd), intHolidayType, clsContractRireki)
                End If
                For intData = p_usrContract(p_intDataInx).intDataCnt - 1 To 0 Step -1
                    If p_usrContract(p_intDataInx).usrDaily(intData).intDoubleDeliveryFLG <> 4 And Not p_usrContract(p_intDataInx).usrDaily(intData).blnDeleteFLG Then
                        intChangeInx = intData
                        blnTarget = True
                        Exit For
                    End If
                Next intData

                If blnTarget = False Then
                    Exit Sub
                End If

                If intItemCnt <> 0 Then
                    p_usrContract(p_intDataInx).usrDaily(intChangeInx).intItemCnt += intItemCnt
                    p_usrContract(p_intDataInx).usrDaily(intChangeInx).intPItemCnt += intItemCnt
                    ' 納品済みフラグON
                    p_usrContract(p_intDataInx).usrDaily(intChangeInx).intDoubleDeliveryFLG = 2
                End If

            End If
            '後倒し
            If clsContractRireki Is Nothing Then
                intHolidayType = clsContract.HolidayType
            Else
                ' For carry-forward, the history's holiday type is read at the first entry's date.
                intHolidayType = clsContractRireki.GF_GetRirekiHolidayType(p_usrContract(p_intDataInx).usrDaily(0).intYmd, 0)
            End If

            If intHolidayType = 3 Then
                Dim blnTarget As Boolean
                Dim intData As Integer
                blnTarget = False
                If clsContractRireki Is Nothing Then
                    ' The quantity is looked up from the first entry's date and added to the first
                    ' active entry, found by a forward scan, with flag 3.
                    intItemCnt = PF_GetNextPrevHolidayDelivery(clsContract, GF_IntToDate(p_usrContract(p_intDataInx).usrDaily(0).intYmd), intHolidayType, Nothing)
                Else
                    intItemCnt = PF_GetNextPrevHolidayDelivery(clsContract, GF_IntToDate(p_usrContract(p_intDataInx).usrDaily(0).intYmd), intHolidayType, clsContractRireki)
                End If
                For intData = 0 To p_usrContract(p_intDataInx).intDataCnt - 1
                    If p_usrContract(p_intDataInx).usrDaily(intData).intDoubleDeliveryFLG <> 4 And Not p_usrContract(p_intDataInx).usrDaily(intData).blnDeleteFLG Then
                        intChangeInx = intData
                        blnTarget = True
                        Exit For
                    End If
                Next intData

                If blnTarget = False Then
                    Exit Sub
                End If

                If intItemCnt <> 0 Then
                    p_usrContract(p_intDataInx).usrDaily(intChangeInx).intItemCnt += intItemCnt
                    p_usrContract(p_intDataInx).usrDaily(intChangeInx).intPItemCnt += intItemCnt
                    ' 納品済みフラグON
                    p_usrContract(p_intDataInx).usrDaily(intChangeInx).intDoubleDeliveryFLG = 3
                End If

            End If
        Catch ex As Exception
            ' Any exception in this closing pass is cleared, and the method returns normally with
            ' the loop's results kept.
            Err.Clear()
        End Try
    End Sub

#End Region

End Class
