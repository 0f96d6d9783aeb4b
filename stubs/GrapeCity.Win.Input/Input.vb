' Stand-in for the commercial input controls GrapeCity.Win.Input (Edit, CharMask, Combo, Date),
' which no package registry serves. Small working controls on Windows Forms bases, with only the
' members that the ObbeMex library calls.
Namespace Global.GrapeCity.Win.Input

    ''' <summary>文字の水平位置</summary>
    Public Enum AlignHorizontal
        Left = 0
        Center
        Right
    End Enum

    ''' <summary>コントロールが自分で処理するショートカットキーの一覧</summary>
    Public Class ShortcutCollection
        Private ReadOnly plstKeys As New List(Of Keys)

        Public Sub Add(ByVal key As Keys)
            If Not plstKeys.Contains(key) Then plstKeys.Add(key)
        End Sub

        Public Sub Remove(ByVal key As Keys)
            plstKeys.Remove(key)
        End Sub

        Public Function Contains(ByVal key As Keys) As Boolean
            Return plstKeys.Contains(key)
        End Function
    End Class

    ''' <summary>ドロップダウンの設定</summary>
    Public Class DropDownSettings
        Public Property Enabled As Boolean = True
    End Class

    ''' <summary>
    ''' 入力欄。Modified はユーザーの入力で True になり、コードから Text を設定すると False に戻る。
    ''' F2 (ショートカット) または Alt+↓ でドロップダウンの複数行エディタを開く。
    ''' </summary>
    Public Class Edit
        Inherits TextBox

        Private pblnModified As Boolean
        Private pblnCodeSet As Boolean
        Private ReadOnly pShortcuts As New ShortcutCollection
        Private ReadOnly pDropDown As New DropDownSettings

        Public Sub New()
            pShortcuts.Add(Keys.F2)
        End Sub

        Public ReadOnly Property Shortcuts As ShortcutCollection
            Get
                Return pShortcuts
            End Get
        End Property

        Public ReadOnly Property DropDown As DropDownSettings
            Get
                Return pDropDown
            End Get
        End Property

        Public Property TextHAlign As AlignHorizontal
            Get
                Return CType(Array.IndexOf(New HorizontalAlignment() {HorizontalAlignment.Left, HorizontalAlignment.Center, HorizontalAlignment.Right}, MyBase.TextAlign), AlignHorizontal)
            End Get
            Set(ByVal value As AlignHorizontal)
                MyBase.TextAlign = New HorizontalAlignment() {HorizontalAlignment.Left, HorizontalAlignment.Center, HorizontalAlignment.Right}(value)
            End Set
        End Property

        Public Shadows Property Modified As Boolean
            Get
                Return pblnModified
            End Get
            Set(ByVal value As Boolean)
                pblnModified = value
            End Set
        End Property

        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                pblnCodeSet = True
                Try
                    MyBase.Text = value
                Finally
                    pblnCodeSet = False
                End Try
                pblnModified = False
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            If Not pblnCodeSet Then pblnModified = True
            MyBase.OnTextChanged(e)
        End Sub

        Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
            If pShortcuts.Contains(keyData) OrElse keyData = (Keys.Alt Or Keys.Down) Then
                If pDropDown.Enabled Then PS_OpenDropDown()
                Return True
            End If
            Return MyBase.ProcessCmdKey(msg, keyData)
        End Function

        ''' <summary>複数行エディタをドロップダウンで開き、閉じたときに値を戻す</summary>
        Private Sub PS_OpenDropDown()
            Dim editor As New TextBox With {.Multiline = True, .Size = New Size(Math.Max(Width, 200), 80), .Text = MyBase.Text}
            Dim host As New ToolStripDropDown With {.AutoSize = True}
            host.Items.Add(New ToolStripControlHost(editor))
            AddHandler host.Closed, Sub(s, ev)
                                        If editor.Text <> MyBase.Text Then
                                            MyBase.Text = editor.Text
                                        End If
                                    End Sub
            host.Show(Me, New Point(0, Height))
        End Sub
    End Class

    ''' <summary>マスク付き入力欄。Modified はユーザーの入力で True になる。</summary>
    Public Class CharMask
        Inherits MaskedTextBox
    End Class

    ''' <summary>コンボボックス</summary>
    Public Class Combo
        Inherits ComboBox
    End Class

    ''' <summary>日付入力</summary>
    Public Class [Date]
        Inherits DateTimePicker
    End Class

End Namespace
