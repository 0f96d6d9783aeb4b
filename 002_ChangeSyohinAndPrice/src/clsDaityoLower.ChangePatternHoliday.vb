' Rebuilds one contract's per-day delivery counts in the shared p_usrContract table across the
' period that PS_GetStartAndEndDate derives from clsSime. It then moves the counts that fall on
' holidays. GS_ChangePattern walks each day from the period start and gets the day's count from
' one of two sources: the contract's own pattern, or the history object's delivery type and
' weekday counts. On a holiday it uses intHolidayType to choose among three actions: re-flag an
' earlier entry, gather the count onto an earlier entry, or carry it forward to the next
' delivering day. Up to two passes follow the day walk. One adds holiday counts found before the
' contract start to its first delivering day; the other adds the count returned by
' PF_GetNextPrevHolidayDeliveryFromDaityo at one end of the entry list. Holidays whose count could
' not be gathered are reported together in one message at the end.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.math


Partial Public Class clsDaityoLower

    ''' <summary>
    ''' Works only on the entry that PF_IDSearch finds for clsContract; if there is none, the method
    ''' returns without touching anything. intHolidayType chooses the holiday branch (0 to 3) and
    ''' also selects the closing pass when it is 2 or 3. When blnReOrHoliday is True, counts come
    ''' from the contract's pattern rather than from history, and the pre-start pass is skipped.
    ''' When blnFirstCheck is True, holidays that find no earlier entry in branch 2 are reported,
    ''' and the day keeps its own count instead of being zeroed.
    ''' </summary>
    Public Sub GS_ChangePattern(ByVal clsContract As clsDaityoContract,
                                ByVal intHolidayType As Integer,
                                ByVal clsSime As clsDaityoSime,
                                ByVal clsContractRireki As clsDaityoContractRireki,
                                Optional ByVal blnReOrHoliday As Boolean = False,
                                Optional ByVal blnFirstCheck As Boolean = False)

        'パターンの変更処理
        Dim n As Integer
        ' Index of the contract in p_usrContract. Every read and write of usrDaily in this method
        ' goes through it.
        Dim i As Integer

        ' Starts at 0 and is handed to GS_GetRirekiItemCnt with the weekday fields. It is then
        ' passed as the second argument to the other history getters for the same date.
        Dim intChangeOldCnt As Integer
        ' Count for the day being processed; zero means nothing is written for the day. The
        ' holiday branches set it to 0 when the day's count has been moved elsewhere, and after
        ' each write it is reset to 0.
        Dim intChangeNewCnt As Integer
        ' Filled only in holiday branch 2 when blnFirstCheck is set and no earlier entry exists,
        ' with one bracketed date line per such holiday. A non-empty value triggers the closing
        ' message.
        Dim strMSG As String

        ' True when ContractID is negative. In that case rest days come from the contract's
        ' RestStartYMD/RestEndYMD instead of history, and prices come from clsContract.Price.
        Dim blnNewChange As Boolean
        ' Inclusive upper bound of the day walk, and the exclusive bound of the forward search in
        ' the pre-start pass.
        Dim wdtTEndYMD As Date
        ' Period start: where the day walk begins, where the pre-start pass stops walking back,
        ' and the date used to choose the closing message.
        Dim wdtTStartYMD As Date

        ' Receives the weekday counts from GS_GetRirekiItemCnt and is handed to the
        ' FromDeliveryChange functions, which derive the day's count from it.
        Dim tempWeek As WeekPattern

        ' Records whether a backward or forward search found a usable entry. In holiday branch 2
        ' it also decides whether the holiday itself is zeroed.
        Dim blnChange As Boolean
        ' Set only when an exception interrupts gathering in branch 2. The holiday then keeps its
        ' own count instead of being zeroed.
        Dim blnGatherErr As Boolean

        Dim dtYMD As Date

        ' Holiday type read from history during the pre-start pass; only After lets the backward
        ' walk continue.
        Dim wintChDeli As Integer
        Dim wdteChStartDay As Date

        Dim dtmTempDate As Date
        Dim wintTempHolidayType As Integer

        '配達パターン
        '1：毎日
        '2：隔週
        '3：指定曜日
        '4:第1、第3指定曜日
        '5:第2、第4指定曜日
        '6:第5指定曜日
        Dim intTempPattern As Integer

        '変更時の個数
        Dim intTempChangeItemCnt As Integer

        Dim lngTheTime As Long
        Dim lngTheYear As Long
        Dim lngTheMonth As Long
        ' Flag written to the next delivering entry. Holiday branch 3 sets it to GatherBefore, and
        ' it returns to GatherNone after each write. It starts at the Integer default of 0.
        Dim intTempData As Integer

        Dim intTempRirekiInx As Integer

        'リターンコード
        Dim lngRtn As Long


        'データをセット
        intChangeOldCnt = 0

        blnNewChange = False
        strMSG = vbNullString

        blnChange = False


        '変更開始日と終了日を求める
        Call PS_GetStartAndEndDate(wdtTStartYMD, wdtTEndYMD, clsSime)
        dtYMD = wdtTStartYMD

        '変更前の商品・本数を求める
        i = PF_IDSearch(clsContract.ContractID)
        ' A negative index means the contract has no entry in p_usrContract, so the method ends
        ' with no changes and no message.
        If i < 0 Then
            Exit Sub
        End If

        '履歴インデックスをセット(呼び出しをなくすため)
        If clsContract.ContractID < 0 Then
            '新規の契約をオプションで追加された場合
            blnNewChange = True
        Else
            Call clsContractRireki.GS_SetRirekiInx(clsContract.ContractID)
        End If

        ' The end date is processed too, because the loop stops only once dtYMD passes wdtTEndYMD.
        ' The NextDay label sits after the normal increment, so every path that jumps to it
        ' advances dtYMD itself first.
        Do Until DateTime.Compare(wdtTEndYMD, dtYMD) < 0

            '******************************************
            '開始日以前なら次の日の処理へ
            '******************************************

            If DateTime.Compare(clsContract.StartYMD, dtYMD) > 0 Then

                ' Days before the contract's start are skipped without touching their entries.
                dtYMD = VB.DateAdd(VB.DateInterval.Day, 1, dtYMD)

                GoTo NextDay

            ElseIf (DateTime.Compare(clsContract.EndYMD, Nothing) <> 0 And _
                DateTime.Compare(clsContract.EndYMD, dtYMD) <= 0) _
                        Then        '終了日を過ぎていれば抜ける

                ' An EndYMD equal to the Date default (Nothing) means no end. Otherwise, reaching
                ' EndYMD stops the whole walk, so that day and later ones are never processed.
                Exit Do


            ElseIf blnNewChange Then
                '新規の場合は一時的に休みを設定する

                If DateTime.Compare(clsContract.RestStartYMD, dtYMD) <= 0 And _
                        DateTime.Compare(clsContract.RestEndYMD, dtYMD) >= 0 Then
                    '休止期間中なら次の日へ
                    dtYMD = VB.DateAdd(VB.DateInterval.Day, 1, dtYMD)

                    ' For a new contract, rest days are skipped and their existing entries are
                    ' left as they are.
                    GoTo NextDay

                End If

            ElseIf clsContractRireki.GF_GetRirekiRestInfo(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), 0) Then
                '一時的な休み設定時は次の日へ

                dtYMD = VB.DateAdd(VB.DateInterval.Day, 1, dtYMD)

                ' History reports a temporary rest for this date (second argument 0), so the day
                ' is skipped like the new-contract rest case.
                GoTo NextDay

            End If

            '一時的な休み設定でないかつ、一時的な休み設定時は
            'まず、日付の最初に契約パターン分の商品をセットする

            If blnReOrHoliday Or blnNewChange Then
                '休日、臨時の区分が変更されている場合、すべての項目の判断をし直す必要があります
                'そのためまず曜日配達のみの商品個数を返すようにします

                Select Case clsContract.Pattern

                    ' Pattern numbers follow the list above. The week selector passed to
                    ' PF_AnotherWeek is 1 for pattern 2, 2 for pattern 4, 3 for pattern 5 and 4
                    ' for pattern 6.
                    Case 1
                        '毎日

                        intChangeNewCnt = PF_EveryWeek(dtYMD, clsContract)

                    Case 2
                        '隔週

                        '第1週から設定

                        intChangeNewCnt = PF_AnotherWeek(dtYMD, clsContract, 1, Nothing)

                    ' The designated-weekday pattern also needs the period start, which
                    ' PF_ReservedWeek receives here.
                    Case 3
                        '指定曜日

                        intChangeNewCnt = PF_ReservedWeek(dtYMD, clsContract, wdtTStartYMD, Nothing)

                    Case 4
                        '第1第3

                        intChangeNewCnt = PF_AnotherWeek(dtYMD, clsContract, 2, Nothing)

                    Case 5
                        '第2第4

                        intChangeNewCnt = PF_AnotherWeek(dtYMD, clsContract, 3, Nothing)

                    Case 6
                        '第5

                        intChangeNewCnt = PF_AnotherWeek(dtYMD, clsContract, 4, Nothing)

                    ' A pattern outside 1 to 6 assigns nothing, so intChangeNewCnt keeps its
                    ' current value.
                    Case Else

                End Select
            Else


                'その年月日の個数の一時テーブルから個数を求める

                Call clsContractRireki.GS_GetRirekiItemCnt(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), intChangeOldCnt, _
                                tempWeek.Mon, tempWeek.Tue, tempWeek.Wed, tempWeek.Thu, tempWeek.Fri, tempWeek.Sat, tempWeek.Sun)

                ' The history's delivery type for this date plays the role of the pattern number.
                ' Each FromDeliveryChange function gets tempWeek so the count comes from the
                ' recorded weekday counts.
                Select Case clsContractRireki.GF_GetRirekiDeliveryType(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), intChangeOldCnt)

                    Case 1
                        '毎日

                        intChangeNewCnt = PF_EveryWeekFromDeliveryChange(dtYMD, clsContract, tempWeek)

                    Case 2
                        '隔週

                        '第1週から設定

                        intChangeNewCnt = PF_AnotherWeekFromDeliveryChange(dtYMD, clsContract, 1, tempWeek, clsContractRireki)

                    ' For designated weekdays, the history's type data for the date names the
                    ' weekdays. It is passed along with the period start.
                    Case 3
                        '指定曜日

                        intChangeNewCnt = PF_ReservedWeekFromDeliveryChange(dtYMD, clsContract, _
                                                                clsContractRireki.GF_GetRirekiDeliveryTypeData(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), intChangeOldCnt), _
                                                                wdtTStartYMD, _
                                                                tempWeek)

                    Case 4
                        '第1第3

                        intChangeNewCnt = PF_AnotherWeekFromDeliveryChange(dtYMD, clsContract, 2, tempWeek, clsContractRireki)

                    Case 5
                        '第2第4

                        intChangeNewCnt = PF_AnotherWeekFromDeliveryChange(dtYMD, clsContract, 3, tempWeek, clsContractRireki)

                    Case 6
                        '第5

                        intChangeNewCnt = PF_AnotherWeekFromDeliveryChange(dtYMD, clsContract, 4, tempWeek, clsContractRireki)

                End Select

                '日付の中身がsimeクラスにおいて停止としてセットされているならその日は飛ばす
                If clsContractRireki.GF_GetRirekiStopInfo(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), intChangeOldCnt) Then
                    ' A stopped day is skipped before the holiday handling and the write below, so
                    ' its entry is not touched.
                    dtYMD = VB.DateAdd(VB.DateInterval.Day, 1, dtYMD)
                    GoTo NextDay
                End If

            End If



            ' Holiday handling runs only when GF_ChkTodayIsHoliday reports the date as a holiday.
            ' Other days go straight to the write below with the count just derived.
            If GF_ChkTodayIsHoliday(dtYMD, "") Then

                '休日区分によって分岐する
                '1:配達しない 2:前日に配達する 3:翌日に配達する

                Select Case intHolidayType

                    ' Branch 0 acts only when either the contract or the history (at this date,
                    ' index 0) gives holiday type Before. It re-flags an earlier entry but leaves
                    ' intChangeNewCnt as it is, so the holiday's own count is still written below.
                    Case 0
                        '配達しないの場合、前日配達している場合、
                        '前日の個数を加算する

                        If clsContract.HolidayType = enuHolidayType.Before Or _
                            clsContractRireki.GF_GetRirekiHolidayType(VB.Format(dtYMD, "yyyyMMdd"), 0) = enuHolidayType.Before Then

                            Try

                                ' PS_GetFrontIndex gives the starting point. The loop then steps
                                ' back to the nearest entry that is neither flagged 4, which is
                                ' the marker written on zeroed holidays, nor deleted.
                                n = PS_GetFrontIndex(dtYMD)

                                blnChange = False

                                '集合時用に、IDXが-1を超えるまで、過去にさかのぼり、商品数を加算する
                                'インデックスを探しながら探す
                                For j As Integer = n To 0 Step -1

                                    'ただし、過去が新規日であってもインデックスが過去のものが存在する場合がある。その場合は、
                                    '加算が不可能であり、商品変更による個数の加算部に入るべきだった場合があるので、
                                    '新規の日を除いてみる
                                    If p_usrContract(i).usrDaily(j).intDoubleDeliveryFLG <> 4 And _
                                            p_usrContract(i).usrDaily(j).blnDeleteFLG = False Then

                                        n = j
                                        blnChange = True

                                        Exit For

                                    End If
                                Next

                                ' If no earlier entry qualifies, nothing is changed for this
                                ' holiday.
                                If blnChange = False Then
                                    '-1の場合、まだ契約開始日より過去の日になるので、その場合はまだ契約していない状態なので、
                                    '無視する
                                    GoTo SkipDeliveryNo
                                End If

                                '集合を行う前の日が契約開始日よりも前の場合は、個数を減らす必要がある
                                If GF_DateToInt(clsContract.StartYMD, enuChangeYMD.ChangeYYYYMMDD) > p_usrContract(i).usrDaily(n).intYmd Then

                                    ' If the found entry lies before the contract's start, today's
                                    ' count is taken off both counts. For example, an entry
                                    ' holding 3 and 3 with a count of 1 becomes 2 and 2.
                                    p_usrContract(i).usrDaily(n).intItemCnt = p_usrContract(i).usrDaily(n).intItemCnt - intChangeNewCnt
                                    p_usrContract(i).usrDaily(n).intPItemCnt = p_usrContract(i).usrDaily(n).intPItemCnt - intChangeNewCnt

                                End If

                                '集合する日の変更前の個数を求める
                                '個数変更の履歴がないなら、
                                '集合する日にその契約が変更する以前からあったとなるのでそのとき一時的な休みなのかは
                                'こちらから求める必要はない（一時的な休み契約は新規の際は追加されていないため）

                                If clsContractRireki.GF_GetRirekiItemCnt(p_usrContract(i).usrDaily(n).intYmd) _
                                                                <> p_usrContract(i).usrDaily(n).intItemCnt Then
                                    '変更されていた場合は集合

                                    p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = enuDoubleDelivery.GatherBefore

                                Else
                                    'されてなかったなら新規の日のみ

                                    p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = enuDoubleDelivery.GatherNone

                                End If
                                ' Marking the entry changed and not deleted keeps it in the set of
                                ' rows the rest of the program treats as altered.
                                p_usrContract(i).usrDaily(n).blnChangeFLG = True
                                p_usrContract(i).usrDaily(n).blnDeleteFLG = False
                            Catch ex As Exception
                                ' Any exception, such as from an out-of-range index, abandons this
                                ' re-flagging silently and the walk goes on.
                                Err.Clear()
                            End Try

                        End If

