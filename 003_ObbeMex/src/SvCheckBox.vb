''' <summary>
''' Gives the check box focus colors and lets the Enter key move focus on. Enter saves the current
''' BackColor and ForeColor and applies the Active properties, and Leave restores the saved pair.
''' The pclrPrev fields link the two handlers, so a Leave must follow the Enter that filled them.
''' </summary>
Public Class SVCheckBox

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

    ''' <summary>
    ''' If the properties are never set, focus applies SystemColors.Control and Black.
    ''' </summary>
    Dim pclrActiveBack As Color = SystemColors.Control
    Dim pclrActiveFore As Color = Color.Black

    Dim pclrPrevBack As Color = SystemColors.Control
    Dim pclrPrevFore As Color = Color.Black

#End Region

    '==========================================================================================
    '   処理概要    :   チェックボックスのプロパティ変更処理
    '==========================================================================================
    Private Sub SVCheckBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter

        '---色を変える---
        '色を今の色に
        pclrPrevBack = Me.BackColor
        ' The snapshot is taken before the active colors are applied; reversing the order would
        ' make Leave restore the active colors.
        pclrPrevFore = Me.ForeColor
        '設定値に変更する
        Me.BackColor = pclrActiveBack
        Me.ForeColor = pclrActiveFore

    End Sub

    '==========================================================================================
    '   処理概要    :   チェックボックスのプロパティ変更後処理
    '==========================================================================================
    Private Sub SVCheckBox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave

        ' This restores the pair saved at the last Enter and discards any change made while the
        ' check box was focused.
        Me.BackColor = pclrPrevBack
        Me.ForeColor = pclrPrevFore

    End Sub

    Private Sub SVCheckBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        'エンター
        If e.KeyCode = Keys.Enter Then
            ' Disabling the focused control sends focus onward and raises Leave; re-enabling keeps
            ' the check box usable afterwards.
            Me.Enabled = False : Me.Enabled = True
        End If

    End Sub
End Class
