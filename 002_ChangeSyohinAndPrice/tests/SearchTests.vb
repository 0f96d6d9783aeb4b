Imports System.Data
Imports System.Windows.Forms
Imports System.Reflection
Imports Xunit
Imports ChangeSyohinAndPrice

''' <summary>
''' 検索画面（frmDataSearchXGA）の条件と選択の規則。データベースを使わない部分。
''' </summary>
Public Class SearchTests

    ''' <summary>
    ''' These flags reach members of any access level, but only instance members, because Static is
    ''' not included.
    ''' </summary>
    Private Const ANY As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    ''' <summary>
    ''' In VB, controls declared WithEvents are properties, so the property lookup finds them. Plain
    ''' fields fall through to GetField. A name that is neither ends in an exception.
    ''' </summary>
    Friend Shared Function Member(ByVal o As Object, ByVal name As String) As Object
        Dim p As PropertyInfo = o.GetType().GetProperty(name, ANY)
        If p IsNot Nothing Then Return p.GetValue(o, Nothing)
        Return o.GetType().GetField(name, ANY).GetValue(o)
    End Function

    ''' <summary>
    ''' This sets fields only; properties are not searched.
    ''' </summary>
    Friend Shared Sub SetField(ByVal o As Object, ByVal name As String, ByVal value As Object)
        o.GetType().GetField(name, ANY).SetValue(o, value)
    End Sub

    ''' <summary>
    ''' GetMethod looks up by name alone, so the name must not be overloaded. The ParamArray passes
    ''' straight through as the invocation arguments.
    ''' </summary>
    Friend Shared Function Invoke(ByVal o As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return o.GetType().GetMethod(name, ANY).Invoke(o, args)
    End Function

    '検索画面を開かずに（ロードのデータベース読込なしで）条件だけを置く
    Private Shared Function NewSearch(ByVal table As String, ByVal multi As Boolean, ByVal branchVisible As Boolean) As frmDataSearchXGA
        ' Creating the form without Load means no database read happens. The search settings are
        ' written straight into the fields Load would otherwise use.
        Dim frm As New frmDataSearchXGA
        SetField(frm, "pstrTableName", table)
        SetField(frm, "pblnMultiSelect", multi)
        SetField(frm, "pblnBranchNoVisibleFlg", branchVisible)
        Return frm
    End Function

    ''' <summary>
    ''' Each inner array is one row of value and display. The tests put a DBNull pair first to act
    ''' as the blank choice.
    ''' </summary>
    Private Shared Sub Bind(ByVal cbo As ComboBox, ByVal valueMember As String, ByVal displayMember As String, ByVal ParamArray rows()() As Object)
        Dim t As New DataTable
        t.Columns.Add(valueMember, GetType(Object))
        t.Columns.Add(displayMember, GetType(Object))
        ' Each row is an Object array, so Rows.Add takes it as the list of column values.
        For Each r In rows : t.Rows.Add(r) : Next
        cbo.DisplayMember = displayMember
        cbo.ValueMember = valueMember
        cbo.DataSource = t
    End Sub

    <Theory>
    <InlineData(0, "ab%")>
    <InlineData(1, "%ab")>
    <InlineData(2, "%ab%")>
    Public Sub Keyword_IsMatchedByTheSearchWay_OnCodeNameKanaAndNickName(ByVal way As Integer, ByVal pattern As String)
        Using frm = NewSearch("MstSyohin", True, True)
            ' The surrounding spaces are trimmed: " ab " becomes "ab" in every pattern.
            CType(Member(frm, "txtSearchItem"), TextBox).Text = " ab "
            ' Way 0 gives "ab%", way 1 gives "%ab" and way 2 gives "%ab%".
            CType(Member(frm, "cmbSearchWay"), ComboBox).SelectedIndex = way

            Dim where As String = CStr(Invoke(frm, "PF_Case_SQLWhere"))

            ' The one pattern is bound four times, once for each "?" in order.
            Assert.Equal(" AND (S.Syo_CD LIKE ? OR S.Syo_Name LIKE ? OR S.Syo_Kana LIKE ? OR S.Syo_NickName LIKE ?)", where)
            Assert.Equal(New Object() {pattern, pattern, pattern, pattern}, CType(Member(frm, "pobjWhereParams"), List(Of Object)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ProductCombosAndBranch_BecomeConditions_BlankRowsDoNot()
        Using frm = NewSearch("MstSyohin", True, True)
            Bind(CType(Member(frm, "cmbTaxKubun"), ComboBox), "MstSubNo", "Note", {DBNull.Value, DBNull.Value}, {2, "外税"})
            Bind(CType(Member(frm, "cboSupplierName"), ComboBox), "Sup_ID", "Sup_Name", {DBNull.Value, DBNull.Value}, {5, "仕入先"})
            Bind(CType(Member(frm, "cboAssortName"), ComboBox), "SyoB_ID", "SyoB_Name", {DBNull.Value, DBNull.Value}, {7, "分類"})
            ' Index 1 skips the blank DBNull row and picks the real entry.
            CType(Member(frm, "cmbTaxKubun"), ComboBox).SelectedIndex = 1
            CType(Member(frm, "cboSupplierName"), ComboBox).SelectedIndex = 1
            ' Classification stays on its blank row, so no term for it appears in the WHERE
            ' clause.
            CType(Member(frm, "cboAssortName"), ComboBox).SelectedIndex = 0
            ' Branch "7" is padded to the two-digit "07".
            CType(Member(frm, "txtEdaNo"), TextBox).Text = "7"

            Dim where As String = CStr(Invoke(frm, "PF_Case_SQLWhere"))

            ' The terms are added in the order tax, supplier, branch, and their parameters follow
            ' the same order.
            Assert.Equal(" AND S.Bra_TaxKubun = ? AND S.Syo_Sup_ID = ? AND S.Branch_CD = ?", where)
            Assert.Equal(New Object() {2, 5, "07"}, CType(Member(frm, "pobjWhereParams"), List(Of Object)).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub HiddenBranches_LimitToBranch00_AndIgnoreTheBranchBox()
        Using frm = NewSearch("MstSyohin", False, False)
            CType(Member(frm, "txtEdaNo"), TextBox).Text = "3"
            ' With branches hidden, the condition is the literal '00' with no parameter, and the
            ' "3" in the box is ignored.
            Assert.Equal(" AND S.Branch_CD = '00'", CStr(Invoke(frm, "PF_Case_SQLWhere")))
        End Using
    End Sub

    <Fact>
    Public Sub Course_IsFilteredByDayNameAndStaff()
        Using frm = NewSearch("MstDeliveryCourse", True, True)
            ' The day combo has no blank row, so its bound row is the selection and becomes a
            ' condition.
            Bind(CType(Member(frm, "cboYobi"), ComboBox), "Course_Kubun", "Course_NameDay", {0, "月木"})
            Bind(CType(Member(frm, "cboStaff"), ComboBox), "Emp_ID", "Emp_Name", {DBNull.Value, DBNull.Value}, {4, "001 | 山田"})
            CType(Member(frm, "cboStaff"), ComboBox).SelectedIndex = 1

            ' The day term uses the display text 月木, not its value 0. The staff term uses Emp_ID
            ' 4, not the display text.
            Assert.Equal(" AND C.Course_NameDay = ? AND C.Course_EmpID = ?", CStr(Invoke(frm, "PF_Case_SQLWhere")))
            Assert.Equal(New Object() {"月木", 4}, CType(Member(frm, "pobjWhereParams"), List(Of Object)).ToArray())
        End Using
    End Sub

    '商品 3 行を結果として持つ検索画面（複数選択ならチェック列つき）
    Private Shared Function WithRows(ByVal multi As Boolean) As frmDataSearchXGA
        ' The grid's DataTable columns are all untyped text. The integer results asserted later
        ' (IDs and price 200) come from conversion inside the picking method.
        Dim frm = NewSearch("MstSyohin", multi, True)
        Dim grid As DataGridView = CType(Member(frm, "dtgDaityo"), DataGridView)
        Dim t As New DataTable
        For Each c In {"ID", "Record_ID", "CD", "EdaCD", "Name", "Syo_Price"} : t.Columns.Add(c) : Next
        t.Rows.Add(11, 1, "00011", "00", "牛乳", 150)
        t.Rows.Add(12, 1, "00012", "01", "ヨーグルト", 120)
        t.Rows.Add(13, 2, "00013", "00", "コーヒー", 200)
        ' A fresh BindingContext lets the grid generate its rows although the form is never shown.
        grid.BindingContext = New BindingContext
        grid.DataSource = t
        ' The check column is added as an unbound column after binding, and only in multi-select
        ' mode.
        If multi Then grid.Columns.Add(New DataGridViewCheckBoxColumn With {.Name = "CheckColumn"})
        Return frm
    End Function

    <Fact>
    Public Sub CheckedRows_AreWhatF9RequiresAndWhatIsHandedBack()
        Using frm = WithRows(True)
            Dim grid As DataGridView = CType(Member(frm, "dtgDaityo"), DataGridView)
            Dim picked() As frmDataSearchXGA.usrSearchResultSyohin = Nothing

            ' Nothing is checked yet, so the check reports False.
            Assert.False(CBool(Invoke(frm, "pifb_GridItemCheckedSelect", grid, "CheckColumn")))
            Invoke(frm, "PS_GridItemAllselect", grid, "CheckColumn", True)
            ' Unchecking row 1 leaves the rows for IDs 11 and 13 checked.
            grid.Rows(1).Cells("CheckColumn").Value = False
            Assert.True(CBool(Invoke(frm, "pifb_GridItemCheckedSelect", grid, "CheckColumn")))

            Assert.True(frm.GF_Case_GetMultiSyohinSelectItem(picked))
            ' Picked items come back in grid order.
            Assert.Equal({11, 13}, picked.Select(Function(p) p.intSyohinID).ToArray())
            Assert.Equal("00013", picked(1).strSyohinCD)
            Assert.Equal(200, picked(1).intPrice)

            Invoke(frm, "PS_GridItemAllselect", grid, "CheckColumn", False)
            ' With no checks the method returns False and hands back an empty array, not Nothing.
            Assert.False(frm.GF_Case_GetMultiSyohinSelectItem(picked))
            Assert.Empty(picked)
        End Using
    End Sub

    <Fact>
    Public Sub SingleSelect_HasNoCheckColumn_AndHandsBackTheSelectedRow()
        Using frm = WithRows(False)
            Dim grid As DataGridView = CType(Member(frm, "dtgDaityo"), DataGridView)
            Dim picked() As frmDataSearchXGA.usrSearchResultSyohin = Nothing

            ' Without a check column, select-all changes nothing, so the checked test still
            ' reports False.
            Invoke(frm, "PS_GridItemAllselect", grid, "CheckColumn", True)
            Assert.False(CBool(Invoke(frm, "pifb_GridItemCheckedSelect", grid, "CheckColumn")))
            grid.ClearSelection()
            ' In single mode the selected row, not a check box, decides what is handed back.
            grid.Rows(1).Selected = True

            Assert.True(frm.GF_Case_GetMultiSyohinSelectItem(picked))
            Assert.Equal("ヨーグルト", picked.Single().strSyohinName)
            Assert.Equal("01", picked.Single().strSyohinBranchCD)
        End Using
    End Sub

End Class