SkipDeliveryNo:


                    ' Same search and re-flagging as branch 0. The difference follows at
                    ' SkipAddAll.
                    Case 1

                        If clsContract.HolidayType = enuHolidayType.Before Or _
                            clsContractRireki.GF_GetRirekiHolidayType(VB.Format(dtYMD, "yyyyMMdd"), 0) = enuHolidayType.Before Then
                            '休日の設定が前なら
                            '前日の個数を加算する
                            Try
                                n = PS_GetFrontIndex(dtYMD)

                                blnChange = False
                                '集合時用に、IDXが-1を超えるまで、過去にさかのぼり、商品数を加算する
                                'インデックスを探しながら探す
                                For j As Integer = n To 0 Step -1

                                    'ただし、過去が新規日であってもインデックスが過去のものが存在する場合がある。その場合は、
                                    '加算が不可能であり、商品変更による個数の加算部に入るべきだった場合があるので、
                                    '新規の日を除いてみる
                                    If p_usrContract(i).usrDaily(j).intDoubleDeliveryFLG <> 4 And _
                                            p_usrContract(i).usrDaily(j).blnDeleteFLG = False Then

                                        n = j
                                        blnChange = True

                                        Exit For

                                    End If
                                Next

                                If blnChange = False Then
                                    '-1の場合、まだ契約開始日より過去の日になるので、その場合はまだ契約していない状態なので、
                                    '無視する
                                    GoTo SkipAddAll
                                End If

                                '集合を行う前の日が契約開始日よりも前の場合は、個数を減らす必要がある
                                If GF_DateToInt(clsContract.StartYMD, enuChangeYMD.ChangeYYYYMMDD) > p_usrContract(i).usrDaily(n).intYmd Then

                                    p_usrContract(i).usrDaily(n).intItemCnt = p_usrContract(i).usrDaily(n).intItemCnt - intChangeNewCnt
                                    p_usrContract(i).usrDaily(n).intPItemCnt = p_usrContract(i).usrDaily(n).intPItemCnt - intChangeNewCnt

                                End If

                                '集合する日の変更前の個数を求める
                                '個数変更の履歴がないなら、
                                '集合する日にその契約が変更する以前からあったとなるのでそのとき一時的な休みなのかは
                                'こちらから求める必要はない（一時的な休み契約は新規の際は追加されていないため）

                                If clsContractRireki.GF_GetRirekiItemCnt(p_usrContract(i).usrDaily(n).intYmd) _
                                                                <> p_usrContract(i).usrDaily(n).intItemCnt Then
                                    '変更されていた場合は集合

                                    p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = enuDoubleDelivery.GatherBefore

                                Else
                                    'されてなかったなら新規の日のみ

                                    p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = enuDoubleDelivery.GatherNone

                                End If
                                p_usrContract(i).usrDaily(n).blnChangeFLG = True
                                p_usrContract(i).usrDaily(n).blnDeleteFLG = False
                            Catch ex As Exception
                                Err.Clear()
                            End Try

                        End If

