''' <summary>
''' Enter キーでのフォーカス移動 (Enabled を False にしてすぐ True に戻す) のための補い。
''' .NET ではフォーカスのあるコントロールを使用不可にすると次のコントロールへフォーカスが移るが、
''' Mono では移らないため、使用不可になった時に同じく次のコントロールへ移す。
''' </summary>
Friend Module EnterFocusMove
    Friend Sub GS_MoveFocusOnDisable(ByVal ctl As Control)
        If Not ctl.Enabled AndAlso ctl.Focused AndAlso ctl.Parent IsNot Nothing Then
            ctl.Parent.SelectNextControl(ctl, True, True, True, True)
        End If
    End Sub
End Module

Partial Class SVTextBox
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        GS_MoveFocusOnDisable(Me)
    End Sub
End Class

Partial Class SVMaskedTextBox
    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        GS_MoveFocusOnDisable(Me)
    End Sub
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
