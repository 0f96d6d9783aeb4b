' Provides shared helpers: check-state propagation for tree nodes, course structures, and
' conversion of a year-month plus closing day into a date string. The two tree routines recurse in
' opposite directions. The child routine pushes a node's state down to every descendant, and the
' parent routine re-evaluates each ancestor up to the root. Node is late bound under Option Strict
' Off, so Checked, Nodes, Parent and level are resolved at run time.
Option Strict Off
Option Explicit On
Public Module mod_seikyu_cmn
    '--------------------------------------------------------------------------------
    '　機能 : 引数で渡されたノード以下のノードをすべてチェック状態に変更する
    '　引数 : IN      Node　　 : ノード
    '--------------------------------------------------------------------------------
    Public Sub GS_TreeViewCheckChildNode(ByVal Node)
        Dim i As Integer
        Dim lngCount As Integer
        Dim fSelect As Boolean

        fSelect = Node.Checked

        lngCount = Node.Nodes.Count
        ' Each child takes the node's state before recursing, so the whole subtree ends up
        ' matching. A leaf has no children, which ends the recursion.
        For i = 0 To lngCount - 1
            Node.Nodes.Item(i).Checked = fSelect
            Call GS_TreeViewCheckChildNode(Node.Nodes(i))
        Next
    End Sub

    '--------------------------------------------------------------------------------
    '　機能 : 引数で渡されたノードの親ノードがチェック状態かどうかチェックする
    '         すべてのチェック状態の場合、親ノードをチェック状態に変更する
    '　引数 : IN      Node　　 : ノード
    '--------------------------------------------------------------------------------
    Public Sub GS_TreeViewCheckParentNode(ByVal Node)
        Dim i As Integer
        Dim lngCount As Integer
        Dim fSelect As Boolean
        Dim NewNode As Boolean

        ' A level-0 node has no parent, which ends the upward recursion.
        If Node.level = 0 Then
            Exit Sub
        End If

        fSelect = Node.Checked
        NewNode = fSelect

        lngCount = Node.Parent.Nodes.Count
        ' A checked node leaves its parent checked only if every sibling is checked. Example: with
        ' three siblings and one unchecked, the first mismatch sets NewNode to False.
        If fSelect Then
            For i = 0 To lngCount - 1
                If fSelect <> Node.Parent.Nodes.Item(i).Checked Then
                    NewNode = Node.Parent.Nodes.Item(i).Checked
                    Exit For
                End If
            Next
            Node.Parent.Checked = NewNode
        Else
            ' Here fSelect is False, so NewNode stays False whether or not a sibling differs, and
            ' the parent is always unchecked.
            For i = 0 To lngCount - 1
                If fSelect <> Node.Parent.Nodes.Item(i).Checked Then
                    NewNode = fSelect
                    Exit For
                End If
            Next
            Node.Parent.Checked = NewNode
        End If

        ' The parent's new state is then used to re-evaluate the grandparent, and so on upward.
        Call GS_TreeViewCheckParentNode(Node.Parent)
    End Sub

    '--------------------------------------------------------------------------------
    '　機能 : コース情報格納用構造体
    '--------------------------------------------------------------------------------
    Structure CourseInfo
        ''' <summary>
        ''' A course with its child courses held in the nested array.
        ''' </summary>
        Dim intID As Integer
        Dim intCD As Integer
        Dim strName As String
        Dim sttCourse() As CourseChildInfo

    End Structure
    Structure CourseChildInfo
        Dim intID As Integer
        Dim intCD As Integer
        Dim strName As String

    End Structure

    '--------------------------------------------------------------------------------
    '　機能 : 締日情報を売上日付に変換
    '--------------------------------------------------------------------------------
    Public Sub GS_GetUriageEndDate(ByVal strYM As String, _
                                   ByVal intSimeDay As Integer, _
                                   ByRef strDate As String)
        Dim strConvDay As String

        ' strYM is read as yyyyMM, so "202402" becomes "2024/02".
        strYM = Left(strYM, 4) & "/" & Mid(strYM, 5, 2)
        ' A closing day of 30 or more means month end: 2024/03/01 minus one day gives the 29th of
        ' February 2024. The result is a Date assigned to a String, so its text follows the
        ' current culture's date format.
        If intSimeDay >= 30 Then
            '月末の場合
            '指定年月の翌月の１日を求める
            strConvDay = DateAdd(DateInterval.Month, 1, CDate(strYM & "/01"))
            '指定年月の翌月の１日に「-1」を加算する
            strConvDay = DateAdd(DateInterval.Day, -1, CDate(strConvDay))
        Else
            '月末以外の場合
            'そのまま締日とする
            strConvDay = strYM & "/" & intSimeDay
        End If
        strDate = strConvDay

        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns the number of days in the month of a "yyyy/MM" string. If the date cannot be parsed,
    ''' it exits with the default value 0.
    ''' </summary>
    Private Function PF_MonthEnd(ByVal strCheckYM As String) As Integer
        Dim IntCheckMonth As Integer
        Dim intCheckYear As Integer

        Try
            IntCheckMonth = DateAndTime.Month(CDate(strCheckYM & "/01"))
            intCheckYear = DateAndTime.Year(CDate(strCheckYM & "/01"))
        Catch ex As Exception
            Err.Clear()
            Exit Function
        End Try

        '月の判定
        Select Case IntCheckMonth
            Case 1, 3, 5, 7, 8, 10, 12      '1月、3月、5月、7月、8月、10月、12月は31日
                Return 31
            Case 4, 6, 9, 11                '4月、6月、9月、11月は30日
                Return 30
            Case 2                          '2月の場合
                '閏年判定
                If intCheckYear Mod 4 = 0 Then
                    If intCheckYear Mod 100 = 0 Then
                        If intCheckYear Mod 400 = 0 Then   '閏年
                            Return 29
                        Else                            '閏年でない
                            Return 28
                        End If
                    Else                                '閏年
                        Return 29
                    End If
                Else                                    '閏年でない
                    Return 28
                End If
        End Select

    End Function

End Module