' Reached both after re-flagging and when no entry was found. Clearing the count sends the holiday
' to the count-0 path below, which zeros and deletes any existing entry for it.
SkipAddAll:
                            '前日の配達分の個数を加算してしまった場合は、
                            '当日の個数はその分を引いておくする
                            '（インデックスの取得に失敗した場合は、処理をしていないのであらかじめ
                            'ローカルに格納している個数を0に戻しておくする）

                            intChangeNewCnt = 0

                    Case 2

                        ' With no count there is nothing to gather. The holiday falls through to
                        ' the count-0 path below without being zeroed here.
                        If intChangeNewCnt = 0 Then GoTo SkipHolidaySet

                        blnGatherErr = False

                        Try

                            '翌日に配達する
                            '前日の個数に加算する

                            n = PS_GetFrontIndex(dtYMD)

                            ' Same backward search as the other branches, for the entry that will
                            ' absorb the holiday's count.
                            blnChange = False
                            '集合時用に、IDXが-1を超えるまで、過去にさかのぼり、商品数を加算する
                            'インデックスを探しながら探す
                            For j As Integer = n To 0 Step -1

                                'ただし、過去が新規日であってもインデックスが過去のものが存在する場合がある。その場合は、
                                '加算が不可能であり、商品変更による個数の加算部に入るべきだった場合があるので、
                                '新規の日を除いてみる
                                If p_usrContract(i).usrDaily(j).intDoubleDeliveryFLG <> 4 And _
                                        p_usrContract(i).usrDaily(j).blnDeleteFLG = False Then

                                    n = j
                                    blnChange = True

                                    Exit For
                                End If
                            Next

                            ' No earlier entry exists. On a first check the date is queued for the
                            ' closing message, and blnChange stays False.
                            If blnChange = False Then
                                If blnFirstCheck Then
                                    strMSG = strMSG & "[ " & VB.Format(dtYMD, "yyyy年MM月dd日") & " ]" & vbNewLine
                                End If
                                GoTo SkipPattern2
                            End If

                            ' When there is no history object or the contract is a spot contract,
                            ' the rest period comes from the contract's own dates. Otherwise it
                            ' comes from history at the target entry's date.
                            If clsContractRireki Is Nothing Or _
                                clsContract.SpotFlg = clsDaityoContract.enuSpot.Spot Then
                                '新規の日は前の個数に研究も個数を加算する必要はありません
                                If DateTime.Compare(clsContract.RestStartYMD, dtYMD) <= 0 And _
                                        DateTime.Compare(clsContract.RestEndYMD, dtYMD) >= 0 Then
                                    '休止中なので合計しません

                                    '集合するときに休止なら実個数に加算する必要はなく
                                    'その日の実個数を合計にし直して加算する

                                    p_usrContract(i).usrDaily(n).intPItemCnt = p_usrContract(i).usrDaily(n).intPItemCnt + intChangeNewCnt
                                    ' During rest only the planned count grows. For example, an
                                    ' entry with 1 and 1 receiving 2 becomes 1 and 3 in rest, or 3
                                    ' and 3 otherwise.
                                    p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = enuDoubleDelivery.GatherAdd
                                Else
                                    '休止中でないなら実個数にも個数を加算する

                                    p_usrContract(i).usrDaily(n).intItemCnt = p_usrContract(i).usrDaily(n).intItemCnt + intChangeNewCnt
                                    p_usrContract(i).usrDaily(n).intPItemCnt = p_usrContract(i).usrDaily(n).intPItemCnt + intChangeNewCnt
                                    p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = enuDoubleDelivery.GatherAdd

                                End If
                            ElseIf clsContractRireki.GF_GetRirekiRestInfo(p_usrContract(i).usrDaily(n).intYmd, 0) Then
                                '休止中なので合計しません

                                '集合するときに休止なら実個数に加算する必要はなく
                                'その日の実個数を合計にし直して加算する

                                p_usrContract(i).usrDaily(n).intPItemCnt = p_usrContract(i).usrDaily(n).intPItemCnt + intChangeNewCnt
                                p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = enuDoubleDelivery.GatherAdd

                            Else
                                '休止中でないなら実個数にも個数を加算する

                                p_usrContract(i).usrDaily(n).intItemCnt = p_usrContract(i).usrDaily(n).intItemCnt + intChangeNewCnt
                                p_usrContract(i).usrDaily(n).intPItemCnt = p_usrContract(i).usrDaily(n).intPItemCnt + intChangeNewCnt
                                p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = enuDoubleDelivery.GatherAdd

                            End If
                            p_usrContract(i).usrDaily(n).blnChangeFLG = True
                            p_usrContract(i).usrDaily(n).blnDeleteFLG = False
                        Catch ex As Exception
                            ' An exception means the gathering may not have happened. The error
                            ' flag makes the holiday keep its count in the else branch below.
                            blnChange = False
                            blnGatherErr = True
                        End Try

