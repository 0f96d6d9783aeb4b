' Extends the GrapeCity Edit input box with focus colouring, keystroke filtering by EntryStyle and
' numeric reformatting. On Enter the current colours are saved into pclrPrevBack and pclrPrevFore
' and the active colours are shown; comma styles also have their commas stripped so the raw number
' is edited. KeyPress rejects characters the chosen style disallows and limits the minus sign, the
' decimal point and the count of fraction digits. On Leave the saved colours come back, an edited
' value may switch the foreground to ChangedForeColor, and the text is reformatted for the style
' through PF_KanmaFormat, PF_DecimalFormat or Val. GS_Initialize undoes the changed-colour state
' after the data is cleared.
Option Explicit On

Imports System.ComponentModel

<LicenseProvider(GetType(LicenseProvider))> _
Public Class SVTextBox
    Inherits GrapeCity.Win.Input.Edit


#Region "(PF)定義済みプロパティ"

    ''' <summary>
    ''' Maps the GrapeCity TextHAlign onto the WinForms HorizontalAlignment in both directions. A
    ''' TextHAlign equal to the enum's zero value hits the empty first Case, and any unlisted value
    ''' falls through as well, so in those cases the getter returns the default HorizontalAlignment,
    ''' which is Left.
    ''' </summary>
    Public Property TextAlign() As HorizontalAlignment
        Get
            Select Case TextHAlign
                Case Nothing
                Case GrapeCity.Win.Input.AlignHorizontal.Center
                    Return HorizontalAlignment.Center
                Case GrapeCity.Win.Input.AlignHorizontal.Left
                    Return HorizontalAlignment.Left
                Case GrapeCity.Win.Input.AlignHorizontal.Right
                    Return HorizontalAlignment.Right
            End Select
        End Get
        Set(ByVal Value As HorizontalAlignment)
            ' Values outside the three listed members leave TextHAlign unchanged.
            Select Case Value
                Case HorizontalAlignment.Center
                    TextHAlign = GrapeCity.Win.Input.AlignHorizontal.Center
                Case HorizontalAlignment.Left
                    TextHAlign = GrapeCity.Win.Input.AlignHorizontal.Left
                Case HorizontalAlignment.Right
                    TextHAlign = GrapeCity.Win.Input.AlignHorizontal.Right
            End Select
        End Set
    End Property

#End Region

