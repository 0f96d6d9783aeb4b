Imports System.Reflection

''' <summary>Owner-drawn tabs, tree check rules, the kept ChangeBackColorFlg.</summary>
Public Class TreeTabPanelTests
    <Fact>
    Public Sub TabsDrawnInActiveAndNotActiveColours()
        Dim tabs As New SVTabControl With {.ActiveBackColor = Color.Yellow, .NotActiveBackColor = Color.Blue}
        tabs.TabPages.Add("一覧")
        tabs.TabPages.Add("詳細")
        ' The bitmap gives a drawing surface whose pixels can be read back afterwards.
        Using f As Form = PF_Show(tabs), bmp As New Bitmap(200, 40), g As Graphics = Graphics.FromImage(bmp)
            Assert.Equal(TabDrawMode.OwnerDrawFixed, tabs.DrawMode)
            ' OnDrawItem is looked up on TabControl, but Invoke runs the SVTabControl override,
            ' because reflection calls virtual methods on the instance's own type.
            Dim draw As MethodInfo = GetType(TabControl).GetMethod("OnDrawItem", BindingFlags.Instance Or BindingFlags.NonPublic)
            ' Tab 0 is drawn Selected in the left 100x40 rectangle and tab 1 unselected in the
            ' right one. Pixels (2,2) and (102,2) lie inside each and must carry the active and
            ' not-active back colours.
            draw.Invoke(tabs, New Object() {New DrawItemEventArgs(g, tabs.Font, New Rectangle(0, 0, 100, 40), 0, DrawItemState.Selected)})
            draw.Invoke(tabs, New Object() {New DrawItemEventArgs(g, tabs.Font, New Rectangle(100, 0, 100, 40), 1, DrawItemState.None)})
            Assert.Equal(Color.Yellow.ToArgb(), bmp.GetPixel(2, 2).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(102, 2).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub CheckingNodesCascadesToChildrenAndParents()
        ' Height 200 leaves room for all four nodes once they are expanded.
        Dim tree As New SVTreeView With {.CheckBoxes = True, .Height = 200}
        Dim root As TreeNode = tree.Nodes.Add("商品")
        Dim milk As TreeNode = root.Nodes.Add("牛乳")
        Dim lowFat As TreeNode = milk.Nodes.Add("低脂肪")
        Dim yogurt As TreeNode = root.Nodes.Add("ヨーグルト")
        ' Expanding before showing gives every node real Bounds, and the click points are computed
        ' from those.
        tree.ExpandAll()
        Using f As Form = PF_Show(tree)
            ' ラベルのクリックでチェックが切り替わり、子へ伝わる
            PS_Click(tree, New Point(milk.Bounds.Left + 5, milk.Bounds.Top + 3))
            Assert.True(milk.Checked)
            Assert.True(lowFat.Checked)
            Assert.False(root.Checked)
            ' 兄弟すべてにチェックが付くと親も付く
            PS_Click(tree, New Point(yogurt.Bounds.Left + 5, yogurt.Bounds.Top + 3))
            ' Root becomes checked only once both of its children are checked.
            Assert.True(root.Checked)
            ' 子を外すと祖先まで外れる
            PS_Click(tree, New Point(lowFat.Bounds.Left + 5, lowFat.Bounds.Top + 3))
            Assert.False(milk.Checked)
            Assert.False(root.Checked)
            Assert.True(yogurt.Checked)
            ' 展開記号のクリックは開閉だけで、チェックは変えない
            PS_Click(tree, New Point(milk.Bounds.Left - 28, milk.Bounds.Top + milk.Bounds.Height \ 2))
            Assert.False(milk.IsExpanded)
            Assert.False(milk.Checked)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeBackColorFlgKept()
        Dim grp As New SVGroupBox With {.ChangeBackColorFlg = True}
        Dim lbl As New SVLabel With {.ChangeBackColorFlg = True}
        ' The panel built with the container constructor keeps the flag through showing, while a
        ' parameterless one starts False.
        Dim pnl As New SVPanel(New ComponentModel.Container) With {.ChangeBackColorFlg = True}
        Using f As Form = PF_Show(grp, lbl, pnl)
            Assert.True(grp.ChangeBackColorFlg AndAlso lbl.ChangeBackColorFlg AndAlso pnl.ChangeBackColorFlg)
            Assert.False(New SVPanel().ChangeBackColorFlg)
        End Using
    End Sub
End Class