SkipPattern2:


                        '変更するその日に対して、、休日により除外する個数を0としてそこにデータをセットする

                        Try
                            ' The holiday's own entry is needed next. If PF_DaySearch2 throws or
                            ' returns -1, DayAdd creates one and its index is read from
                            ' p_usrContract(i).intDataInx.
                            n = PF_DaySearch2(VB.Format(dtYMD, "yyyyMMdd"))
                        Catch ex As Exception
                            Call DayAdd(VB.Format(dtYMD, "yyyyMMdd"))
                            n = p_usrContract(i).intDataInx
                        End Try
                        If n = -1 Then
                            Call DayAdd(VB.Format(dtYMD, "yyyyMMdd"))
                            n = p_usrContract(i).intDataInx
                        End If

                        ' The holiday is zeroed when its count was gathered onto an earlier day.
                        ' It is also zeroed on every call that is not a first check, whether or
                        ' not a target was found, unless the gathering ended in an error.
                        If blnChange Or (blnFirstCheck = False And blnGatherErr = False) Then
                            '前日の個数に加算した場合、または初回チェックでない場合は
                            '休日当日は個数0になる


                            p_usrContract(i).usrDaily(n).intItemCnt = 0
                            p_usrContract(i).usrDaily(n).intPItemCnt = 0
                            p_usrContract(i).usrDaily(n).decPlanPrice = 0
                            p_usrContract(i).usrDaily(n).decPrice = 0

                            p_usrContract(i).usrDaily(n).blnChangeFLG = True
                            p_usrContract(i).usrDaily(n).blnDeleteFLG = False
                            ' Flag 4 is what the backward and forward searches skip, so a zeroed
                            ' holiday can never absorb another day's count.
                            p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = 4

                            '集合したなら以降の休日には何もしない
                            intChangeNewCnt = 0

                        Else

                            '集合可能な日が無い場合や、追加する日が隣月度の場合
                            '追加できないため、繰り越しとして、前月度で一番初めの休日に
                            'intChangeNewCntの値で追加する

                            p_usrContract(i).usrDaily(n).intItemCnt = intChangeNewCnt
                            ' The holiday keeps its own count with GatherNone, because it could
                            ' not be moved onto an earlier day.
                            p_usrContract(i).usrDaily(n).intPItemCnt = intChangeNewCnt

                            p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = enuDoubleDelivery.GatherNone

                            p_usrContract(i).usrDaily(n).blnChangeFLG = True

                            p_usrContract(i).usrDaily(n).blnDeleteFLG = False

                            intChangeNewCnt = 0

                            ' Advancing here and jumping to NextDay bypasses the general write
                            ' below. The holiday entry is therefore not written twice, and its
                            ' price fields are left as they were.
                            dtYMD = VB.DateAdd(VB.DateInterval.Day, 1, dtYMD)

                            GoTo NextDay

                        End If