#Region "プロパティ"
    ''' <summary>
    ''' These are the colours shown while the control has focus. After an edit, Leave overwrites the
    ''' active foreground with ChangedForeColor, so later focus keeps the changed colour until
    ''' GS_Initialize runs.
    ''' </summary>
    Private pclrActiveBack As Color
    Private pclrActiveFore As Color

    Private pclrChangedBack As Color
    Private pclrChangedFore As Color
    ''' <summary>
    ''' Colours saved on Enter and put back on Leave; the constructor seeds them with White and
    ''' Black.
    ''' </summary>
    Private pclrPrevBack As Color
    Private pclrPrevFore As Color
    Private pflgChangedColor As Boolean
    ''' <summary>
    ''' The selected EntryStyle drives the KeyPress filtering and the formatting done on Enter and
    ''' Leave.
    ''' </summary>
    Private pflgLimitNumericFlg As EntryStyle
    ''' <summary>
    ''' Fraction digit count, used both to cap the decimals a user can type and to build the format
    ''' strings.
    ''' </summary>
    Private pflgDecimalCommaValue As Integer
    Private pintZeroFormat As Integer
    Private pflgFocusMoveFlg As Boolean
    Private pflgFocusSelectAll As Boolean

    ''' <summary>
    ''' The DefaultValue attributes in this region mirror the values assigned in the constructor,
    ''' which lets the designer skip serialising unchanged settings.
    ''' </summary>
    <Category("カスタム"), _
    Description("フォーカスがあたった時の前景色を設定する"), _
    DefaultValue(GetType(System.Drawing.Color), "Black")> _
    Public Property ActiveForeColor() As System.Drawing.Color
        Get
            Return pclrActiveFore
        End Get
        Set(ByVal Value As System.Drawing.Color)
            pclrActiveFore = Value
        End Set
    End Property

    <Category("カスタム"), _
    Description("フォーカスがあたった時の背景色を設定する"), _
    DefaultValue(GetType(System.Drawing.Color), "Aqua")> _
    Public Property ActiveBackColor() As System.Drawing.Color
        Get
            Return pclrActiveBack
        End Get
        Set(ByVal Value As System.Drawing.Color)
            pclrActiveBack = Value
        End Set
    End Property


    <Category("カスタム"), _
    Description("値の変更があった時の前景色を設定する"), _
    DefaultValue(GetType(System.Drawing.Color), "OrangeRed")> _
    Public Property ChangedForeColor() As System.Drawing.Color
        Get
            Return pclrChangedFore
        End Get
        Set(ByVal Value As System.Drawing.Color)
            pclrChangedFore = Value
        End Set
    End Property

    <Category("カスタム"), _
    Description("値の変更があった時の前景色を設定するかの判定項目"), _
    DefaultValueAttribute(True)> _
    Public Property ChangedForeColorFlg() As Boolean
        Get
            Return pflgChangedColor
        End Get
        Set(ByVal Value As Boolean)
            pflgChangedColor = Value
        End Set
    End Property

    ''' <summary>
    ''' The backing field starts at zero, which is None, so the style stays None until it is set.
    ''' </summary>
    <Category("カスタム"), _
    Description("値を数値のみ等の入力制限を行う設定。None [値(入力制限無し)],NumericOnly [値(数値のみ)],MinusNumericOnly [値(マイナス有 数値のみ)],NumericWithComma [値(カンマ付 数値のみ)],MinusNumericWithComma [値(マイナス有 カンマ付数値のみ)],DecimalOnly [値(小数点)のみ)],MinusDecimalOnly [値(マイナス有 小数点)のみ)],DecimalWithComma [値(カンマ付 小数点)],MinusDecimalWithComma [値(マイナス有 カンマ付小数点)],FrontZeroNumericOnly [値(前ゼロ入力可能 数値のみ)]"), _
     DefaultValueAttribute(EntryStyle.None)> _
    Public Property LimitNumericOnly() As EntryStyle
        Get
            Return pflgLimitNumericFlg
        End Get
        Set(ByVal Value As EntryStyle)
            pflgLimitNumericFlg = Value
        End Set
    End Property

    ''' <summary>
    ''' Example: 2 gives format strings ending in .00, and KeyPress refuses a third digit after the
    ''' point. At 0, once the text contains a point, no digit can be typed after it.
    ''' </summary>
    <Category("カスタム"), _
    Description("小数点を何桁まで入力可能とするかの設定。小数点以下の桁数を設定"), _
    DefaultValueAttribute(0)> _
    Public Property DecimalCommaFormat() As Integer
        Get
            Return pflgDecimalCommaValue
        End Get
        Set(ByVal Value As Integer)
            pflgDecimalCommaValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Leave applies this only when the text is not empty; a setting of 5 turns 42 into 00042.
    ''' </summary>
    <Category("カスタム"), _
    Description("前ゼロフォーマットとして何桁分0埋めするかの設定。0埋めする桁数を設定。※項目「LimitNumericOnly」の設定を「NumericOnly 値(数値のみ)」で使用可能"), _
    DefaultValueAttribute(0)> _
    Public Property ZeroFormat() As Integer
        Get
            Return pintZeroFormat
        End Get
        Set(ByVal Value As Integer)
            pintZeroFormat = Value
        End Set
    End Property

    <Category("カスタム"), _
    Description("Enterキー押下により、フォーカスを移動するかの設定。"), _
    DefaultValueAttribute(True)> _
    Public Property EnterFocusMove() As Boolean
        Get
            Return pflgFocusMoveFlg
        End Get
        Set(ByVal Value As Boolean)
            pflgFocusMoveFlg = Value
        End Set
    End Property

    <Category("カスタム"), _
    Description("フォーカス取得時に値を全選択するかの設定。"), _
    DefaultValueAttribute(True)> _
    Public Property FocusSelectAll() As Boolean
        Get
            Return pflgFocusSelectAll
        End Get
        Set(ByVal Value As Boolean)
            pflgFocusSelectAll = Value
        End Set
    End Property


#End Region

#Region "イベント"

    ''' <summary>
    ''' The current colours are saved before the active ones are painted, so that Leave can restore
    ''' them.
    ''' </summary>
    Private Sub SVTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        pclrPrevBack = MyBase.BackColor
        pclrPrevFore = MyBase.ForeColor

        MyBase.BackColor = pclrActiveBack

        MyBase.ForeColor = pclrActiveFore  '20100323 追加

        ' With ChangedForeColorFlg off, the saved foreground is kept while focused, so only the
        ' background changes.
        If pflgChangedColor = True Then
            MyBase.ForeColor = pclrActiveFore
        Else
            MyBase.ForeColor = pclrPrevFore
        End If

        ' Comma styles are edited without separators: PF_KanmaFormat mode 2 removes every comma.
        ' Modified is saved and restored around the assignment, so whatever the Text change does
        ' to that flag is undone and only user edits count.
        If pflgLimitNumericFlg = EntryStyle.NumericWithComma Or _
           pflgLimitNumericFlg = EntryStyle.MinusNumericWithComma Or _
           pflgLimitNumericFlg = EntryStyle.DecimalWithComma Or _
           pflgLimitNumericFlg = EntryStyle.MinusDecimalWithComma Then
            Dim lblnModified As Boolean = MyBase.Modified
            Me.Text = PF_KanmaFormat(2, Me.Text)
            MyBase.Modified = lblnModified
        End If

        '20131004 追加 Start
        If pflgFocusSelectAll Then
            ' This runs after the comma removal, so the selection covers the final text.
            Me.SelectAll()
        End If
        '20131004 追加 End
    End Sub

    ''' <summary>
    ''' Restores the saved colours, marks an edit with ChangedForeColor, and then reformats the text
    ''' for the style.
    ''' </summary>
    Private Sub SVTextBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        Dim lintCnt As Integer
        Dim lblnFlg As Boolean
        Dim lstrZeroFormat As String = ""
        lblnFlg = False

        MyBase.BackColor = pclrPrevBack
        MyBase.ForeColor = pclrPrevFore

        ' Modified is captured in lblnFlg before the reformatting, because the Text assignments
        ' below may alter the flag; the final block sets it back to True so that a real edit is
        ' not lost.
        If MyBase.Modified = True Then   '20100316  = から変更 (内容に変化がある場合）
            lblnFlg = True
            If pflgChangedColor = True Then
                MyBase.ForeColor = pclrChangedFore
                ' Copying the changed colour into the active colour makes the next Enter show it
                ' too.
                pclrActiveFore = pclrChangedFore
            End If
        End If
        ' Comma styles go through PF_KanmaFormat, and the decimal styles through PF_DecimalFormat.
        ' NumericOnly with a ZeroFormat is zero-padded. MinusNumericOnly, and NumericOnly without
        ' a ZeroFormat, pass through Val, so 007 becomes 7. FrontZeroNumericOnly and None keep the
        ' text as typed.
        If pflgLimitNumericFlg = EntryStyle.NumericWithComma Or _
           pflgLimitNumericFlg = EntryStyle.MinusNumericWithComma Or _
           pflgLimitNumericFlg = EntryStyle.DecimalWithComma Or _
           pflgLimitNumericFlg = EntryStyle.MinusDecimalWithComma Then
            ' With DecimalWithComma and a DecimalCommaFormat of 2, 1234.5 becomes 1,234.50.
            Me.Text = PF_KanmaFormat(1, Me.Text)
        ElseIf pflgLimitNumericFlg = EntryStyle.DecimalOnly Or _
               pflgLimitNumericFlg = EntryStyle.MinusDecimalOnly Then
            ' Rounding follows String.Format: 1.236 with 2 digits becomes 1.24.
            Me.Text = PF_DecimalFormat(Me.Text)
        ElseIf pflgLimitNumericFlg = EntryStyle.NumericOnly And pintZeroFormat > 0 Then
            '20100403 追加 ここから
            '数字のみかつ、0フォーマット指定がある場合
            If Me.Text <> "" Then
                ' Builds one zero for each ZeroFormat digit, giving a custom pattern such as
                ' 00000.
                For lintCnt = 1 To pintZeroFormat
                    lstrZeroFormat = lstrZeroFormat & "0"
                Next lintCnt
                '数値の場合
                Me.Text = String.Format("{0:" & lstrZeroFormat & "}", Val(Me.Text))
            End If
        ElseIf pflgLimitNumericFlg <> EntryStyle.FrontZeroNumericOnly AndAlso _
               pflgLimitNumericFlg <> EntryStyle.None Then    '20091023 追加
            '数値の場合
            Me.Text = IIf(Me.Text <> "", Val(Me.Text), "")
        End If
        ' Re-asserts the Modified state captured at the start, in case the Text assignments
        ' cleared it.
        If lblnFlg = True Then
            MyBase.Modified = True
        End If
    End Sub

    ''' <summary>
    ''' Filters typed characters by EntryStyle. For keys other than Backspace, it then enforces a
    ''' single leading minus, a single decimal point and the fraction digit limit. Setting e.Handled
    ''' discards the key, and every path leaves through CalcKeyPress_Exit.
    ''' </summary>
    Private Sub SVTextBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim lintIndex As Integer
        Dim lintColmnCount As Integer
        Dim lintValLen As Integer
        Dim lintSelPos As Integer

        ' Digits and Backspace are allowed in every restricted style; each branch adds the point,
        ' the minus sign, or both, as its style allows.
        If pflgLimitNumericFlg = EntryStyle.NumericOnly Or _
           pflgLimitNumericFlg = EntryStyle.NumericWithComma Or _
           pflgLimitNumericFlg = EntryStyle.FrontZeroNumericOnly Then
            '数値チェック
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
               e.KeyChar <> vbBack Then
                e.Handled = True
                GoTo CalcKeyPress_Exit
            End If

        ElseIf pflgLimitNumericFlg = EntryStyle.DecimalOnly Or _
               pflgLimitNumericFlg = EntryStyle.DecimalWithComma Then
            '小数点チェック
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
               e.KeyChar <> vbBack And _
               e.KeyChar <> "."c Then
                e.Handled = True
                GoTo CalcKeyPress_Exit
            End If

        ElseIf pflgLimitNumericFlg = EntryStyle.MinusNumericOnly Or _
               pflgLimitNumericFlg = EntryStyle.MinusNumericWithComma Then
            '数値チェック
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
               e.KeyChar <> vbBack And _
               e.KeyChar <> "-"c Then
                e.Handled = True
                GoTo CalcKeyPress_Exit
            End If

        ElseIf pflgLimitNumericFlg = EntryStyle.MinusDecimalOnly Or _
               pflgLimitNumericFlg = EntryStyle.MinusDecimalWithComma Then
            '小数点チェック
            If (e.KeyChar < "0"c Or e.KeyChar > "9"c) And _
               e.KeyChar <> vbBack And _
               e.KeyChar <> "."c And _
               e.KeyChar <> "-"c Then
                e.Handled = True
                GoTo CalcKeyPress_Exit
            End If

        Else
            ' None lets every key through without the minus and point checks.
            GoTo CalcKeyPress_Exit
        End If

        ' Backspace skips the structural checks, so deletion is never blocked.
        If e.KeyChar <> vbBack Then
            ' The caret position decides where a minus may go: it is accepted only at index 0.
            lintSelPos = MyBase.SelectionStart
            'マイナス記号のチェック
            If e.KeyChar = "-"c Then
                '先頭しかマイナスは入力できない
                If lintSelPos > 0 Then
                    e.Handled = True
                    GoTo CalcKeyPress_Exit
                End If
                ' A second minus is refused while the text already contains one and nothing is
                ' selected. With a selection, the typed minus replaces the selection, so it is
                ' accepted.
                lintIndex = MyBase.Text.IndexOf("-")
                '選択文字にマイナス(-)がある時入力できる
                If lintIndex > -1 AndAlso MyBase.SelectedText = "" Then
                    e.Handled = True
                    GoTo CalcKeyPress_Exit
                End If
            End If
            '小数点チェック
            lintIndex = MyBase.Text.IndexOf(".")   '位置を求める
            ' If the text already has a point and there is a selection, a new point is refused
            ' only when the selection lacks the point, and the fraction-length check is skipped.
            ' Without a selection, a second point is refused.
            If lintIndex > -1 Then
                If MyBase.SelectedText <> "" Then
                    lintIndex = MyBase.SelectedText.IndexOf(".")
                    If lintIndex = -1 And e.KeyChar = "."c Then
                        e.Handled = True
                    End If
                    GoTo CalcKeyPress_Exit
                Else
                    If e.KeyChar = "."c Then
                        e.Handled = True
                        GoTo CalcKeyPress_Exit
                    End If
                End If
                ' Fraction digits are capped only when the caret is right of the point. Example:
                ' 12.34 has its point at index 2 and a length of 5, so 5 - 3 = 2 digits. With a
                ' DecimalCommaFormat of 2, a further digit there is refused, while digits left of
                ' the point are still accepted.
                If lintSelPos > lintIndex Then
                    lintColmnCount = MyBase.Text.Length
                    lintValLen = lintColmnCount - (lintIndex + 1)   '小数点以下の長さを求める
                    If lintValLen >= pflgDecimalCommaValue Then
                        e.Handled = True
                        GoTo CalcKeyPress_Exit
                    End If
                End If
            End If
        End If
