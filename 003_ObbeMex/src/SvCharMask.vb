' Adds focus and edit colors to an input control. On Enter it saves the current colors and shows
' ActiveBackColor, with either ActiveForeColor or the saved foreground depending on
' ChangedForeColorFlg. On Leave it restores the saved colors, and if the text was modified and the
' flag is set, it shows ChangedForeColor instead. That Leave step also copies ChangedForeColor
' into the active foreground, so the edit color carries over into later focus cycles until
' GS_Initialize sets the foregrounds back to black.
Imports GrapeCity.Win.Input

<System.ComponentModel.LicenseProvider(GetType(System.ComponentModel.LicenseProvider))> _
Public Class SVCharMask

    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

#Region "プロパティ定義 "

    <System.ComponentModel.Description("フォーカスがあたった時の前景色を設定する"), _
     System.ComponentModel.Category("カスタム"), _
     System.ComponentModel.DefaultValue(GetType(Color), "Black")> _
    Public Property ActiveForeColor() As System.Drawing.Color
        Get
            Return pclrActiveFore
        End Get
        Set(ByVal Value As System.Drawing.Color)
            pclrActiveFore = Value
        End Set
    End Property

    <System.ComponentModel.Description("フォーカスがあたった時の背景色を設定する"), _
    System.ComponentModel.Category("カスタム"), _
System.ComponentModel.DefaultValue(GetType(Color), "Aqua")> _
    Public Property ActiveBackColor() As System.Drawing.Color
        Get
            Return pclrActiveBack
        End Get
        Set(ByVal Value As System.Drawing.Color)
            pclrActiveBack = Value
        End Set
    End Property

    <System.ComponentModel.Description("値の変更があった時の前景色を設定する"), _
    System.ComponentModel.Category("カスタム"), _
    System.ComponentModel.DefaultValue(GetType(Color), "OrangeRed")> _
    Public Property ChangedForeColor() As System.Drawing.Color
        Get
            Return pclrChangedFore
        End Get
        Set(ByVal Value As System.Drawing.Color)
            pclrChangedFore = Value
        End Set
    End Property

    <System.ComponentModel.Description("値の変更があった時の前景色を設定するかの判定項目"), _
    System.ComponentModel.Category("カスタム"), _
    System.ComponentModel.DefaultValue(True)> _
    Public Property ChangedForeColorFlg() As Boolean
        Get
            Return pflgChangedColor
        End Get
        Set(ByVal Value As Boolean)
            pflgChangedColor = Value
        End Set
    End Property


    ''' <summary>
    ''' These initial values match the DefaultValue attributes above, so the designer does not
    ''' serialize properties left at them, and a designer reset returns to the same colors.
    ''' </summary>
    Private pclrActiveBack As Color = Color.Aqua
    Private pclrActiveFore As Color = Color.Black

    Private pclrChangedBack As Color = Color.White
    Private pclrChangedFore As Color = Color.OrangeRed

    Private pclrPrevBack As Color = Color.White
    Private pclrPrevFore As Color = Color.Black

    Private pflgChangedColor As Boolean = True

#End Region

    Private Sub SVTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter

        '---色を変える---
        '色を今の色に
        pclrPrevBack = Me.BackColor
        pclrPrevFore = Me.ForeColor
        '設定値に変更する
        Me.BackColor = pclrActiveBack
        Me.ForeColor = pclrActiveFore

        ' With the flag off, the foreground returns to the saved color and only the background
        ' marks focus; for example, a field whose ForeColor is Blue stays Blue while focused.
        If pflgChangedColor = True Then

            Me.ForeColor = pclrActiveFore

        Else

            Me.ForeColor = pclrPrevFore

        End If

    End Sub
    '----------------------------------------------------------------------------------
    '機能：文字色（メンバー定数に保持）をカテゴリ①と②の規定色にする
    '       色判定処理後に初期化する場合　判定処理後にCALL
    '----------------------------------------------------------------------------------
    Public Sub GS_Initialize()

        ' Both the active and the saved foreground are reset, because resetting only ForeColor
        ' would let the next Enter or Leave bring the change color back.
        pclrActiveFore = Color.Black
        pclrPrevFore = Color.Black
        Me.ForeColor = pclrActiveFore

    End Sub

    Private Sub SVTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

        Dim blnDecimalMsgDisplay As Boolean = False ' 【伝№0168】

        'フォーカスが外れると元の背景色を表示し、元の色を保持
        BackColor = pclrPrevBack
        ForeColor = pclrPrevFore
        ' Modified is not cleared here, so once it is set, every later Leave applies the change
        ' color again. With the defaults: Enter saves White/Black and shows Aqua/Black; after an
        ' edit, Leave shows White/OrangeRed and stores OrangeRed as the active foreground; the
        ' next Enter then saves OrangeRed and shows Aqua/OrangeRed.
        If Me.Modified = True AndAlso pflgChangedColor = True Then
            'テキストの値を更新したら変更色に
            ForeColor = pclrChangedFore
            pclrActiveFore = pclrChangedFore

        End If

    End Sub

    Private Sub SVCombo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        'エンター
        If e.KeyCode = Keys.Enter Then

            ' Disabling the focused control makes Windows Forms move focus onward, which raises
            ' Leave and restores the colors; re-enabling at once keeps the control usable, so
            ' Enter works as a move to the next field.
            Me.Enabled = False : Me.Enabled = True
        End If

    End Sub

End Class
