' Wraps the GrapeCity date input so it changes colour while it has focus: Enter saves the current
' back and fore colours and applies the active pair, and Leave puts the saved pair back. The saved
' colours sit in fields shared by the two handlers, so each Leave restores whatever the latest
' Enter captured. GS_Initialize sets both the active and the saved foreground to black, so the
' next Leave also ends on black.
Imports System.ComponentModel

<LicenseProvider(GetType(LicenseProvider))> _
Public Class SVDate
    Inherits GrapeCity.Win.Input.[Date]

    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    ''' <summary>
    ''' The field initialisers match the DefaultValue attributes below (Aqua, Black, OrangeRed,
    ''' True), so the designer treats those values as unchanged.
    ''' </summary>
    Private pclrActiveBack As Color = Color.Aqua
    Private pclrActiveFore As Color = Color.Black
    Private pclrChangedBack As Color = Color.White
    Private pclrChangedFore As Color = Color.OrangeRed
    Private pclrPrevBack As Color = Color.White
    Private pclrPrevFore As Color = Color.Black
    Private pflgChangedColor As Boolean = True

    <Category("カスタム"), Description("フォーカスがあたった時の前景色を設定する"), DefaultValue(GetType(Color), "Black")> _
    Public Property ActiveForeColor As Color
        Get
            Return pclrActiveFore
        End Get
        Set(ByVal value As Color)
            pclrActiveFore = value
        End Set
    End Property
    <Category("カスタム"), Description("フォーカスがあたった時の背景色を設定する"), DefaultValue(GetType(Color), "Aqua")> _
    Public Property ActiveBackColor As Color
        Get
            Return pclrActiveBack
        End Get
        Set(ByVal value As Color)
            pclrActiveBack = value
        End Set
    End Property
    <Category("カスタム"), Description("値の変更があった時の前景色を設定する"), DefaultValue(GetType(Color), "OrangeRed")> _
    Public Property ChangedForeColor As Color
        Get
            Return pclrChangedFore
        End Get
        Set(ByVal value As Color)
            pclrChangedFore = value
        End Set
    End Property
    <Category("カスタム"), Description("値の変更があった時の前景色を設定するかの判定項目"), DefaultValue(True)> _
    Public Property ChangedForeColorFlg As Boolean
        Get
            Return pflgChangedColor
        End Get
        Set(ByVal value As Boolean)
            pflgChangedColor = value
        End Set
    End Property

    Private Sub SVTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        pclrPrevBack = Me.BackColor
        pclrPrevFore = Me.ForeColor
        Me.BackColor = pclrActiveBack
        Me.ForeColor = pclrActiveFore

        ' When ChangedForeColorFlg is False, the foreground set just above is replaced by the
        ' colour saved on entry, so only the background marks focus.
        If pflgChangedColor = True Then
            Me.ForeColor = pclrActiveFore
        Else
            Me.ForeColor = pclrPrevFore
        End If
    End Sub

    Public Sub GS_Initialize()
        pclrActiveFore = Color.Black
        pclrPrevFore = Color.Black
        Me.ForeColor = pclrActiveFore
    End Sub


    Private Sub SVTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Me.BackColor = pclrPrevBack
        Me.ForeColor = pclrPrevFore

    End Sub
End Class