' Reached only when the count was 0, which leaves the Select with nothing changed.
SkipHolidaySet:

                    ' Consecutive holidays add up in intTempChangeItemCnt. For example, Saturday 2
                    ' and Sunday 1 are both zeroed with flag 4, and a Monday count of 1 is then
                    ' written as 4 with GatherBefore.
                    Case 3

                        '休日が連休の場合はすべての休日に個数をセットする

                        If intChangeNewCnt <> 0 Then
                            '前日が休みなので繰り越し
                            intTempChangeItemCnt = intTempChangeItemCnt + intChangeNewCnt
                            intChangeNewCnt = 0


                            Try
                                n = PF_DaySearch2(VB.Format(dtYMD, "yyyyMMdd"))
                            Catch ex As Exception
                                Call DayAdd(VB.Format(dtYMD, "yyyyMMdd"))
                                n = p_usrContract(i).intDataInx
                            End Try
                            If n = -1 Then
                                Call DayAdd(VB.Format(dtYMD, "yyyyMMdd"))
                                n = p_usrContract(i).intDataInx
                            End If

                            p_usrContract(i).usrDaily(n).intItemCnt = 0
                            p_usrContract(i).usrDaily(n).intPItemCnt = 0
                            p_usrContract(i).usrDaily(n).decPlanPrice = 0
                            p_usrContract(i).usrDaily(n).decPrice = 0

                            p_usrContract(i).usrDaily(n).blnChangeFLG = True
                            p_usrContract(i).usrDaily(n).blnDeleteFLG = False
                            p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = 4

                            ' Makes the next written entry record that it received counts from
                            ' earlier holidays.
                            intTempData = enuDoubleDelivery.GatherBefore

                        End If

                End Select

            End If

            '配達個数の変更がある場合
            If intChangeNewCnt <> 0 Then

                ' Unlike the holiday branches, only an exception from PF_DaySearch leads to DayAdd
                ' here.
                Try
                    n = PF_DaySearch(VB.Format(dtYMD, "yyyyMMdd"))
                Catch ex As Exception
                    Call DayAdd(VB.Format(dtYMD, "yyyyMMdd"))
                    n = p_usrContract(i).intDataInx
                End Try
                If i = -1 Then
                    Call DayAdd(VB.Format(dtYMD, "yyyyMMdd"))
                    i = p_usrContract(p_intDataInx).intDataInx
                End If


                ' New contracts take their price from clsContract.Price. Existing ones take the
                ' history's price for the date.
                If blnNewChange Then
                    '新規の場合は一時的に休みを設定する

                    If DateTime.Compare(clsContract.RestStartYMD, dtYMD) <= 0 And _
                            DateTime.Compare(clsContract.RestEndYMD, dtYMD) >= 0 Then

                        '休止期間中なら実個数は0にする
                        p_usrContract(i).usrDaily(n).intItemCnt = 0
                        ' In rest the actual count is 0, while the planned count includes any
                        ' carry. For example, a count of 1 with a carry of 3 gives 0 and 4.
                        p_usrContract(i).usrDaily(n).intPItemCnt = intChangeNewCnt + intTempChangeItemCnt
                        p_usrContract(i).usrDaily(n).decPlanPrice = clsContract.Price
                        p_usrContract(i).usrDaily(n).decPrice = clsContract.Price

                        p_usrContract(i).usrDaily(n).blnChangeFLG = True
                        p_usrContract(i).usrDaily(n).blnDeleteFLG = False

                        p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = intTempData
                    Else
                        '休止期間中でないなら個数をセットする
                        p_usrContract(i).usrDaily(n).intItemCnt = intChangeNewCnt + intTempChangeItemCnt
                        p_usrContract(i).usrDaily(n).intPItemCnt = intChangeNewCnt + intTempChangeItemCnt
                        p_usrContract(i).usrDaily(n).decPlanPrice = clsContract.Price
                        p_usrContract(i).usrDaily(n).decPrice = clsContract.Price

                        p_usrContract(i).usrDaily(n).blnChangeFLG = True
                        p_usrContract(i).usrDaily(n).blnDeleteFLG = False

                        p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = intTempData
                    End If

                ElseIf clsContractRireki.GF_GetRirekiRestInfo(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), intChangeOldCnt) Then
                    '休止期間中なら実個数は0にする
                    p_usrContract(i).usrDaily(n).intItemCnt = 0
                    ' The history's rest flag gives the same split: actual count 0, planned count
                    ' including the carry.
                    p_usrContract(i).usrDaily(n).intPItemCnt = intChangeNewCnt + intTempChangeItemCnt
                    p_usrContract(i).usrDaily(n).decPlanPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), intChangeOldCnt)
                    p_usrContract(i).usrDaily(n).decPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), intChangeOldCnt)

                    p_usrContract(i).usrDaily(n).blnChangeFLG = True
                    p_usrContract(i).usrDaily(n).blnDeleteFLG = False

                    p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = intTempData
                Else
                    '休止期間中でないなら個数をセットする
                    p_usrContract(i).usrDaily(n).intItemCnt = intChangeNewCnt + intTempChangeItemCnt
                    p_usrContract(i).usrDaily(n).intPItemCnt = intChangeNewCnt + intTempChangeItemCnt
                    p_usrContract(i).usrDaily(n).decPlanPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), intChangeOldCnt)
                    p_usrContract(i).usrDaily(n).decPrice = clsContractRireki.GF_GetRirekiPrice(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), intChangeOldCnt)

                    p_usrContract(i).usrDaily(n).blnChangeFLG = True
                    p_usrContract(i).usrDaily(n).blnDeleteFLG = False

                    p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = intTempData
                End If

                ' Clearing the carry, count and flag after each write ensures a carried amount
                ' lands on exactly one entry.
                intTempChangeItemCnt = 0
                intChangeNewCnt = 0
                intTempData = enuDoubleDelivery.GatherNone

            Else
                ' A day with no count has any existing non-zero entry zeroed and flagged deleted.
                ' A missing entry or an exception leaves things unchanged.
                Try

                    '個数を求める

                    n = PF_DaySearch(VB.Format(dtYMD, "yyyyMMdd"))

                    If intChangeNewCnt = 0 And (p_usrContract(i).usrDaily(n).intItemCnt <> 0 Or p_usrContract(i).usrDaily(n).intPItemCnt <> 0) Then

                        'エラーが発生しなかった場合は、個数を0にする
                        p_usrContract(i).usrDaily(n).intItemCnt = 0
                        p_usrContract(i).usrDaily(n).intPItemCnt = 0
                        p_usrContract(i).usrDaily(n).blnDeleteFLG = True
                        p_usrContract(i).usrDaily(n).blnChangeFLG = True

                    End If

                Catch ex As Exception
                    'エラーが発生した場合は変更なし
                    Err.Clear()
                End Try

            End If

            ' Normal advance. The early exits above advance before jumping past this line.
            dtYMD = VB.DateAdd(VB.DateInterval.Day, 1, dtYMD)

