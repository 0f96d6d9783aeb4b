' Rebuilds the per-day delivery plan rows of one contract across one closing period. It reads the
' period bounds from the closing object, and it reads each day's delivery type, quantity, price,
' stop, rest and holiday rules from the contract history object. GS_ChangePattern walks the period
' day by day and finds or creates the contract entry and its day rows in the shared p_usrContract
' array. It writes quantities, prices and the flags intDoubleDeliveryFLG, blnChangeFLG and
' blnDeleteFLG. Holiday deliveries are kept in place, dropped, moved onto the nearest earlier live
' row, or carried forward onto the next delivering day, and a moved holiday's row stays as a
' zeroed row flagged 4. PF_GetNextPrevHolidayDelivery separately sums the counts of consecutive
' holiday days by stepping forward or backward from a given day.
Option Strict Off
Option Explicit On

Partial Public Class clsDaityoLower

    ''' <summary>
    ''' Fills plan rows from the period start, or from dteCreateStartDay when that lies inside the
    ''' period, up to and including the period end. The contract entry is looked up by ContractID
    ''' and created with its product fields when absent, unless the contract starts after the
    ''' period. Rows are only written when ContractID is above zero. Exceptions in the
    ''' holiday-moving steps are swallowed, so a day whose adjustment fails keeps whatever its row
    ''' held before.
    ''' </summary>
    Public Sub GS_ChangePattern(ByVal clsContract As clsDaityoContract _
                            , ByVal clsSime As clsDaityoSime _
                            , ByVal clsContractRireki As clsDaityoContractRireki _
                            , ByVal dteCreateStartDay As Date _
                            )
        '「●　計画データ作成」
        Dim intHolidayDeliCnt As Integer
        ' Index of the current day's row inside the entry's usrDaily array.
        Dim lngDayInx As Integer
        Dim lngContractStartInx As Integer
        ' Index of the earlier row that receives a moved holiday count, and after the walk the
        ' index of the last or first usable row.
        Dim lngTargetInx As Integer
        ' Stays 0 here; it is passed as the second argument to the rest and price lookups of the
        ' write step.
        Dim lngHolidayCnt As Integer = 0
        ' Flag copied into the next written row; set to 3 when a case-3 holiday pushes its count
        ' forward and reset to 0 after every write, so only the first delivering day after such a
        ' holiday gets it.
        Dim intDoubleFLG As Integer = 0     '1：キャンセル 2:追加 3:延長
        ' Gathers, one per line, the dates of cancelled holiday deliveries for which no earlier
        ' usable row was found.
        Dim StrMsg As String = Nothing
        Dim blnChangeFLG As Boolean
        blnChangeFLG = False

        Dim dteStartYMD As Date '絞め開始日
        Dim dteEndYMD As Date     '絞め終了日
        Dim dteTarget As Date     '処理日

        ' Fills dteStartYMD and dteEndYMD by reference from the closing object; both bound the day
        ' loop inclusively.
        Call PS_GetStartAndEndDate(dteStartYMD, dteEndYMD, clsSime)

        dteTarget = dteStartYMD

        '変更開始日が顧客見る日かそれ以降なら
        If dteCreateStartDay <> Nothing Then
            ' A start day outside the period is ignored and the whole period is rebuilt. For
            ' example, with a period from the 1st to the 31st, a start day of the 10th begins the
            ' walk at the 10th, but a start day in the next month begins it at the 1st.
            If dteCreateStartDay >= dteStartYMD And dteCreateStartDay <= dteEndYMD Then
                dteTarget = dteCreateStartDay
            End If
        End If

        ' SetKeyID runs before PF_IDSearch, which gives a negative index when the contract has no
        ' entry yet.
        SetKeyID(clsContract.ContractID)
        lngContractStartInx = PF_IDSearch(clsContract.ContractID)
        If lngContractStartInx < 0 Then
            '配列にデータが無かったら
            If clsContract.StartYMD > dteEndYMD Then
                '契約開始日が今回の絞め終了日より後ならやらない
                Exit Sub
            End If
            ' The new entry's index is read from p_intDataInx right after GS_AddContract; product,
            ' tax and delivery fields are copied only for a newly added entry, not refreshed for
            ' an existing one.
            Call GS_AddContract(clsContract.ContractID)
            lngContractStartInx = p_intDataInx
            '納品データ編集
            p_usrContract(lngContractStartInx).strSyohinCD = clsContract.SyohinCD
            p_usrContract(lngContractStartInx).strSyohinEdaCD = clsContract.SyohinEdaCD
            p_usrContract(lngContractStartInx).strSyohinName = clsContract.SyohinName
            p_usrContract(lngContractStartInx).intSyohinID = CInt(clsContract.SyohinID)
            p_usrContract(lngContractStartInx).intSyohinRecordID = CInt(clsContract.SyohinRecordID)
            p_usrContract(lngContractStartInx).intTaxKbn = clsContract.TaxKbn
            p_usrContract(lngContractStartInx).intDeliveryID = clsContract.DeliveryID
        End If

        '契約期間処理　及び　日次金額の計算
        If clsContract.ContractID > 0 Then

            ' Quantity for the current day; it stays 0 when nothing is to be written and is reset
            ' to 0 after each write.
            Dim dblItemCnt As Integer

            ' Selects this contract in the history object so the date-keyed GF_GetRireki lookups
            ' in the loop answer for it.
            clsContractRireki.GS_SetRirekiInx(clsContract.ContractID)
            ' One day per pass; every Continue Do path advances dteTarget itself, because the
            ' advance at the bottom of the loop is skipped by Continue.
            Do Until dteTarget > dteEndYMD


                ' Normal contracts take quantities from the history day by day; spot contracts act
                ' only on SpotYMD.
                If clsContract.SpotFlg = clsDaityoContract.enuSpot.Nomal Then
                    Dim dteTargetWork As Date      '休止処理でややこしくなった人
                    dteTargetWork = GF_IntToDate(clsContractRireki.GF_GetDeliPatternStartDay(GF_DateToInt(dteTarget, Mod_Const.enuChangeYMD.ChangeYYYYMMDD)))

                    ' Days before the pattern change start the history returns for that date are
                    ' skipped without touching their rows; dates go to the history as yyyyMMdd
                    ' integers.
                    If dteTargetWork > dteTarget Then
                        'セットされた一番大きい変更開始日より小さかったら台帳已前なので見ない
                        dteTarget = Microsoft.VisualBasic.DateAdd(DateInterval.Day, 1, dteTarget)
                        Continue Do
                    End If


                    ' Ends the walk on or after a set contract end date, so the end day itself
                    ' gets no row and rows already present for later days stay as they were.
                    If clsContract.EndYMD <> Nothing And clsContract.EndYMD <= dteTarget Then
                        'ここ厄介になりました　20170706
                        '終了日 と 台帳開始日　または　台帳変更開始日がいっしょだと　終了なのに台帳挟まれて来るので実際は存在しない日を作ってしまう
                        Exit Do
                    End If

                    ' The history's delivery type for the day picks how the quantity is found: 1
                    ' reads the stored count, 2, 4, 5 and 6 ask PF_AnotherWeek for week 1 to 4,
                    ' and 3 asks PF_ReservedWeek with the period start.
                    Select Case clsContractRireki.GF_GetRirekiDeliveryType(GF_DateToInt(dteTarget, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0)
                        Case 1
                            '通常
                            dblItemCnt = clsContractRireki.GF_GetRirekiItemCnt(GF_DateToInt(dteTarget, Mod_Const.enuChangeYMD.ChangeYYYYMMDD))
                        Case 2
                            '第１週
                            dblItemCnt = PF_AnotherWeek(dteTarget, clsContract, 1, clsContractRireki)
                        Case 3
                            '予約週
                            dblItemCnt = PF_ReservedWeek(dteTarget, clsContract, dteStartYMD, clsContractRireki)
                        Case 4
                            '第２週
                            dblItemCnt = PF_AnotherWeek(dteTarget, clsContract, 2, clsContractRireki)
                        Case 5
                            '第３週
                            dblItemCnt = PF_AnotherWeek(dteTarget, clsContract, 3, clsContractRireki)
                        Case 6
                            '第４週
                            dblItemCnt = PF_AnotherWeek(dteTarget, clsContract, 4, clsContractRireki)
                    End Select

                    ' A stopped day is skipped after the quantity lookup and before any row is
                    ' touched, so its row is neither written nor cleared.
                    If clsContractRireki.GF_GetRirekiStopInfo(GF_DateToInt(dteTarget, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0) = True Then
                        '休止してるなら　休止開始で加算削除されてる
                        dteTarget = Microsoft.VisualBasic.DateAdd(DateInterval.Day, 1, dteTarget)
                        Continue Do
                    End If


                    ' Only on a holiday does the history's holiday type reshape dblItemCnt; on
                    ' other days the count goes straight to the write step.
                    If GF_ChkTodayIsHoliday(dteTarget, "") = True Then
                        ' Case 0 keeps the day's own count, case 1 drops it, case 2 moves it onto
                        ' an earlier row and blanks this day, and case 3 carries it to the next
                        ' delivering day; a value with no case writes the count normally.
                        Select Case clsContractRireki.GF_GetRirekiHolidayType(GF_DateToInt(dteTarget, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0)
                            Case 0
                                'そのまま
                                If clsContract.HolidayType = 2 Or _
                                    clsContractRireki.GF_GetRirekiHolidayType(Format(dteTarget, "yyyyMMdd"), 0) = 2 Then
                                    ' When the contract or the history gives holiday type 2, the
                                    ' nearest earlier usable row is adjusted before this day's own
                                    ' count is written below.
                                    Try
                                        lngTargetInx = PS_GetFrontIndex(dteTarget)
                                        blnChangeFLG = False
                                        ' Scans back from the index PS_GetFrontIndex returns for
                                        ' the first row that is neither a flag-4 placeholder nor
                                        ' deleted; blnChangeFLG records whether one was found.
                                        For kj As Integer = lngTargetInx To 0 Step -1
                                            If p_usrContract(lngContractStartInx).usrDaily(kj).intDoubleDeliveryFLG <> 4 And Not p_usrContract(lngContractStartInx).usrDaily(kj).blnDeleteFLG Then
                                                lngTargetInx = kj
                                                blnChangeFLG = True
                                                Exit For
                                            End If
                                        Next

                                        ' With no usable earlier row, the adjustment is skipped
                                        ' and the day's count is still written to its own row
                                        ' below.
                                        If blnChangeFLG = False Then
                                            GoTo LabelError2
                                        End If

                                        ' The day's count is taken off that row only when the row
                                        ' is dated before the contract start; for example, a row
                                        ' of 5 with a count of 2 becomes 3.
                                        If GF_DateToInt(clsContract.StartYMD, Mod_Const.enuChangeYMD.ChangeYYYYMMDD) > p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intYmd Then
                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intItemCnt = p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intItemCnt - dblItemCnt
                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intPItemCnt = p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intPItemCnt - dblItemCnt
                                        End If


                                        ' Flag 3 marks a row whose count now differs from the
                                        ' history's count for its own date; flag 0 marks one that
                                        ' matches again.
                                        If clsContractRireki.GF_GetRirekiItemCnt(p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intYmd) <> p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intItemCnt Then

                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intDoubleDeliveryFLG = 3
                                        Else
                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intDoubleDeliveryFLG = 0

                                        End If
                                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).blnChangeFLG = True
                                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).blnDeleteFLG = False

                                    Catch ex As System.Exception
                                        '近いとこがない・
                                        Err.Clear()
                                    End Try

LabelError2:
                                End If

                            ' Runs the same earlier-row adjustment as case 0, but then zeroes
                            ' dblItemCnt, so the holiday's own row is cleared by the zero-quantity
                            ' step instead of written.
                            Case 1
                                '前に引き上げ
                                If clsContract.HolidayType = 2 Or _
                                      clsContractRireki.GF_GetRirekiHolidayType(Format(dteTarget, "yyyyMMdd"), 0) = 2 Then
                                    Try
                                        lngTargetInx = PS_GetFrontIndex(dteTarget)

                                        blnChangeFLG = False
                                        ' Same backward search as in case 0.
                                        For kj As Integer = lngTargetInx To 0 Step -1
                                            If p_usrContract(lngContractStartInx).usrDaily(kj).intDoubleDeliveryFLG <> 4 And Not p_usrContract(lngContractStartInx).usrDaily(kj).blnDeleteFLG Then
                                                lngTargetInx = kj
                                                blnChangeFLG = True
                                                Exit For
                                            End If
                                        Next

                                        If blnChangeFLG = False Then
                                            GoTo LabelError4
                                        End If

                                        If GF_DateToInt(clsContract.StartYMD, Mod_Const.enuChangeYMD.ChangeYYYYMMDD) > p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intYmd Then
                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intItemCnt = p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intItemCnt - dblItemCnt
                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intPItemCnt = p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intPItemCnt - dblItemCnt
                                        End If


                                        If clsContractRireki.GF_GetRirekiItemCnt(p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intYmd) <> p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intItemCnt Then
                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intDoubleDeliveryFLG = 3
                                        Else
                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intDoubleDeliveryFLG = 0
                                        End If
                                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).blnChangeFLG = True
                                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).blnDeleteFLG = False
                                    Catch ex As System.Exception
                                        '近いとこがない・・・
                                        Err.Clear()

                                    End Try
                                End If
