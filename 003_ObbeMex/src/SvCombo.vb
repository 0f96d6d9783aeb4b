''' <summary>
''' Applies focus colors to the combo box and uses the Enter key to leave it. Enter saves the
''' current colors and applies ActiveBackColor and ActiveForeColor, and Leave writes the saved
''' colors back through the shared pclrPrev fields.
''' </summary>
Public Class SVCombo

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#Region "プロパティ定義 "
    <System.ComponentModel.Category("カスタム"), _
    System.ComponentModel.Description("フォーカスがあたった時の前景色を設定する")> _
    Public Property ActiveForeColor() As System.Drawing.Color
        Get
            Return pclrActiveFore
        End Get
        Set(ByVal Value As System.Drawing.Color)
            pclrActiveFore = Value
        End Set
    End Property

    <System.ComponentModel.Category("カスタム"), _
    System.ComponentModel.Description("フォーカスがあたった時の背景色を設定する")> _
    Public Property ActiveBackColor() As System.Drawing.Color
        Get
            Return pclrActiveBack
        End Get
        Set(ByVal Value As System.Drawing.Color)
            pclrActiveBack = Value
        End Set
    End Property

    ''' <summary>
    ''' The White and Black defaults apply on focus until the Active properties are set.
    ''' </summary>
    Private pclrActiveBack As Color = Color.White
    Private pclrActiveFore As Color = Color.Black

    Private pclrPrevBack As Color = Color.White
    Private pclrPrevFore As Color = Color.Black

#End Region

    Private Sub SVCombo_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter

        '---色を変える---
        '色を今の色に
        pclrPrevBack = Me.BackColor
        pclrPrevFore = Me.ForeColor
        '設定値に変更する
        Me.BackColor = pclrActiveBack
        Me.ForeColor = pclrActiveFore

    End Sub

    Private Sub SVCombo_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

        Me.BackColor = pclrPrevBack
        Me.ForeColor = pclrPrevFore

    End Sub

    Private Sub SVCombo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        'エンター
        If e.KeyCode = Keys.Enter Then

            ' Disabling while focused moves focus to another control and fires Leave, which
            ' restores the colors; re-enabling at once keeps the combo box usable.
            Me.Enabled = False : Me.Enabled = True
        End If

    End Sub

End Class
