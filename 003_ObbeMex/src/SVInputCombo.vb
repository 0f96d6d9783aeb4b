' Wraps the GrapeCity combo so that Enter saves the current colours and applies the active pair,
' Leave writes the saved pair back, and pressing the Enter key moves focus on.
Imports System.ComponentModel

<LicenseProvider(GetType(LicenseProvider))> _
Public Class SVInputCombo
    Inherits GrapeCity.Win.Input.Combo

    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    ''' <summary>
    ''' Both active colours start as white background and black text, so focus shows no colour
    ''' change until these properties are set.
    ''' </summary>
    Private pclrActiveBack As Color = Color.White
    Private pclrActiveFore As Color = Color.Black
    Private pclrPrevBack As Color = Color.White
    Private pclrPrevFore As Color = Color.Black

    <Category("カスタム"), Description("フォーカスがあたった時の前景色を設定する")> _
    Public Property ActiveForeColor As Color
        Get
            Return pclrActiveFore
        End Get
        Set(ByVal value As Color)
            pclrActiveFore = value
        End Set
    End Property
    <Category("カスタム"), Description("フォーカスがあたった時の背景色を設定する")> _
    Public Property ActiveBackColor As Color
        Get
            Return pclrActiveBack
        End Get
        Set(ByVal value As Color)
            pclrActiveBack = value
        End Set
    End Property

    Private Sub SVCombo_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        pclrPrevBack = Me.BackColor
        pclrPrevFore = Me.ForeColor
        Me.BackColor = pclrActiveBack
        Me.ForeColor = pclrActiveFore

    End Sub

    Private Sub SVCombo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Me.BackColor = pclrPrevBack
        Me.ForeColor = pclrPrevFore

    End Sub


    Private Sub SVCombo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Disabling the control while it holds focus makes WinForms move focus to another
            ' control, and enabling it again at once leaves it usable, so the Enter key acts like
            ' moving to the next field.
            Me.Enabled = False
            Me.Enabled = True
        End If
    End Sub
End Class