LabelError4:

                                dblItemCnt = 0
                            ' A non-zero count is added onto the nearest earlier usable row with
                            ' flag 2, and this day's row is created if needed and zeroed with flag
                            ' 4. For example, 2 items on the holiday and a 1-item row before it
                            ' leave that row at 3 and this day at 0.
                            Case 2
                                'キャンセル
                                If dblItemCnt <> 0 Then
                                    '旧ダミーチェック
                                    Try
                                        lngTargetInx = PS_GetFrontIndex(dteTarget)
                                        blnChangeFLG = False

                                        For kj As Integer = lngTargetInx To 0 Step -1
                                            If p_usrContract(lngContractStartInx).usrDaily(kj).intDoubleDeliveryFLG <> 4 And Not p_usrContract(lngContractStartInx).usrDaily(kj).blnDeleteFLG Then
                                                lngTargetInx = kj
                                                blnChangeFLG = True
                                                Exit For
                                            End If
                                        Next

                                        ' Without an earlier row the date is logged in StrMsg and
                                        ' only the blanking of this day runs, so the count is
                                        ' dropped.
                                        If blnChangeFLG = False Then
                                            StrMsg = StrMsg & "[ " & Format(dteTarget, "yyyy年MM月dd日") & " ]" & vbNewLine
                                            GoTo LabelError1
                                        End If

                                        ' If the receiving row's date is a rest day, only the plan
                                        ' count intPItemCnt grows, so that day still delivers
                                        ' nothing; otherwise both counts grow.
                                        If clsContractRireki.GF_GetRirekiRestInfo(p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intYmd, 0) = True Then
                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intPItemCnt = p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intPItemCnt + dblItemCnt
                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intDoubleDeliveryFLG = 2
                                        Else
                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intItemCnt = p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intItemCnt + dblItemCnt
                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intPItemCnt = p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intPItemCnt + dblItemCnt
                                            p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intDoubleDeliveryFLG = 2
                                        End If

                                        'だめなら二ラインになるから問題は無し

                                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).blnChangeFLG = True
                                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).blnDeleteFLG = False


                                    Catch ex As System.Exception
                                        '近いとこがない・・・

                                    End Try
