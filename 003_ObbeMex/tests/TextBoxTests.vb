''' <summary>SVTextBox: 入力形式ごとのキー制限と離脱時の書式、変更色、Enter でのフォーカス移動、全選択</summary>
Public Class TextBoxTests
    ''' <summary>
    ''' Builds a box with the given entry style; decimals and zeros default to 0.
    ''' </summary>
    Private Shared Function PF_Box(ByVal style As SVTextBox.EntryStyle, Optional ByVal decimals As Integer = 0, Optional ByVal zeros As Integer = 0) As SVTextBox
        Return New SVTextBox With {.LimitNumericOnly = style, .DecimalCommaFormat = decimals, .ZeroFormat = zeros}
    End Function

    <Fact>
    Public Sub NumericBoxDropsLettersFormatsOnLeaveAndMovesOnEnter()
        Dim txt As SVTextBox = PF_Box(SVTextBox.EntryStyle.NumericWithComma)
        Dim nextBox As New SVTextBox
        Using f As Form = PF_Show(txt, nextBox)
            Assert.Equal(Color.Aqua, txt.BackColor)
            ' The letters are refused as keys, leaving 1234567, which the comma style formats as
            ' 1,234,567 when focus leaves.
            PS_Type(txt, "12a34b567")
            PS_Key(txt, Keys.Enter)
            Assert.True(nextBox.Focused)
            Assert.Equal("1,234,567", txt.Text)
            Assert.Equal(Color.OrangeRed, txt.ForeColor)
            Assert.Equal(SystemColors.Window, txt.BackColor)
            ' 再入場でカンマを外し、全体を選択する
            txt.Focus()
            Application.DoEvents()
            ' Re-entering strips the commas and selects everything, so the next keystroke would
            ' replace the whole value.
            Assert.Equal("1234567", txt.Text)
            Assert.Equal("1234567", txt.SelectedText)
            Assert.Equal(Color.OrangeRed, txt.ForeColor)
            ' 打たずに再び離れても、前の変更は変更のまま
            nextBox.Focus()
            Application.DoEvents()
            ' Neither the comma strip on re-entry nor the reformat on leave clears Modified, so
            ' the earlier change still counts.
            Assert.True(txt.Modified)
        End Using
    End Sub

    ''' <summary>
    ''' The rows trace the leave formats: 42 padded to five digits is 00042, .5 with two decimals is
    ''' 0.50, -1234.5 gains a comma and a second decimal, -0012 loses its leading zeros as -12,
    ''' FrontZeroNumericOnly keeps 007, and None leaves the text untouched.
    ''' </summary>
    <Theory>
    <InlineData(SVTextBox.EntryStyle.NumericOnly, 0, 5, "42", "00042")>
    <InlineData(SVTextBox.EntryStyle.DecimalOnly, 2, 0, ".5", "0.50")>
    <InlineData(SVTextBox.EntryStyle.MinusDecimalWithComma, 2, 0, "-1234.5", "-1,234.50")>
    <InlineData(SVTextBox.EntryStyle.MinusNumericOnly, 0, 0, "-0012", "-12")>
    <InlineData(SVTextBox.EntryStyle.FrontZeroNumericOnly, 0, 0, "007", "007")>
    <InlineData(SVTextBox.EntryStyle.None, 0, 0, "ab1", "ab1")>
    Public Sub LeaveFormatsByEntryStyle(ByVal style As SVTextBox.EntryStyle, ByVal decimals As Integer, ByVal zeros As Integer, ByVal typed As String, ByVal expected As String)
        Dim txt As SVTextBox = PF_Box(style, decimals, zeros)
        Using f As Form = PF_Show(txt, New SVTextBox)
            PS_Type(txt, typed)
            ' Tab goes through the simulated key path. The explicit Focus on the second control
            ' then makes sure the Leave that formats the text happens.
            PS_Key(txt, Keys.Tab)
            f.Controls(1).Focus()
            Application.DoEvents()
            Assert.Equal(expected, txt.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Keys are refused, not corrected. A minus after a digit and a second minus are dropped. With
    ''' two decimals, a second point and a third decimal digit are dropped. With zero decimals the
    ''' point is still accepted but no digit after it. NumericOnly drops both minus and point.
    ''' </summary>
    <Theory>
    <InlineData(SVTextBox.EntryStyle.MinusNumericOnly, 0, "1-2-", "12")>
    <InlineData(SVTextBox.EntryStyle.MinusNumericOnly, 0, "--5", "-5")>
    <InlineData(SVTextBox.EntryStyle.DecimalOnly, 2, "1.2.34", "1.23")>
    <InlineData(SVTextBox.EntryStyle.DecimalOnly, 0, "7.5", "7.")>
    <InlineData(SVTextBox.EntryStyle.NumericOnly, 0, "-1.5", "15")>
    Public Sub KeysRefusedBySignAndPointRules(ByVal style As SVTextBox.EntryStyle, ByVal decimals As Integer, ByVal typed As String, ByVal expected As String)
        Dim txt As SVTextBox = PF_Box(style, decimals)
        Using f As Form = PF_Show(txt)
            PS_Type(txt, typed)
            Assert.Equal(expected, txt.Text)
        End Using
    End Sub

    <Fact>
    Public Sub UnchangedLeaveKeepsColourAndInitializeClearsChange()
        Dim txt As New SVTextBox
        Using f As Form = PF_Show(txt, New SVTextBox)
            ' Focus leaves without any typing, so ForeColor stays the normal WindowText.
            f.Controls(1).Focus()
            Application.DoEvents()
            Assert.Equal(SystemColors.WindowText, txt.ForeColor)
            txt.Focus()
            PS_Type(txt, "x")
            f.Controls(1).Focus()
            Application.DoEvents()
            Assert.Equal(Color.OrangeRed, txt.ForeColor)
            ' GS_Initialize sets ForeColor to Black rather than back to WindowText, and it clears
            ' Modified.
            txt.GS_Initialize()
            Assert.Equal(Color.Black, txt.ForeColor)
            Assert.False(txt.Modified)
        End Using
    End Sub
End Class