CalcKeyPress_Exit:
    End Sub

    ''' <summary>
    ''' With EnterFocusMove on in a single-line box, Enter disables and then re-enables the control.
    ''' Disabling the focused control makes WinForms move focus to the next control, so Enter acts
    ''' like Tab. Multiline boxes keep Enter for new lines.
    ''' </summary>
    Private Sub SVTextBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If pflgFocusMoveFlg = True Then
            If e.KeyCode = Keys.Enter And Me.Multiline = False Then
                Me.Enabled = False
                Me.Enabled = True
            End If
        End If

    End Sub

#End Region

#Region "進入処理"
    ''' <summary>
    ''' Sets the defaults declared in the DefaultValue attributes. It also removes F2 from the
    ''' Shortcuts collection so that key no longer triggers its built-in action, and disables the
    ''' DropDown.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.Shortcuts.Remove(System.Windows.Forms.Keys.F2) '20060204

        pclrActiveBack = Color.Aqua
        pclrActiveFore = Color.Black

        pclrChangedBack = Color.White
        pclrChangedFore = Color.OrangeRed

        pclrPrevBack = Color.White
        pclrPrevFore = Color.Black
        pflgChangedColor = True     '20090928 追加
        pflgFocusMoveFlg = True
        pflgFocusSelectAll = True
        Me.DropDown.Enabled = False
    End Sub

    ''' <summary>
    ''' Call this after clearing the data. It resets both foreground colours to Black, undoing the
    ''' ChangedForeColor that Leave copies into the active colour, and clears Modified so the
    ''' cleared text counts as unedited.
    ''' </summary>
    Public Sub GS_Initialize()
        pclrActiveFore = Color.Black
        pclrPrevFore = Color.Black

        MyBase.ForeColor = pclrActiveFore
        'データをクリアしたので、初期状態とする
        MyBase.Modified = False

    End Sub
