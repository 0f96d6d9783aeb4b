' Radio button that shows configurable active colours while focused and restores the colours it
' had on entry when focus leaves. Enter saves the current pair and then overwrites it, and Leave
' writes the saved pair back. Pressing the Enter key moves focus on.
Imports System.ComponentModel

Public Class SVRadioButton
    Inherits System.Windows.Forms.RadioButton

    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    ''' <summary>
    ''' The background defaults to the system control colour, so on a form using system colours
    ''' focus shows no visible change until ActiveBackColor is set.
    ''' </summary>
    Private pclrActiveBack As Color = SystemColors.Control
    Private pclrActiveFore As Color = Color.Black
    Private pclrPrevBack As Color = SystemColors.Control
    Private pclrPrevFore As Color = Color.Black

    <System.ComponentModel.Category("カスタム"), System.ComponentModel.Description("フォーカスがあたった時の前景色を設定する")> _
   Public Property ActiveForeColor As Color
        Get
            Return pclrActiveFore
        End Get
        Set(ByVal value As Color)
            pclrActiveFore = value
        End Set
    End Property
    <System.ComponentModel.Category("カスタム"), Description("フォーカスがあたった時の背景色を設定する")> _
    Public Property ActiveBackColor As Color
        Get
            Return pclrActiveBack
        End Get
        Set(ByVal value As Color)
            pclrActiveBack = value
        End Set
    End Property

    Private Sub SVRadioButton_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        pclrPrevBack = Me.BackColor
        pclrPrevFore = Me.ForeColor
        Me.BackColor = pclrActiveBack
        Me.ForeColor = pclrActiveFore

    End Sub

    Private Sub SVRadioButton_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Me.BackColor = pclrPrevBack
        Me.ForeColor = pclrPrevFore
    End Sub

    Private Sub SVRadioButton_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            ' Switching Enabled off and on while the button is focused pushes focus to another
            ' control, the same step the combo and masked box use for the Enter key.
            Me.Enabled = False
            Me.Enabled = True
        End If
    End Sub
End Class