NextDay:
        Loop

        ' Runs only when counts were taken from history, because it relies on the history's
        ' delivery types and holiday types.
        If blnReOrHoliday = False Then

            '休む日が前の場合で集合がある場合、繰り越され集合のはずなので、
            '変更で加算された日に前日の休みを集合してしまう場合がある。
            'その場合、集合してしまった護感を行った日は-1を加算する必要がある

            intTempChangeItemCnt = 0

            dtYMD = clsContract.StartYMD

            ' Walks back from the contract's start day, starting with that day, while still after
            ' the period start. Consecutive After-type holidays with a count add to the carry. The
            ' first other day with a count stops the walk, and days without a count are passed
            ' over. For example, a start day that is an After holiday with count 1, a zero day
            ' before it, then a regular day with 1 gives a carry of 1.
            Do While DateTime.Compare(dtYMD, wdtTStartYMD) > 0 '契約が複数個数になる日が契約中に一度のみとは限らないので、ループ

                'とりあえず変更がある場合はそのパターンの個数を求め、
                '個数があった時点でその日付がある場合は個数加算をストップする

                Call clsContractRireki.GS_GetRirekiItemCnt(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), intChangeOldCnt, _
                                tempWeek.Mon, tempWeek.Tue, tempWeek.Wed, tempWeek.Thu, tempWeek.Fri, tempWeek.Sat, tempWeek.Sun)

                Select Case clsContractRireki.GF_GetRirekiDeliveryType(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), intChangeOldCnt)

                    Case 1
                        'すくなくともその日が隣月度にもかかっているなら、
                        '隣月度のはじめから、休みこす個数を加算している可能性があるので、
                        '前月度の最後まで加算する

                        '毎日
                        intChangeNewCnt = PF_EveryWeekFromDeliveryChange(dtYMD, clsContract, tempWeek)

                    Case 2
                        '隔週

                        '第1週から設定

                        intChangeNewCnt = PF_AnotherWeekFromDeliveryChange(dtYMD, clsContract, 1, tempWeek, clsContractRireki)

                    Case 3
                        '指定曜日

                        intChangeNewCnt = PF_ReservedWeekFromDeliveryChange(dtYMD, clsContract, _
                                                                clsContractRireki.GF_GetRirekiDeliveryTypeData(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), intChangeOldCnt), _
                                                                wdtTStartYMD, _
                                                                tempWeek)

                    Case 4
                        '第1第3

                        intChangeNewCnt = PF_AnotherWeekFromDeliveryChange(dtYMD, clsContract, 2, tempWeek, clsContractRireki)

                    Case 5
                        '第2第4

                        intChangeNewCnt = PF_AnotherWeekFromDeliveryChange(dtYMD, clsContract, 3, tempWeek, clsContractRireki)

                    Case 6
                        '第5

                        intChangeNewCnt = PF_AnotherWeekFromDeliveryChange(dtYMD, clsContract, 4, tempWeek, clsContractRireki)

                End Select
                ' Under Option Strict Off any non-zero count is treated as True.
                If intChangeNewCnt Then
                    '個数変更がある場合、休日を調べる


                    If GF_ChkTodayIsHoliday(dtYMD, "") Then
                        '休日なら
                        wintChDeli = clsContractRireki.GF_GetRirekiHolidayType(GF_DateToInt(dtYMD, enuChangeYMD.ChangeYYYYMMDD), 0)
                        If wintChDeli = enuHolidayType.After Then
                            '翌日休みの場合

                            '繰り越された際、集合された日通常配達を行ってしまったなら、その個数を加算する必要がある
                            intTempChangeItemCnt = intTempChangeItemCnt + intChangeNewCnt
                            intChangeNewCnt = 0
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                End If

                dtYMD = VB.DateAdd(VB.DateInterval.Day, -1, dtYMD)

            Loop

            ' The carry goes to the first non-holiday entry from the contract start (excluding the
            ' period end) whose actual count is non-zero, flagged GatherBefore. DayAdd may create
            ' empty entries along the way, but those hold no count and are passed over.
            If intTempChangeItemCnt <> 0 Then

                'その日に個数を加算する

                dtYMD = clsContract.StartYMD

                Do While DateTime.Compare(dtYMD, wdtTEndYMD) < 0

                    If Not GF_ChkTodayIsHoliday(dtYMD, "") Then

                        Try
                            n = PF_DaySearch2(VB.Format(dtYMD, "yyyyMMdd"))
                        Catch ex As Exception
                            Call DayAdd(VB.Format(dtYMD, "yyyyMMdd"))
                            n = p_usrContract(i).intDataInx
                        End Try
                        If n = -1 Then
                            Call DayAdd(VB.Format(dtYMD, "yyyyMMdd"))
                            n = p_usrContract(i).intDataInx
                        End If

                        If p_usrContract(i).usrDaily(n).intItemCnt <> 0 Then

                            p_usrContract(i).usrDaily(n).intItemCnt = p_usrContract(i).usrDaily(n).intItemCnt + intTempChangeItemCnt
                            p_usrContract(i).usrDaily(n).intPItemCnt = p_usrContract(i).usrDaily(n).intPItemCnt + intTempChangeItemCnt

                            p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = enuDoubleDelivery.GatherBefore
                            p_usrContract(i).usrDaily(n).blnChangeFLG = True
                            p_usrContract(i).usrDaily(n).blnDeleteFLG = False

                            Exit Do

                        End If

                    End If

                    dtYMD = VB.DateAdd(VB.DateInterval.Day, 1, dtYMD)

                Loop

            End If

        End If


        'それでも集合せず、繰り越しが出た場合、
        '契約開始日のはじめの曜日が対象であることが多いのでそこに対して、その個数を加算する

        Try

            ' The closing pass applies only to holiday types 2 and 3. The amount to add comes from
            ' PF_GetNextPrevHolidayDeliveryFromDaityo.
            If intHolidayType = 2 Then

                blnChange = False


                'その日に契約が属している場合は、一つらい表社に契約にそのデータの日があるのでそれを求める

                n = p_usrContract(p_intDataInx).intDataCnt - 1
                ' The date passed is that of entry n in contract i, where n is the last index
                ' counted on p_usrContract(p_intDataInx).
                intTempChangeItemCnt = PF_GetNextPrevHolidayDeliveryFromDaityo(clsContract, clsContractRireki, _
                                                    GF_IntToDate(p_usrContract(i).usrDaily(n).intYmd), _
                                                    intHolidayType, blnReOrHoliday)


                ' Searches from the last entry backwards for the nearest one that is not flagged
                ' 4, not in a history rest, and not deleted.
                For j As Integer = p_usrContract(i).intDataCnt - 1 To 0 Step -1

                    If p_usrContract(i).usrDaily(j).intDoubleDeliveryFLG <> 4 And _
                            clsContractRireki.GF_GetRirekiRestInfo(p_usrContract(i).usrDaily(j).intYmd, 0) = False And _
                            p_usrContract(i).usrDaily(j).blnDeleteFLG = False Then

                        n = j
                        blnChange = True

                        Exit For

                    End If
                Next

                If blnChange = False Then
                    '-1の場合、まだ契約開始日より過去の日になるので、その場合はまだ契約していない状態なので、
                    '無視する
                    GoTo SkipHolidayPattern2
                End If

                ' A returned count of 0 leaves the found entry unchanged. Otherwise both counts
                ' grow, with GatherAdd.
                If intTempChangeItemCnt <> 0 Then

                    p_usrContract(i).usrDaily(n).intItemCnt = p_usrContract(i).usrDaily(n).intItemCnt + intTempChangeItemCnt
                    p_usrContract(i).usrDaily(n).intPItemCnt = p_usrContract(i).usrDaily(n).intPItemCnt + intTempChangeItemCnt
                    p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = enuDoubleDelivery.GatherAdd
                    p_usrContract(i).usrDaily(n).blnDeleteFLG = False

                End If

            ElseIf intHolidayType = 3 Then

                blnChange = False

                ' For type 3 the date is taken from the first entry. The forward search then picks
                ' the earliest eligible entry, which receives the count with GatherBefore.
                intTempChangeItemCnt = PF_GetNextPrevHolidayDeliveryFromDaityo(clsContract, clsContractRireki, _
                                                    GF_IntToDate(p_usrContract(i).usrDaily(0).intYmd), _
                                                    intHolidayType, blnReOrHoliday)

                For j As Integer = 0 To p_usrContract(i).intDataCnt - 1

                    If p_usrContract(i).usrDaily(j).intDoubleDeliveryFLG <> 4 And _
                           clsContractRireki.GF_GetRirekiRestInfo(p_usrContract(i).usrDaily(j).intYmd, 0) = False And _
                            p_usrContract(i).usrDaily(j).blnDeleteFLG = False Then

                        n = j
                        blnChange = True

                        Exit For

                    End If
                Next

                If blnChange = False Then
                    '-1の場合、まだ契約開始日より過去の日になるので、その場合はまだ契約していない状態なので、
                    '無視する
                    GoTo SkipHolidayPattern2
                End If


                If intTempChangeItemCnt <> 0 Then

                    p_usrContract(i).usrDaily(n).intItemCnt = p_usrContract(i).usrDaily(n).intItemCnt + intTempChangeItemCnt
                    p_usrContract(i).usrDaily(n).intPItemCnt = p_usrContract(i).usrDaily(n).intPItemCnt + intTempChangeItemCnt
                    p_usrContract(i).usrDaily(n).intDoubleDeliveryFLG = enuDoubleDelivery.GatherBefore
                    p_usrContract(i).usrDaily(n).blnDeleteFLG = False

                End If
            End If

