' Keeps an in-memory table of contracts, each carrying its own array of dated delivery rows, plus
' a list of removed contracts and a holiday list loaded when the object is built. Many lookups and
' edits act on a "current" contract whose array position is held in p_intDataInx and chosen by
' SetKeyID or SetContractID; PF_DaySearch, PF_DaySearch2 and the parameterless PS_SortYMD all work
' on that contract. Deleting a contract compacts the array and resets p_intDataInx to 0, so
' callers must select a contract again afterwards. Clear empties the contract data but keeps the
' holidays.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System

Partial Public Class clsDaityoLower
    Private p_intShopID As Integer = 0
    '前月末未収金
    Private p_decMisyukin As Decimal = System.Decimal.Zero
    '入金額
    Private p_decNyukin As Decimal = System.Decimal.Zero
    '入金予定額
    Private p_decNyukinPlan As Decimal = System.Decimal.Zero

    'データ数

    Private Structure usrContract
        ''' <summary>
        ''' One contract row with its delivery rows; intDataCnt counts the usrDaily entries in use,
        ''' which can be one fewer than the array holds because ReDim takes an upper index, not a
        ''' length.
        ''' </summary>
        Dim intDeliveryID As Integer
        Dim intContractID As Integer
        Dim intSyohinID As Integer
        Dim intSyohinRecordID As Integer
        Dim strSyohinCD As String
        Dim intSyohinEdaID As Integer
        Dim strSyohinEdaCD As String
        Dim usrDaily() As clsDaityoLower.usrDaily
        Dim intDataCnt As Integer
        ''' <summary>
        ''' Reset to 0 by DeleteNohin whenever a row is physically removed.
        ''' </summary>
        Dim intDataInx As Integer
        Dim strSyohinName As String
        Dim intRenkeiID As Integer
        Dim intTaxKbn As Integer
        Dim intReducedTaxRate As Integer  '20141021
        Dim decSyokei As Decimal
        Dim decNormalTaxTotal As Decimal  '20141021
        Dim decReducedTaxTotal As Decimal  '20141021
        Dim intSeikyuCalc As Integer  '20141021
    End Structure

    ''' <summary>
    ''' Both flags are set back to False by Clear.
    ''' </summary>
    Private p_blnChangeZenkuri As Boolean = False
    Private p_blnNohinFirstAccess As Boolean = False

    ''' <summary>
    ''' One delivery day; intYmd is compared with CInt of a date string, so "20240315" matches a row
    ''' whose intYmd is 20240315.
    ''' </summary>
    Private Structure usrDaily
        '納品ID
        Dim intNohinID As Integer
        '年月
        Dim intYmd As Integer
        '個数
        Dim intItemCnt As Integer
        ''' <summary>
        ''' Zeroed together with intItemCnt when a row with a positive intNohinID is cancelled.
        ''' </summary>
        Dim intPItemCnt As Integer
        '単価
        Dim decPrice As Decimal   '20180823 double to decimal
        '予定単価
        Dim decPlanPrice As Decimal
        '変更されたフラグ
        Dim blnChangeFLG As Boolean
        'キャンセル
        Dim blnDeleteFLG As Boolean
        '曜日配列用
        Dim intWeekDay As Integer
        '二便FLG
        Dim intDoubleDeliveryFLG As Integer
    End Structure

    ''' <summary>
    ''' Scans the current contract's rows in order and returns the first index whose date matches;
    ''' the loop variable is the function result, so Exit Function returns it. For rows 20240301 and
    ''' 20240302, "20240302" gives 1. No match throws ArgumentException, and a non-numeric string
    ''' fails in CInt.
    ''' </summary>
    Private Function PF_DaySearch(ByVal strYmd As String) As Integer

        For PF_DaySearch = 0 To p_usrContract(p_intDataInx).intDataCnt - 1
            If p_usrContract(p_intDataInx).usrDaily(PF_DaySearch).intYmd = CInt(strYmd) Then
                Exit Function
            End If
        Next

        Throw New ArgumentException
    End Function
    ''' <summary>
    ''' Same scan as PF_DaySearch, but returns -1 on no match so callers can test for a date without
    ''' catching an exception.
    ''' </summary>
    Private Function PF_DaySearch2(ByVal strYmd As String) As Integer

        For PF_DaySearch2 = 0 To p_usrContract(p_intDataInx).intDataCnt - 1
            If p_usrContract(p_intDataInx).usrDaily(PF_DaySearch2).intYmd = CInt(strYmd) Then
                Exit Function
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Monday is 0 and Sunday is 6.
    ''' </summary>
    Private Enum week As Integer
        Mon = 0
        Tue
        Wed
        Thu
        Fri
        Sat
        Sun
    End Enum

    Private Structure WeekPattern
        Dim Mon As Integer
        Dim Tue As Integer
        Dim Wed As Integer
        Dim Thu As Integer
        Dim Fri As Integer
        Dim Sat As Integer
        Dim Sun As Integer
    End Structure

    ''' <summary>
    ''' Returns True if any of the first p_intDataCnt contracts has the ID, otherwise the default
    ''' False; unlike SetKeyID it leaves the current contract unchanged.
    ''' </summary>
    Public Function GF_ContractIDSearch(ByVal intContractID As Integer) As Boolean
        Dim ii As Integer

        For ii = 0 To p_intDataCnt - 1
            If p_usrContract(ii).intContractID = intContractID Then
                GF_ContractIDSearch = True
                Exit Function
            End If
        Next
    End Function

    ''' <summary>
    ''' Makes the first matching contract current and returns True; on no match it returns False and
    ''' p_intDataInx keeps its old value.
    ''' </summary>
    Public Function SetKeyID(ByVal intContractID As Integer) As Boolean
        Dim ii As Integer = 0

        For ii = 0 To p_intDataCnt - 1
            If p_usrContract(ii).intContractID = intContractID Then
                p_intDataInx = ii
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Holidays, the year-month and the client ID survive this reset.
    ''' </summary>
    Public Sub Clear()
        p_usrContract = Nothing
        p_intDataInx = 0
        p_intDataCnt = 0
        p_intDelDataCnt = 0
        p_usrDelContract = Nothing
        p_blnChangeZenkuri = False
        p_blnNohinFirstAccess = False
    End Sub

    ''' <summary>
    ''' Selects the current contract like SetKeyID, but through PF_IDSearch, and throws
    ''' ArgumentOutOfRangeException instead of returning False.
    ''' </summary>
    Public Sub SetContractID(ByVal intContractID As Integer)
        Dim intInx As Integer

        intInx = PF_IDSearch(intContractID)

        If intInx = -1 Then
            Throw New ArgumentOutOfRangeException
        End If

        p_intDataInx = intInx
    End Sub


    ''' <summary>
    ''' Gives the contract ID to the first row with the matching intRenkeiID; later matches are not
    ''' touched and no match changes nothing.
    ''' </summary>
    Public Sub LinkContract(ByVal intContractID As Integer, ByVal intRenkeiID As Integer)
        For ii As Integer = 0 To p_intDataCnt - 1
            If p_usrContract(ii).intRenkeiID = intRenkeiID Then
                p_usrContract(ii).intContractID = intContractID
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Exchange sort by ascending intYmd on the contract found by PF_IDSearch: each later row with
    ''' a smaller date swaps into position ii. Dates 3,1,2 become 1,3,2 on the first pass, then
    ''' 1,2,3.
    ''' </summary>
    Private Sub PS_SortYMD(ByVal intContractID As Integer)
        Dim i As Integer
        Dim ii As Integer
        Dim kk As Integer = PF_IDSearch(intContractID)
        Dim uDaily As usrDaily

        For ii = 0 To p_usrContract(kk).intDataCnt - 1
            For i = ii To p_usrContract(kk).intDataCnt - 1
                If p_usrContract(kk).usrDaily(ii).intYmd > p_usrContract(kk).usrDaily(i).intYmd Then
                    'ワークに日データを代入
                    uDaily = p_usrContract(kk).usrDaily(ii)
                    p_usrContract(kk).usrDaily(ii) = p_usrContract(kk).usrDaily(i)
                    p_usrContract(kk).usrDaily(i) = uDaily
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Same sort as the overload above, applied to the current contract.
    ''' </summary>
    Private Sub PS_SortYMD()
        Dim i As Integer
        Dim ii As Integer
        Dim kk As Integer = p_intDataInx
        Dim uDaily As usrDaily

        For ii = 0 To p_usrContract(kk).intDataCnt - 1
            For i = ii To p_usrContract(kk).intDataCnt - 1
                If p_usrContract(kk).usrDaily(ii).intYmd > p_usrContract(kk).usrDaily(i).intYmd Then
                    'ワークに日データを代入
                    uDaily = p_usrContract(kk).usrDaily(ii)
                    p_usrContract(kk).usrDaily(ii) = p_usrContract(kk).usrDaily(i)
                    p_usrContract(kk).usrDaily(i) = uDaily
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reorders contracts to follow clsContract: each ID found is swapped into the next front slot
    ''' intA. Local order B,A,C with clsContract order A,B gives A,B,C; contracts missing from
    ''' clsContract end up behind the matched ones.
    ''' </summary>
    Public Sub GS_SortContractID(ByVal clsContract As clsDaityoContract)
        Dim intC As Integer
        Dim intD As Integer
        Dim intA As Integer
        Dim usrSwap As usrContract = New usrContract

        intA = 0

        For intC = 0 To clsContract.DataCount - 1
            For intD = 0 To p_intDataCnt - 1
                If clsContract.ContractID(intC) = p_usrContract(intD).intContractID Then
                    usrSwap = p_usrContract(intA)
                    p_usrContract(intA) = p_usrContract(intD)
                    p_usrContract(intD) = usrSwap
                    intA = intA + 1
                    Exit For
                End If
            Next
        Next
    End Sub


    ''' <summary>
    ''' An unknown ID returns quietly; otherwise the row is removed and later rows shift one slot
    ''' left.
    ''' </summary>
    Public Sub DeleteContract(ByVal intContractID As Integer)
        Dim ii As Integer
        Dim kk As Integer = PF_IDSearch(intContractID)

        If kk < 0 Then
            Exit Sub
        End If

        ' Only contracts with a positive ID are copied to the deleted list; others are dropped
        ' without a record.
        If intContractID > 0 Then
            ' Grows the deleted list by one, so index p_intDelDataCnt becomes its new last slot.
            ReDim Preserve p_usrDelContract(p_intDelDataCnt)
            p_usrDelContract(p_intDelDataCnt) = p_usrContract(kk)
            p_intDelDataCnt = p_intDelDataCnt + 1
        End If

        ' Structure assignment copies the array reference, so the copy in p_usrDelContract still
        ' points to the rows.
        p_usrContract(kk).usrDaily = Nothing

        p_usrContract(kk) = New usrContract

        For ii = kk + 1 To p_intDataCnt - 1
            p_usrContract(ii - 1) = p_usrContract(ii)
            p_usrContract(ii) = New usrContract
        Next
        p_intDataCnt = p_intDataCnt - 1

        ' The old index may now name a different contract or lie past the end.
        p_intDataInx = 0

        ' The upper bound equals the new count, so one spare slot stays after the last contract.
        ReDim Preserve p_usrContract(p_intDataCnt)

    End Sub

    ''' <summary>
    ''' Finds the contract by ID and the row by date; an unknown date throws ArgumentException. A
    ''' row with a positive intNohinID is kept, emptied and flagged as deleted and changed; any
    ''' other row is removed and the count reduced.
    ''' </summary>
    Public Sub DeleteNohin(ByVal intContractID As Integer, ByVal intYMD As Integer)
        Dim ii As Integer
        Dim kk As Integer = PF_IDSearch(intContractID)
        Dim KD As Integer = -1

        For ii = 0 To p_usrContract(kk).intDataCnt - 1
            If p_usrContract(kk).usrDaily(ii).intYmd = intYMD Then
                KD = ii
                Exit For
            End If
        Next

        If KD = -1 Then
            Throw New ArgumentException
        End If

        'キャンセロール
        If p_usrContract(kk).usrDaily(KD).intNohinID > 0 Then
            p_usrContract(kk).usrDaily(KD).intItemCnt = 0
            p_usrContract(kk).usrDaily(KD).intPItemCnt = 0
            p_usrContract(kk).usrDaily(KD).blnDeleteFLG = True
            p_usrContract(kk).usrDaily(KD).blnChangeFLG = True 'True  20130903
        Else
            p_usrContract(kk).usrDaily(KD) = New usrDaily

            ' Shifts later rows one slot left; after the loop the slot past the new count still
            ' holds a copy of the last row.
            For ii = KD + 1 To p_usrContract(kk).intDataCnt - 1
                p_usrContract(kk).usrDaily(ii - 1) = New usrDaily
                p_usrContract(kk).usrDaily(ii - 1) = p_usrContract(kk).usrDaily(ii)
            Next

            p_usrContract(kk).intDataCnt = p_usrContract(kk).intDataCnt - 1

            p_usrContract(kk).intDataInx = 0

            ReDim Preserve p_usrContract(kk).usrDaily(p_usrContract(kk).intDataCnt)
        End If
    End Sub

    ''' <summary>
    ''' Compares full Date values, so the time parts must match too; strHolidayName is set only on a
    ''' match and otherwise keeps the caller's value.
    ''' </summary>
    Public Function GF_ChkTodayIsHoliday(ByVal dteToday As Date, Optional ByRef strHolidayName As String = "") As Boolean
        Dim ii As Integer

        For ii = 0 To p_intHolidayCnt - 1
            If dteToday = p_usrHoliday(ii).dteHoliday Then
                strHolidayName = p_usrHoliday(ii).strHolidayName
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Reads yyyymm from the first six characters and parses it as the first of that month; if
    ''' parsing fails the result is 0. Leap years follow the Gregorian rule: 190002 gives 28, 200002
    ''' and 202402 give 29.
    ''' </summary>
    Private Function PF_MonthEnd(ByVal strSetYM As String) As Integer
        Dim intSetMonth As Integer
        Dim intSetYear As Integer

        Try
            intSetMonth = Month(CDate(Mid(strSetYM, 1, 4) & "/" & Mid(strSetYM, 5, 2) & "/01"))
            intSetYear = Year(CDate(Mid(strSetYM, 1, 4) & "/" & Mid(strSetYM, 5, 2) & "/01"))
        Catch Ex As Exception
            Exit Function
        End Try

        Select Case intSetMonth
            Case 1, 3, 5, 7, 8, 10, 12
                PF_MonthEnd = 31
            Case 4, 6, 9, 11
                PF_MonthEnd = 30
            Case 2
                If intSetYear Mod 4 = 0 Then
                    If intSetYear Mod 100 = 0 Then
                        If intSetYear Mod 400 = 0 Then
                            PF_MonthEnd = 29
                        Else
                            PF_MonthEnd = 28
                        End If
                    Else
                        PF_MonthEnd = 29
                    End If
                Else
                    PF_MonthEnd = 28
                End If
        End Select
    End Function

    ''' <summary>
    ''' With Option Strict Off, Left(...) - 1 converts the year text to a number, so "202403" loads
    ''' 2023, 2024 and 2025; each call gets the same holiday array and count by reference, letting
    ''' GF_ChkTodayIsHoliday cover dates across those years.
    ''' </summary>
    Public Sub New(ByVal strYM As String, ByVal intClientID As Integer)
        p_strYM = strYM
        p_intClientID = intClientID
        Call Mod_Common.GS_GetHolidayYear(CInt(Left(p_strYM, 4) - 1), p_usrHoliday, p_intHolidayCnt)
        Call Mod_Common.GS_GetHolidayYear(CInt(Left(p_strYM, 4)), p_usrHoliday, p_intHolidayCnt)
        Call Mod_Common.GS_GetHolidayYear(CInt(Left(p_strYM, 4) + 1), p_usrHoliday, p_intHolidayCnt)

    End Sub

    ''' <summary>
    ''' Same holiday loading as the other constructor, with the client ID set to 0.
    ''' </summary>
    Public Sub New(ByVal strYM As String)
        p_strYM = strYM
        p_intClientID = 0

        Call Mod_Common.GS_GetHolidayYear(CInt(Left(p_strYM, 4) - 1), p_usrHoliday, p_intHolidayCnt)
        Call Mod_Common.GS_GetHolidayYear(CInt(Left(p_strYM, 4)), p_usrHoliday, p_intHolidayCnt)
        Call Mod_Common.GS_GetHolidayYear(CInt(Left(p_strYM, 4) + 1), p_usrHoliday, p_intHolidayCnt)
    End Sub

End Class
