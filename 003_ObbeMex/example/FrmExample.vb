''' <summary>
''' ObbeMex の使用例。各コントロールを一つずつ並べ、入力・フォーカス移動・チェックを試せるようにする。
''' </summary>
Public Class FrmExample
    Inherits Form

    ''' <summary>
    ''' Entry point that shows the example form until it is closed.
    ''' </summary>
    Public Shared Sub Main()
        Application.Run(New FrmExample)
    End Sub

    Public Sub New()
        Text = "ObbeMex"
        ClientSize = New Size(760, 560)
        ' y is the top of the next row, and PS_Add advances it by 28 for each row.
        Dim y As Integer = 10
        ' 入力形式ごとの SVTextBox
        For Each style As SVTextBox.EntryStyle In [Enum].GetValues(GetType(SVTextBox.EntryStyle))
            Dim txt As New SVTextBox With {.Name = "txt" & style.ToString(), .LimitNumericOnly = style, .Location = New Point(200, y), .Width = 150}
            ' Styles whose names contain Decimal get DecimalCommaFormat 2, and NumericOnly gets
            ' ZeroFormat 5.
            If style.ToString().Contains("Decimal") Then txt.DecimalCommaFormat = 2
            If style = SVTextBox.EntryStyle.NumericOnly Then txt.ZeroFormat = 5
            PS_Add(style.ToString(), txt, y)
        Next
        PS_Add("SVMaskedTextBox", New SVMaskedTextBox With {.Mask = "000-0000"}, y)
        PS_Add("SVCharMask", New SVCharMask, y)
        PS_Add("SVDate", New SVDate, y)
        Dim inCombo As New SVInputCombo
        inCombo.Items.AddRange(New Object() {"東京", "大阪"})
        PS_Add("SVInputCombo", inCombo, y)
        Dim cmb As New SVCombo
        cmb.Items.AddRange(New Object() {"A", "B", "C"})
        PS_Add("SVCombo", cmb, y)
        PS_Add("SVCheckBox", New SVCheckBox With {.Text = "確認"}, y)
        PS_Add("SVRadioButton", New SVRadioButton With {.Text = "選択"}, y)
        PS_Add("SVButton", New SVButton With {.Text = "実行"}, y)

        ' The tree, tabs and group box sit in a second column from x 380, outside PS_Add's rows.
        Dim tree As New SVTreeView With {.Name = "tree", .CheckBoxes = True, .Location = New Point(380, 10), .Size = New Size(170, 200)}
        Dim root As TreeNode = tree.Nodes.Add("商品")
        ' Gives the tree three levels, so checking works on nested nodes.
        root.Nodes.Add("牛乳").Nodes.Add("低脂肪")
        root.Nodes.Add("ヨーグルト")
        tree.ExpandAll()
        Dim tabs As New SVTabControl With {.Name = "tabs", .Location = New Point(560, 10), .Size = New Size(190, 200)}
        tabs.TabPages.Add("一覧")
        tabs.TabPages.Add("詳細")
        Dim grp As New SVGroupBox With {.Text = "SVGroupBox", .Location = New Point(380, 230), .Size = New Size(370, 120), .ChangeBackColorFlg = True}
        grp.Controls.Add(New SVLabel With {.Text = "SVLabel", .Location = New Point(10, 25)})
        grp.Controls.Add(New SVPanel With {.BackColor = Color.LightYellow, .Location = New Point(10, 55), .Size = New Size(200, 50)})
        ' The second-column controls are added last, after all the PS_Add rows.
        Controls.AddRange(New Control() {tree, tabs, grp})
    End Sub

    ''' <summary>
    ''' Puts a caption label at x 10, 3 px lower to line up with the control's text, and the control
    ''' at x 200 with width 150.
    ''' </summary>
    Private Sub PS_Add(ByVal caption As String, ByVal ctl As Control, ByRef y As Integer)
        Controls.Add(New Label With {.Text = caption, .Location = New Point(10, y + 3), .AutoSize = True})
        ' Unnamed controls take the caption as their name, while the text boxes keep their
        ' txt-prefixed names.
        If ctl.Name = "" Then ctl.Name = caption
        ctl.Location = New Point(200, y)
        ctl.Width = 150
        Controls.Add(ctl)
        y += 28
    End Sub
End Class