SkipHolidayPattern2:
        Catch ex As Exception
            ' Any exception in the closing pass ends it silently. Entries already changed in the
            ' day walk remain changed.
            Err.Clear()
        End Try


        '契約番号と本数から更新を行う（繰り返し処理になるため、処理の中で行う
        '（処理終了後の商品変更と繰り返し処理の制御を切り離すため〉）

        'ただし、新規の契約をオプションでも追加した場合はその契約は裏ですでに更新済みのため
        'このデータは更新しない

        If strMSG <> vbNullString Then
            ' The two messages differ by whether the period start and the history's start day fall
            ' in the same month period under clsSime. If they do, the text says delivery has not
            ' started yet; otherwise it says the counts would go into the previous month period.
            ' Both texts ask for a manual correction.
            If clsSime.GF_GetNowYMDToYM(GF_DateToInt(wdtTStartYMD, enuChangeYMD.ChangeYYYYMMDD)) = _
                    clsSime.GF_GetNowYMDToYM(clsContractRireki.GF_GetRirekiStartDay(GF_DateToInt(wdtTStartYMD, enuChangeYMD.ChangeYYYYMMDD), 0)) Then
                GS_OkOnlyInfoMSG(strMSG + "配達を開始していないため変更できませんでした。" + vbNewLine + "変更が必要な場合は手動で修正してください。")
            Else
                GS_OkOnlyInfoMSG(strMSG + "先月度への本数追加になるので変更できませんでした。" + vbNewLine + "変更が必要な場合は手動で修正してください。")
            End If
        End If
    End Sub

End Class
