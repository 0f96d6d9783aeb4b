' Tree view whose check boxes cascade: changing a node's check sets every descendant to the same
' state and recomputes each ancestor up to the root. BeforeCheck records in pflgCheck that the
' user toggled a box, so that NodeMouseClick, which also sees that click, does not toggle it a
' second time. Clicks elsewhere on a node toggle it in code. Keyboard toggles are cascaded in
' AfterCheck, and mouse ones in NodeMouseClick.
Option Explicit On
Option Strict Off
Imports System.Windows.Forms

Public Class SVTreeView
    Inherits TreeView
    ''' <summary>
    ''' True between a user-initiated BeforeCheck and the handler that consumes it; it is cleared
    ''' after each cascade.
    ''' </summary>
    Private pflgCheck As Boolean

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If


    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Checks set by code arrive with Action Unknown and are ignored, which keeps the cascade's own
    ''' Checked assignments from re-entering it.
    ''' </summary>
    Private Sub SVTreeView_AfterCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles Me.AfterCheck
        If e.Action <> TreeViewAction.Unknown Then
            If e.Action = TreeViewAction.ByKeyboard Then
                '子ノードにチェックとチェックを外す処理
                PS_TreeViewCheckChildNode(e.Node)
                '親ノードに同様に処理
                PS_TreeViewCheckParentNode(e.Node)
                pflgCheck = False
            End If
        End If
    End Sub 'AfterCheck
    Private Sub SVTreeView_BeforeCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles Me.BeforeCheck
        If e.Action <> TreeViewAction.Unknown Then
            pflgCheck = True
        End If
    End Sub 'BeforeCheck
    ''' <summary>
    ''' Clicks on the expand glyph are ignored. Because sender is an Object, SelectedNode is set
    ''' through late binding under Option Strict Off.
    ''' </summary>
    Private Sub SVTreeView_NodeMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles Me.NodeMouseClick
        If Me.CheckBoxes = True Then
            If Me.HitTest(e.Location).Location = TreeViewHitTestLocations.PlusMinus Then
                Exit Sub
            End If
            If pflgCheck = False Then
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    '左クリック時 すでにチェックしてあればアンチェック 逆の場合チェック
                    If e.Node.Checked = True Then
                        e.Node.Checked = False
                    Else
                        e.Node.Checked = True
                    End If
                End If
            End If
            '選択を喪失させないための対応
            sender.SelectedNode = e.Node
            '子ノードにチェックとチェックを外す処理
            PS_TreeViewCheckChildNode(e.Node)
            '親ノードに同様に処理
            PS_TreeViewCheckParentNode(e.Node)
            pflgCheck = False
        End If
    End Sub 'NodeMouseClick
    ''' <summary>
    ''' Recursively copies the node's check state to every descendant, depth first.
    ''' </summary>
    Private Sub PS_TreeViewCheckChildNode(ByVal Node As Object)

        Dim iflgChecked As Boolean
        iflgChecked = Node.Checked
        For ii As Integer = 0 To Node.Nodes.Count - 1
            Node.Nodes.Item(ii).Checked = iflgChecked
            Me.PS_TreeViewCheckChildNode(Node.Nodes(ii))
        Next

    End Sub
    ''' <summary>
    ''' A checked node checks its parent only when every sibling is checked; an unchecked node
    ''' always unchecks the parent. Example: with siblings A checked and B unchecked, checking A
    ''' leaves the parent unchecked, and then checking B checks it. The method recurses until it
    ''' reaches a root node at Level 0.
    ''' </summary>
    Private Sub PS_TreeViewCheckParentNode(ByVal Node As Object)
        Dim i As Integer
        Dim prmCopyNode As Boolean
        Dim blnChecked As Boolean
        Dim itemCount As Integer

        If Node.level = 0 Then
            Exit Sub
        End If

        blnChecked = Node.Checked
        prmCopyNode = blnChecked

        itemCount = Node.Parent.Nodes.Count
        If blnChecked = True Then
            '親の兄弟がチェックされているかを確認
            For i = 0 To itemCount - 1
                '自分でない場合に
                If blnChecked <> Node.Parent.Nodes.Item(i).Checked Then
                    '親の兄弟にチェックがないならば
                    '自分をチェックつける
                    prmCopyNode = Node.Parent.Nodes.Item(i).Checked
                    Exit For
                End If
            Next
            Node.Parent.Checked = prmCopyNode
        Else
            For i = 0 To itemCount - 1
                '自分でない場合に
                If blnChecked <> Node.Parent.Nodes.Item(i).Checked Then
                    prmCopyNode = blnChecked
                    Exit For
                End If
            Next
            Node.Parent.Checked = prmCopyNode
        End If

        '親ノードに遡る
        Me.PS_TreeViewCheckParentNode(Node.Parent)

    End Sub
End Class
