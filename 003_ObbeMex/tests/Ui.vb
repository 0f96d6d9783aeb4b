Imports System.Reflection

' WinForms のコントロールは一つのスレッドで順に動かす
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>コントロールをフォームに載せ、利用者と同じくウィンドウメッセージでキーやクリックを送る。</summary>
Friend Module Ui
    ''' <summary>
    ''' Stacks the controls top to bottom, 4 pixels apart, in the order given. It then shows the
    ''' form, focuses the first control and pumps messages so its Enter handlers have run. At least
    ''' one control must be passed.
    ''' </summary>
    Friend Function PF_Show(ByVal ParamArray ctls() As Control) As Form
        Dim f As New Form
        Dim y As Integer = 0
        For Each c As Control In ctls
            c.Top = y : y += c.Height + 4
            f.Controls.Add(c)
        Next
        f.Show()
        ctls(0).Focus()
        Application.DoEvents()
        Return f
    End Function

    Private Sub PS_Send(ByVal c As Control, ByVal msg As Integer, ByVal w As Integer, Optional ByVal l As Integer = 0)
        Dim m As Message = Message.Create(c.Handle, msg, New IntPtr(w), New IntPtr(l))
        ' WndProc is invoked directly through reflection instead of posting a message, so the
        ' message is handled at once. Reading Handle creates the window if it does not exist yet.
        GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {m})
        Application.DoEvents()
    End Sub

    ''' <summary>文字を一つずつ打つ (WM_KEYDOWN, WM_CHAR, WM_KEYUP)</summary>
    Friend Sub PS_Type(ByVal c As Control, ByVal s As String)
        For Each ch As Char In s
            ' 0x100 (key down) and 0x101 (key up) carry the upper-cased character as the key code,
            ' which matches the virtual key for letters and digits. 0x102 carries the character
            ' itself.
            PS_Send(c, &H100, AscW(Char.ToUpper(ch)))
            PS_Send(c, &H102, AscW(ch))
            PS_Send(c, &H101, AscW(Char.ToUpper(ch)))
        Next
    End Sub

    Friend Sub PS_Key(ByVal c As Control, ByVal key As Keys)
        PS_Send(c, &H100, key)
        PS_Send(c, &H101, key)
    End Sub

    Friend Sub PS_Click(ByVal c As Control, ByVal pt As Point)
        ' 0x201 and 0x202 are left button down and up. wParam 1 marks the left button as held, and
        ' lParam packs y in the high word and x in the low word.
        PS_Send(c, &H201, 1, pt.Y << 16 Or pt.X)
        PS_Send(c, &H202, 0, pt.Y << 16 Or pt.X)
    End Sub
End Module
