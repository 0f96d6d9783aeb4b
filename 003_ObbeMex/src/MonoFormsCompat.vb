' Mono の Windows Forms が .NET と違う振る舞いをする所を、プログラムが頼る範囲だけ補う。

''' <summary>
''' Enter キーでのフォーカス移動 (Enabled を False にしてすぐ True に戻す) のための補い。
''' .NET ではフォーカスのあるコントロールを使用不可にすると次のコントロールへフォーカスが移るが、
''' Mono では移らないため、使用不可になった時に同じく次のコントロールへ移す。
''' </summary>
Friend Module EnterFocusMove
    ''' <summary>
    ''' Acts only on the switch to disabled while the control still holds focus, so the re-enable
    ''' half of the Enabled False/True pair does nothing. A control with no parent has nowhere to
    ''' move focus and is left alone.
    ''' </summary>
    Friend Sub GS_MoveFocusOnDisable(ByVal ctl As Control)
        If Not ctl.Enabled AndAlso ctl.Focused AndAlso ctl.Parent IsNot Nothing Then
            ' The arguments are forward, tab stops only, nested containers included and wrap, so
            ' from the parent's last stop focus returns to its first.
            ctl.Parent.SelectNextControl(ctl, True, True, True, True)
        End If
    End Sub
End Module

Partial Class SVTextBox
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        ' The base call runs first, so EnabledChanged handlers still see the control focused
        ' before focus moves. Each Partial Class below repeats this same pair of calls.
        MyBase.OnEnabledChanged(e)
        GS_MoveFocusOnDisable(Me)
    End Sub
End Class

Partial Class SVMaskedTextBox
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        GS_MoveFocusOnDisable(Me)
    End Sub

    ''' <summary>
    ''' .NET ではマスクを外すと Text は入力された文字だけになるが、Mono ではリテラルが残る。
    ''' MaskedValue はマスクを外して値を読むため、外す時は入力された文字だけを残す。
    ''' </summary>
    Public Shadows Property Mask As String
        Get
            Return MyBase.Mask
        End Get
        Set(ByVal value As String)
            ' Reads the text with prompts and literals excluded, then puts the caller's format
            ' back, so TextMaskFormat is changed only for a moment. Example: mask 000-0000 showing
            ' 123-4567 gives strInput 1234567.
            Dim fmt As MaskFormat = TextMaskFormat
            TextMaskFormat = MaskFormat.ExcludePromptAndLiterals
            Dim strInput As String = MyBase.Text
            TextMaskFormat = fmt
            MyBase.Mask = value
            ' Text is rewritten only when the mask is cleared (an empty string, or Nothing, which
            ' VB compares equal to it), leaving 1234567 without the hyphen. A new non-empty mask
            ' keeps whatever the base control made of the old text.
            If value = "" Then MyBase.Text = strInput
        End Set
    End Property
End Class

Partial Class SVCharMask
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        GS_MoveFocusOnDisable(Me)
    End Sub
End Class

Partial Class SVInputCombo
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        GS_MoveFocusOnDisable(Me)
    End Sub
End Class

Partial Class SVCombo
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        GS_MoveFocusOnDisable(Me)
    End Sub
End Class

Partial Class SVCheckBox
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        GS_MoveFocusOnDisable(Me)
    End Sub
End Class

Partial Class SVRadioButton
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        GS_MoveFocusOnDisable(Me)
    End Sub
End Class