' Reached from both outcomes above. The holiday's row is found with PF_DaySearch2 and created
' through DayAdd when the search throws or returns -1; after DayAdd its index is read from the
' entry's intDataInx.
LabelError1:
                                    'キャンセルの戻りがむり
                                    Try
                                        lngDayInx = PF_DaySearch2(Format(dteTarget, "yyyyMMdd"))
                                    Catch ex As System.Exception
                                        '行なかった場合は作る
                                        Call DayAdd(Format(dteTarget, "yyyyMMdd"))
                                        lngDayInx = p_usrContract(lngContractStartInx).intDataInx
                                    End Try
                                    If lngDayInx = -1 Then
                                        '行なかった場合は作る
                                        Call DayAdd(Format(dteTarget, "yyyyMMdd"))
                                        lngDayInx = p_usrContract(lngContractStartInx).intDataInx
                                    End If

                                    ' The flag-4 placeholder keeps the date with zero counts and
                                    ' prices, and the backward searches skip such rows.
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intItemCnt = 0
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intPItemCnt = 0
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).decPlanPrice = 0
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).decPrice = 0
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).blnChangeFLG = True
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).blnDeleteFLG = False
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intDoubleDeliveryFLG = 4
                                End If
                                ' Zeroed so the write step skips this day and cannot overwrite the
                                ' placeholder.
                                dblItemCnt = 0

                            ' The count is added to intHolidayDeliCnt and put on top of the next
                            ' delivering day's count, and that row gets flag 3 through
                            ' intDoubleFLG. For example, 2 items on the holiday and 1 on the next
                            ' delivering day give that day 3 items flagged 3.
                            Case 3
                                'FLGセットして飛ばす
                                If dblItemCnt <> 0 Then
                                    intHolidayDeliCnt = intHolidayDeliCnt + dblItemCnt
                                    dblItemCnt = 0

                                    Try
                                        lngDayInx = PF_DaySearch2(Format(dteTarget, "yyyyMMdd"))
                                    Catch ex As System.Exception
                                        '行なかった場合は作る
                                        Call DayAdd(Format(dteTarget, "yyyyMMdd"))
                                        lngDayInx = p_usrContract(lngContractStartInx).intDataInx
                                    End Try

                                    If lngDayInx = -1 Then
                                        '行なかった場合は作る
                                        Call DayAdd(Format(dteTarget, "yyyyMMdd"))
                                        lngDayInx = p_usrContract(lngContractStartInx).intDataInx
                                    End If

                                    ' Blanked the same way as a cancelled holiday, so later
                                    ' backward searches pass over this row.
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intItemCnt = 0
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intPItemCnt = 0
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).decPlanPrice = 0
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).decPrice = 0
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).blnChangeFLG = True
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).blnDeleteFLG = False
                                    p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intDoubleDeliveryFLG = 4
                                    intDoubleFLG = 3

                                End If
                        End Select
                    End If

                Else
                    'スポット
                    If dteTarget <> clsContract.SpotYMD Then
                        '納品日と処理日が違ったら処理ナシ
                        dteTarget = Microsoft.VisualBasic.DateAdd(DateInterval.Day, 1, dteTarget)
                        ' Other days are skipped without clearing any row; on SpotYMD the
                        ' contract's own ItemCnt and Price are used.
                        Continue Do
                    End If

                    'スポットの１日に１契約１データ
                    dblItemCnt = clsContract.ItemCnt

                End If
                '契約分納品データ
                If dblItemCnt <> 0 Then
                    ' Finds this day's row, creating it through DayAdd when the search throws or
                    ' returns -1.
                    Try
                        lngDayInx = PF_DaySearch(Format(dteTarget, "yyyyMMdd"))
                    Catch ex As System.Exception
                        '行なかった場合は作る
                        Call DayAdd(Format(dteTarget, "yyyyMMdd"))
                        lngDayInx = p_usrContract(lngContractStartInx).intDataInx
                    End Try

                    If lngDayInx = -1 Then
                        '行なかった場合は作る
                        Call DayAdd(Format(dteTarget, "yyyyMMdd"))
                        lngDayInx = p_usrContract(p_intDataInx).intDataInx
                    End If

                    ' Normal contracts take the price from the history for the date. On a rest day
                    ' the delivered count intItemCnt is 0, while the plan count intPItemCnt keeps
                    ' the day's count plus any carried holiday count.
                    If clsContract.SpotFlg = clsDaityoContract.enuSpot.Nomal Then
                        '通常なら休止チェック
                        If clsContractRireki.GF_GetRirekiRestInfo(GF_DateToInt(dteTarget, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), lngHolidayCnt) = True Then
                            '休止してるなら　休止開始で加算削除されてる
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intItemCnt = 0
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intPItemCnt = dblItemCnt + intHolidayDeliCnt

                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).decPlanPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dteTarget, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), lngHolidayCnt)
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).decPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dteTarget, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), lngHolidayCnt)
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).blnChangeFLG = True

                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).blnDeleteFLG = False
                            ' Flag from intDoubleFLG: 3 right after a carried holiday, 0
                            ' otherwise.
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intDoubleDeliveryFLG = intDoubleFLG
                        Else
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intItemCnt = dblItemCnt + intHolidayDeliCnt
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intPItemCnt = dblItemCnt + intHolidayDeliCnt
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).decPlanPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dteTarget, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), lngHolidayCnt)
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).decPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dteTarget, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), lngHolidayCnt)
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).blnChangeFLG = True

                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).blnDeleteFLG = False
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intDoubleDeliveryFLG = intDoubleFLG
                        End If

                    Else
                        'スポットなら
                        p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intItemCnt = dblItemCnt + intHolidayDeliCnt
                        p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intPItemCnt = dblItemCnt + intHolidayDeliCnt

                        ' Spot rows always get the contract price and flag 0.
                        p_usrContract(lngContractStartInx).usrDaily(lngDayInx).decPlanPrice = clsContract.Price
                        p_usrContract(lngContractStartInx).usrDaily(lngDayInx).decPrice = clsContract.Price
                        p_usrContract(lngContractStartInx).usrDaily(lngDayInx).blnChangeFLG = True

                        p_usrContract(lngContractStartInx).usrDaily(lngDayInx).blnDeleteFLG = False
                        p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intDoubleDeliveryFLG = 0

                    End If
                    ' Resets the carried count and the flag, so each carried holiday count lands
                    ' on exactly one row.
                    intHolidayDeliCnt = 0
                    dblItemCnt = 0
                    intDoubleFLG = 0
                Else
                    '数量ゼロなら
                    Try
                        ' Zero quantity: an existing row that still holds counts is zeroed and
                        ' marked deleted and changed; a missing row raises an error that is
                        ' ignored, so no row is created.
                        lngDayInx = PF_DaySearch(Format(dteTarget, "yyyyMMdd"))
                        '納品データがゼロなのに計とシステムが0でないとき
                        If (dblItemCnt = 0) And (p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intItemCnt <> 0 Or _
                                                     p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intPItemCnt <> 0) Then
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intItemCnt = 0
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).intPItemCnt = 0
                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).blnDeleteFLG = True

                            p_usrContract(lngContractStartInx).usrDaily(lngDayInx).blnChangeFLG = True
                        End If
                    Catch ex As System.Exception
                        '行なかった時は無視
                        Err.Clear()
                    End Try
                End If
                '終端処理
                dteTarget = Microsoft.VisualBasic.DateAdd(DateInterval.Day, 1, dteTarget)
            Loop

            '内容　　 金曜日に休みが入った場合の　土曜の配達を　その次の日に繰り上げ

            '土曜休みで　土曜だけ休んだときも　なくなってしまったのはこのせい
            Try
                ' After the walk, HolidayType 2 adds the count
                ' PF_GetNextPrevHolidayDeliveryFromDaityo returns for the last row's date onto the
                ' last usable row with flag 2. HolidayType 3 adds the count for the first row's
                ' date onto the first usable row with flag 3. Errors, such as an entry without
                ' rows, are swallowed.
                If clsContract.HolidayType = 2 Then
                    blnChangeFLG = False
                    lngTargetInx = p_usrContract(p_intDataInx).intDataCnt - 1   '最後の行

                    '内容　　その週の日曜日の次の日(次の週月曜日)の配達日と配達数を取得する関数へ
                    intHolidayDeliCnt = PF_GetNextPrevHolidayDeliveryFromDaityo(clsContract, clsContractRireki, GF_IntToDate(p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intYmd), clsContract.HolidayType, False)

                    ' Backward search for the last row that is not a placeholder, not a rest day
                    ' in the history and not deleted.
                    For kj As Integer = p_usrContract(lngContractStartInx).intDataCnt - 1 To 0 Step -1
                        If p_usrContract(lngContractStartInx).usrDaily(kj).intDoubleDeliveryFLG <> 4 And _
                        Not clsContractRireki.GF_GetRirekiRestInfo(p_usrContract(lngContractStartInx).usrDaily(kj).intYmd, 0) And _
                        Not p_usrContract(lngContractStartInx).usrDaily(kj).blnDeleteFLG Then
                            '内容　　キャンセルじゃなくて　休止でもなく土曜日でないデータ(金曜データ)を見つけた！
                            lngTargetInx = kj
                            blnChangeFLG = True
                            Exit For
                        End If
                    Next

                    ' With no such row the method ends with nothing added.
                    If blnChangeFLG = False Then
                        Exit Sub
                    End If

                    '金曜日の日時を取得した
                    '内容　　土曜だけ休止なら土曜日の数+金曜データを５に
                    If intHolidayDeliCnt <> 0 Then
                        '内容　　前に引き上げがあるわけだから金曜日を処理対象へ
                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intItemCnt = p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intItemCnt + intHolidayDeliCnt
                        ' For example, a last usable row of 3 and a returned count of 2 becomes 5
                        ' in both counts, flagged 2.
                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intPItemCnt = p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intPItemCnt + intHolidayDeliCnt
                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intDoubleDeliveryFLG = 2
                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).blnDeleteFLG = False
                    End If

                ElseIf clsContract.HolidayType = 3 Then
                    '月曜休みの場合

                    blnChangeFLG = False
                    '内容　　その週の土曜日の前の日(その週の金曜日)の配達日と配達数を取得する関数を呼ぶ
                    intHolidayDeliCnt = PF_GetNextPrevHolidayDeliveryFromDaityo(clsContract, clsContractRireki, GF_IntToDate(p_usrContract(lngContractStartInx).usrDaily(0).intYmd), clsContract.HolidayType, False)
                    For kj As Integer = 0 To p_usrContract(lngContractStartInx).intDataCnt - 1
                        If p_usrContract(lngContractStartInx).usrDaily(kj).intDoubleDeliveryFLG <> 4 And Not clsContractRireki.GF_GetRirekiRestInfo(p_usrContract(lngContractStartInx).usrDaily(kj).intYmd, 0) And Not p_usrContract(lngContractStartInx).usrDaily(kj).blnDeleteFLG Then
                            lngTargetInx = kj
                            blnChangeFLG = True
                            Exit For
                        End If
                    Next

                    ' With no usable row the method ends with nothing added.
                    If blnChangeFLG = False Then
                        Exit Sub
                    End If

                    '内容　　金曜日の日時を取得した
                    '内容　　月曜だけ休止なら月曜日の数+前週日曜日のデータを
                    If intHolidayDeliCnt <> 0 Then
                        '内容　　データがあった場合　月曜日の数に金曜日の数を加算
                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intItemCnt = p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intItemCnt + intHolidayDeliCnt
                        ' The first usable row gets the count with flag 3, the same flag the day
                        ' loop gives a carried-forward holiday.
                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intPItemCnt = p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intPItemCnt + intHolidayDeliCnt
                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).intDoubleDeliveryFLG = 3
                        p_usrContract(lngContractStartInx).usrDaily(lngTargetInx).blnDeleteFLG = False
                    End If
                End If
            Catch ex As Exception
                '近いとこがない・・・
                Err.Clear()

            End Try

        End If

    End Sub
    '関数名    :PF_GetNextPrevHolidayDelivery
    '機能      :翌日、又は前日の休日配達の配達数を返す
    '返り値    :配達数
    '機能説明  :
    '引数      :clsContract→契約クラス
    '          :dteTarget→基準日(この日の翌日、又は前日を対象とする)
    '          :intHolidayType :0:平日 1:日曜休み 2:土曜休み

    Private Function PF_GetNextPrevHolidayDelivery(ByVal clsContract As clsDaityoContract, _
                                      ByVal dteTarget As Date, _
                                      ByVal intHolidayType As Integer, _
                                      Optional ByVal clsContractRireki As clsDaityoContractRireki = Nothing) As Integer

        ' Steps one day at a time away from dteTarget, forward for type 2 and backward for type 3.
        ' It sums the pattern counts of consecutive holiday days until a non-holiday day with a
        ' count or a boundary is met.
        Dim dteStartYMD As Date '絞め開始日
        Dim dteEndYMD As Date     '絞め終了日

        ' Running total that is returned; it is reset to 0 whenever a counted day falls in the
        ' contract's rest range.
        Dim intHolidayDeliCnt As Integer
        Dim dblItemCnt As Integer
        '対象日をセットできんのはだめ
        If intHolidayType = 2 Then
            '翌日
            dteEndYMD = Microsoft.VisualBasic.DateAdd(DateInterval.Day, 1, dteTarget)
        ElseIf intHolidayType = 3 Then
            '前日
            dteEndYMD = Microsoft.VisualBasic.DateAdd(DateInterval.Day, -1, dteTarget)
        Else
            ' Types other than 2 and 3 count nothing.
            Return 0
        End If
        ' Each pass either leaves through Exit Do or moves dteEndYMD one day in the chosen
        ' direction.
        Do While True
            '次の、前の日が　休日で無いとき　またはデータが用意されてないときは　ぶっこわれてるぞ
            If clsContractRireki IsNot Nothing Then
                ' With a history, the walk stops at the first day whose recorded holiday type
                ' differs from the requested one.
                If clsContractRireki.GF_GetRirekiHolidayType(GF_DateToInt(dteEndYMD, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0) <> intHolidayType Then
                    Exit Do
                End If
            End If

            '対象日を休日とする契約が有ったとき　そんなことなれへん
            If clsContractRireki Is Nothing Then
                ' Without a history the contract's start and end dates bound the walk; with one,
                ' the day's pattern change start and the contract end do.
                If clsContract.StartYMD > dteEndYMD Then
                    Exit Do
                ElseIf clsContract.EndYMD <> Nothing And clsContract.EndYMD <= dteEndYMD Then
                    Exit Do
                End If

            Else
                If GF_IntToDate(clsContractRireki.GF_GetDeliPatternStartDay(GF_DateToInt(dteEndYMD, Mod_Const.enuChangeYMD.ChangeYYYYMMDD))) > dteEndYMD Then
                    Exit Do
                ElseIf clsContract.EndYMD <> Nothing And clsContract.EndYMD <= dteEndYMD Then
                    Exit Do
                End If
            End If

            '対象日が休止だったら　さっきと同じ処理
            If clsContractRireki Is Nothing Then

                '日時を　1日上げる
                If clsContract.RestStartYMD <= dteEndYMD And clsContract.RestEndYMD >= dteEndYMD Then
                    ' Rest days are passed over in the walking direction without being counted.
                    If intHolidayType = 2 Then
                        dteEndYMD = Microsoft.VisualBasic.DateAdd(DateInterval.Day, 1, dteEndYMD)
                    Else
                        dteEndYMD = Microsoft.VisualBasic.DateAdd(DateInterval.Day, -1, dteEndYMD)
                    End If
                    Continue Do
                End If
            Else
                If clsContractRireki.GF_GetRirekiRestInfo(GF_DateToInt(dteEndYMD, Mod_Const.enuChangeYMD.ChangeYYYYMMDD), 0) Then
                    '日時を　1日上げる
                    If intHolidayType = 2 Then
                        dteEndYMD = Microsoft.VisualBasic.DateAdd(DateInterval.Day, 1, dteEndYMD)
                    Else
                        dteEndYMD = Microsoft.VisualBasic.DateAdd(DateInterval.Day, -1, dteEndYMD)
                    End If
                    Continue Do
                End If
            End If

            '台帳へセット
            'パターンセット
            If clsContractRireki Is Nothing Then
                ' Pattern 1 uses PF_EveryWeek, 2, 4, 5 and 6 use PF_AnotherWeek for week 1 to 4,
                ' and 3 uses PF_ReservedWeek; the history is handed on only when one was given.
                Select Case clsContract.Pattern
                    Case 1
                        '毎週
                        dblItemCnt = PF_EveryWeek(dteEndYMD, clsContract)
                    Case 2
                        '第１週
                        dblItemCnt = PF_AnotherWeek(dteEndYMD, clsContract, 1, Nothing)
                    Case 3
                        '予約週
                        dblItemCnt = PF_ReservedWeek(dteEndYMD, clsContract, dteStartYMD, Nothing)
                    Case 4
                        '第２週
                        dblItemCnt = PF_AnotherWeek(dteEndYMD, clsContract, 2, Nothing)
                    Case 5
                        '第３週
                        dblItemCnt = PF_AnotherWeek(dteEndYMD, clsContract, 3, Nothing)
                    Case 6
                        '第４週
                        dblItemCnt = PF_AnotherWeek(dteEndYMD, clsContract, 4, Nothing)
                End Select

            Else
                Select Case clsContract.Pattern
                    Case 1
                        '毎週
                        dblItemCnt = PF_EveryWeek(dteEndYMD, clsContract)
                    Case 2
                        '第１週
                        dblItemCnt = PF_AnotherWeek(dteEndYMD, clsContract, 1, clsContractRireki)
                    Case 3
                        '予約週
                        dblItemCnt = PF_ReservedWeek(dteEndYMD, clsContract, dteStartYMD, clsContractRireki)
                    Case 4
                        '第２週
                        dblItemCnt = PF_AnotherWeek(dteEndYMD, clsContract, 2, clsContractRireki)
                    Case 5
                        '第３週
                        dblItemCnt = PF_AnotherWeek(dteEndYMD, clsContract, 3, clsContractRireki)
                    Case 6
                        '第４週
                        dblItemCnt = PF_AnotherWeek(dteEndYMD, clsContract, 4, clsContractRireki)
                End Select

            End If

            ' Days with a zero count are stepped over without ending the walk.
            If dblItemCnt <> 0 Then

                ' Only holiday days are added, and the first non-holiday day with a count ends the
                ' walk. For example, walking forward over holidays of 2 and 1 items to a workday
                ' of 3 items returns 3.
                If GF_ChkTodayIsHoliday(dteEndYMD, "") Then
                    ' intHolidayType is 2 or 3 here, so the count is always added; cases 0 and 1
                    ' do nothing.
                    Select Case intHolidayType
                        Case 0
                        'そのまま
                        Case 1
                        '前に引き上げ
                        Case 2
                            intHolidayDeliCnt = intHolidayDeliCnt + dblItemCnt
                        Case 3
                            intHolidayDeliCnt = intHolidayDeliCnt + dblItemCnt
                    End Select

                    ' A day inside the contract rest range discards the whole total gathered so
                    ' far, not just its own count.
                    If clsContract.RestStartYMD <= dteEndYMD And clsContract.RestEndYMD >= dteEndYMD Then
                        intHolidayDeliCnt = 0
                    End If
                Else
                    Exit Do
                End If
            End If

            ''リターン　← 配達したか？　乞うご期待！
            If intHolidayType = 2 Then
                ' Moves one day forward for type 2 and one day back for type 3.
                dteEndYMD = Microsoft.VisualBasic.DateAdd(DateInterval.Day, 1, dteEndYMD)
            Else
                dteEndYMD = Microsoft.VisualBasic.DateAdd(DateInterval.Day, -1, dteEndYMD)
            End If
        Loop

        ' Returns 0 when no holiday day with a count was met before the walk stopped.
        Return intHolidayDeliCnt

    End Function

End Class
