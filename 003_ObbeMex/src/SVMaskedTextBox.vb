' Masked text box that colours itself while focused and marks edited values with a different
' foreground after focus leaves. Enter saves the current colours, applies the active ones, records
' the text and can select it all. TextChanged compares the live text with that record to set
' Modified. Leave restores the saved colours and, if Modified, switches to the changed colour.
' Leave also copies that colour into the active foreground, so later visits keep it until
' GS_Initialize resets both foregrounds to black and clears Modified.
Imports System.ComponentModel

Public Class SVMaskedTextBox
    Inherits System.Windows.Forms.MaskedTextBox

    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub

    Private pclrActiveBack As Color = Color.Aqua
    Private pclrActiveFore As Color = Color.Black
    Private pclrChangedBack As Color = Color.White
    Private pclrChangedFore As Color = Color.OrangeRed
    Private pclrPrevBack As Color = Color.White
    Private pclrPrevFore As Color = Color.Black
    Private pflgChangedColor As Boolean = True
    Private pstrOriginalText As String
    Private pflgFocusMoveFlg As Boolean = True
    Private pflgFocusSelectAll As Boolean = True

    <System.ComponentModel.Category("カスタム"), System.ComponentModel.Description("フォーカスがあたった時の前景色を設定する")> _
    Public Property ActiveForeColor As Color
        Get
            Return pclrActiveFore
        End Get
        Set(ByVal value As Color)
            pclrActiveFore = value
        End Set
    End Property
    <System.ComponentModel.Category("カスタム"), System.ComponentModel.Description("フォーカスがあたった時の背景色を設定する")> _
    Public Property ActiveBackColor As Color
        Get
            Return pclrActiveBack
        End Get
        Set(ByVal value As Color)
            pclrActiveBack = value
        End Set
    End Property
    <System.ComponentModel.Category("カスタム"), System.ComponentModel.Description("値の変更があった時の前景色を設定する")> _
    Public Property ChangedForeColor As Color
        Get
            Return pclrChangedFore
        End Get
        Set(ByVal value As Color)
            pclrChangedFore = value
        End Set
    End Property
    <System.ComponentModel.Category("カスタム"), System.ComponentModel.Description("値の変更があった時の前景色を設定するかの判定項目")> _
    Public Property ChangedForeColorFlg As Boolean
        Get
            Return pflgChangedColor
        End Get
        Set(ByVal value As Boolean)
            pflgChangedColor = value
        End Set
    End Property
    <Category("カスタム"), Description("Maskプロパティぬきの値を取得する")> _
    Public ReadOnly Property MaskedValue As String
        Get
            ' Mask is cleared only while the text is read, so the text comes back without the
            ' mask, and the old mask is restored before returning; each read therefore sets Mask
            ' twice.
            Dim strMaskFormat As String = Me.Mask
            Me.Mask = ""
            Dim strMaskValue As String = Me.Text
            Me.Mask = strMaskFormat
            Return strMaskValue
        End Get
    End Property
    <Category("カスタム"), Description("Enterキー押下により、フォーカスを移動するかの設定。"), DefaultValue(True)> _
    Public Property EnterFocusMove As Boolean
        Get
            Return pflgFocusMoveFlg
        End Get
        Set(ByVal value As Boolean)
            pflgFocusMoveFlg = value
        End Set
    End Property
    <Category("カスタム"), Description("フォーカス取得時に値を全選択するかの設定。"), DefaultValue(True)> _
    Public Property FocusSelectAll As Boolean
        Get
            Return pflgFocusSelectAll
        End Get
        Set(ByVal value As Boolean)
            pflgFocusSelectAll = value
        End Set
    End Property

    Private Sub SVMaskdTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        pclrPrevBack = Me.BackColor
        pclrPrevFore = Me.ForeColor
        Me.BackColor = pclrActiveBack
        Me.ForeColor = pclrActiveFore
        pstrOriginalText = Me.Text

        If pflgChangedColor = True Then
            Me.ForeColor = pclrActiveFore
        Else
            Me.ForeColor = pclrPrevFore
        End If

        If pflgFocusSelectAll Then
            Me.Focus()
            Me.SelectAll()
        End If

    End Sub

    Private Sub SVMaskedTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        ' With the VB = operator an empty string also equals Nothing, so no comparison happens
        ' before the first Enter or when the control was entered while empty.
        If pstrOriginalText = Nothing Then Exit Sub
        ' Example: entered with "0312", typing "0313" sets Modified, and typing back to "0312"
        ' clears it again.
        If pstrOriginalText <> Me.Text Then
            Me.Modified = True
        Else
            Me.Modified = False
        End If
    End Sub

    Private Sub SVMaskdTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Me.BackColor = pclrPrevBack
        Me.ForeColor = pclrPrevFore

        ' The saved foreground is restored first, so the changed colour replaces it only when the
        ' text differs and ChangedForeColorFlg is on.
        If Me.Modified Then
            If pflgChangedColor = True Then
                Me.ForeColor = pclrChangedFore
                pclrActiveFore = pclrChangedFore
            End If
        End If
    End Sub

    Private Sub SVMaskdTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If pflgFocusMoveFlg Then
            ' Focus moves on only while EnterFocusMove is True and Multiline is False; the Enabled
            ' toggle below pushes focus to another control.
            If e.KeyCode = System.Windows.Forms.Keys.Enter And Not Multiline Then
                Me.Enabled = False
                Me.Enabled = True
            End If
        End If
    End Sub

    Public Sub GS_Initialize()
        pclrActiveFore = Color.Black
        pclrPrevFore = Color.Black
        Me.ForeColor = pclrActiveFore
        Me.Modified = False
    End Sub


End Class
