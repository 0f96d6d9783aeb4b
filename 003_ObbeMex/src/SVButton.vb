''' <summary>
''' Shows custom colors while the button has focus and restores the earlier colors when focus
''' leaves. The Enter handler saves the current BackColor and ForeColor into the pclrPrev fields,
''' then applies ActiveBackColor and ActiveForeColor. The Leave handler writes the saved pair back,
''' so both handlers share those fields and depend on Enter running before Leave.
''' </summary>
Public Class SVButton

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

    <System.ComponentModel.Description("フォーカスがあたった時の背景色を設定する"), _
    System.ComponentModel.Category("カスタム")> _
    Public Property ActiveBackColor() As System.Drawing.Color
        Get
            Return pclrActiveBack
        End Get
        Set(ByVal Value As System.Drawing.Color)
            pclrActiveBack = Value
        End Set
    End Property

    <System.ComponentModel.Description("「らくらく」「羅針盤」の違いで背景色を変更するかの判定項目"), _
    System.ComponentModel.DefaultValue(False), _
    System.ComponentModel.Category("カスタム")> _
    Public Property ChangeBackColorFlg() As Boolean
        Get
            Return pflgChangeBackColor
        End Get
        Set(ByVal Value As Boolean)
            pflgChangeBackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' If the properties are never set, focus applies SystemColors.Control and Black.
    ''' </summary>
    Dim pclrActiveBack As Color = SystemColors.Control
    Dim pclrActiveFore As Color = Color.Black

    ''' <summary>
    ''' These hold the colors captured at the last Enter; if Leave ran without a prior Enter, these
    ''' initial values would be restored.
    ''' </summary>
    Dim pclrPrevBack As Color = SystemColors.Control
    Dim pclrPrevFore As Color = Color.Black

    Dim pflgChangeBackColor As Boolean = False
#End Region

    '==========================================================================================
    '   処理概要    :   ボタンのプロパティ変更処理
    '==========================================================================================
    Private Sub SVButton_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter

        '---色を変える---
        '色を今の色に
        pclrPrevBack = Me.BackColor
        ' Saving has to happen before the assignments below; otherwise the active colors would be
        ' saved and Leave could never undo them.
        pclrPrevFore = Me.ForeColor
        '設定値に変更する
        Me.BackColor = pclrActiveBack
        Me.ForeColor = pclrActiveFore

    End Sub

    '==========================================================================================
    '   処理概要    :   ボタンのプロパティ変更後処理
    '==========================================================================================
    Private Sub SVButton_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

        ' Any color that other code set while the button had focus is overwritten here by the
        ' snapshot taken on Enter.
        Me.BackColor = pclrPrevBack
        Me.ForeColor = pclrPrevFore

    End Sub
End Class