#End Region

#Region "入力形式の設定"
    ''' <summary>
    ''' Input styles for LimitNumericOnly. FrontZeroNumericOnly filters keys like NumericOnly, but
    ''' Leave never passes its text through Val, so typed leading zeros stay.
    ''' </summary>
    Enum EntryStyle
        'ValueOnlyは、イベントのみなので設定できない
        None = 0
        NumericOnly             '数値
        MinusNumericOnly        '符号付数値
        NumericWithComma        'カンマ付数値
        MinusNumericWithComma   '符号付カンマ付数値
        DecimalOnly             '小数点
        MinusDecimalOnly        '符号付小数点
        DecimalWithComma        'カンマ付小数点
        MinusDecimalWithComma   '符号付カンマ付小数点
        FrontZeroNumericOnly    '前ゼロ
    End Enum
#End Region

#Region "関数部"
    ''' <summary>
    ''' Mode 1 (on Leave) formats the number with thousands separators for the comma styles; mode 2
    ''' (on Enter) strips every comma. Empty input returns empty in both modes. Any other mode
    ''' value, or mode 1 with a style that has no commas, returns Nothing.
    ''' </summary>
    Private Function PF_KanmaFormat(ByVal in_FormatFlg As Integer, _
                                    ByVal in_FormatValue As String) _
                                    As String
        Dim lintFixLen As Integer
        Dim lintCnt As Integer
        Dim lstrDecimal As String
        Dim lstrFormat As String

        lstrDecimal = ""
        '20100402 追加 ↓
        If in_FormatValue = "" Then
            PF_KanmaFormat = ""
            Exit Function
        End If
        '20100402 追加 ↑

        lintFixLen = pflgDecimalCommaValue  '小数点桁数
        If in_FormatFlg = 1 Then
            '初期値にカンマを入れる
            If pflgLimitNumericFlg = EntryStyle.DecimalWithComma Or _
               pflgLimitNumericFlg = EntryStyle.MinusDecimalWithComma Then
                For lintCnt = 1 To lintFixLen
                   lstrDecimal = lstrDecimal & "0"
                Next lintCnt

                '数値の場合
                lstrFormat = "{0:#,##0." & lstrDecimal & "}"
                ' Val reads only the leading numeric part of the text, so the commas must already
                ' be gone, which is why Enter strips them.
                PF_KanmaFormat = String.Format(lstrFormat, Val(in_FormatValue))

            ElseIf pflgLimitNumericFlg = EntryStyle.NumericWithComma Or _
                   pflgLimitNumericFlg = EntryStyle.MinusNumericWithComma Then
                ' Text that is not numeric becomes 0, and Fix truncates toward zero: 12345.9 gives
                ' 12,345 and -12.7 gives -12.
                PF_KanmaFormat = String.Format("{0:#,##0}", Fix(IIf(IsNumeric(in_FormatValue), in_FormatValue, 0)))

            End If

        ElseIf in_FormatFlg = 2 Then
            PF_KanmaFormat = Replace(in_FormatValue, ",", "")
        End If

    End Function

    ''' <summary>
    ''' Formats DecimalOnly and MinusDecimalOnly text with exactly DecimalCommaFormat fraction
    ''' digits. The 0 before the point forces a leading zero, so .5 becomes 0.50 with 2 digits.
    ''' </summary>
    Private Function PF_DecimalFormat(ByVal in_FormatValue As String) _
                                      As String
        'lstrDecimal:小数点以下桁数
        Dim lintFixLen As Integer
        Dim lintCnt As Integer
        Dim lstrDecimal As String
        Dim lstrFormat As String

        lstrDecimal = ""
        '20100402 追加 ↓
        If in_FormatValue = "" Then
            PF_DecimalFormat = ""
            Exit Function
        End If
        '20100402 追加 ↑

        lintFixLen = pflgDecimalCommaValue  '小数点桁数

        For lintCnt = 1 To lintFixLen
            lstrDecimal = lstrDecimal & "0"
        Next lintCnt
        '小数点の整数部分に数字がなければ頭にゼロを入れる
        lstrFormat = "{0:##0." & lstrDecimal & "}"
        PF_DecimalFormat = String.Format(lstrFormat, Val(in_FormatValue))
        Exit Function

    End Function
#End Region


End Class
