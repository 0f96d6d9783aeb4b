' Tab control that paints its own tab headers. The constructor switches DrawMode to owner-drawn
' fixed size so that DrawItem runs for each tab. That handler fills the tab with one of two colour
' pairs, chosen by whether the tab is selected. ChangeBackColorFlg is only stored and never read
' by the class.
Imports System.ComponentModel

Public Class SVTabControl
    Inherits System.Windows.Forms.TabControl

    ''' <summary>
    ''' Selected tabs default to red text on white, and the others to white text on gray.
    ''' </summary>
    Private pclrActiveFore As Color = Color.Red
    Private pclrActiveBack As Color = Color.White
    Private pclrNotActiveFore As Color = Color.White
    Private pclrNotActiveBack As Color = Color.Gray
    Private pflgChangeBackColor As Boolean = False

    <System.ComponentModel.Category("カスタム"), System.ComponentModel.Description("選択されているタブページテキストの前景色を設定する")> _
    Public Property ActiveForeColor As Color
        Get
            Return pclrActiveFore
        End Get
        Set(ByVal value As Color)
            pclrActiveFore = value
        End Set
    End Property
    <System.ComponentModel.Category("カスタム"), System.ComponentModel.Description("選択されているタブページテキストの背景色を設定する")> _
    Public Property ActiveBackColor As Color
        Get
            Return pclrActiveBack
        End Get
        Set(ByVal value As Color)
            pclrActiveBack = value
        End Set
    End Property
    <System.ComponentModel.Category("カスタム"), System.ComponentModel.Description("選択されていないタブページテキストの前景色を設定する")> _
    Public Property NotActiveForeColor As Color
        Get
            Return pclrNotActiveFore
        End Get
        Set(ByVal value As Color)
            pclrNotActiveFore = value
        End Set
    End Property
    <System.ComponentModel.Category("カスタム"), System.ComponentModel.Description("選択されていないタブページテキストの背景色を設定する")> _
    Public Property NotActiveBackColor As Color
        Get
            Return pclrNotActiveBack
        End Get
        Set(ByVal value As Color)
            pclrNotActiveBack = value
        End Set
    End Property
    <Category("カスタム"), Description("「らくらく」「羅針盤」の違いで背景色を変更するかの判定項目"), _
    DefaultValue(False)> Public Property ChangeBackColorFlg As Boolean
        Get
            Return pflgChangeBackColor
        End Get

        Set(ByVal value As Boolean)
            pflgChangeBackColor = value
        End Set
    End Property


    ''' <summary>
    ''' Fills e.Bounds with the background brush, then draws the page's Text centred both ways in
    ''' the same rectangle, using the event's font.
    ''' </summary>
    Private Sub SVTabControl_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles Me.DrawItem
        '描画するTabControlを取得
        Dim tab As System.Windows.Forms.TabControl = CType(sender, System.Windows.Forms.TabControl)
        'e.Indexから描画するタブページインデックスを指定
        Dim tabName As String = tab.TabPages(e.Index).Text

        ' Brushes are built on each paint from the current fields, so a colour change shows at the
        ' next repaint; all three drawing objects are disposed at the end.
        Dim b As System.Drawing.Brush = Nothing
        ' e.State must equal Selected exactly; a tab whose state combines Selected with other
        ' flags gets the not-active colours.
        Dim backb As System.Drawing.Brush = Nothing


        '選択されているか調べ、色を指定       
        If e.State = System.Windows.Forms.DrawItemState.Selected Then
            'Hot時文字の色
            b = New System.Drawing.SolidBrush(pclrActiveFore)
            'Hot時文字の背景色
            backb = New System.Drawing.SolidBrush(pclrActiveBack)
        Else
            'Cold時文字の色
            b = New System.Drawing.SolidBrush(pclrNotActiveFore)
            'Cold時文字の背景色
            backb = New System.Drawing.SolidBrush(pclrNotActiveBack)
        End If

        '描画するときの設定を行う
        Dim sf As System.Drawing.StringFormat = New System.Drawing.StringFormat()
        '文字の配置を中央に
        sf.Alignment = System.Drawing.StringAlignment.Center
        sf.LineAlignment = System.Drawing.StringAlignment.Center

        '背景を塗る
        e.Graphics.FillRectangle(backb, e.Bounds)

        'TabItemのサイズを決定
        Dim tabR As System.Drawing.Rectangle = e.Bounds
        ' Same position and size as e.Bounds, held as a RectangleF because this DrawString
        ' overload lays text out in a floating-point rectangle.
        Dim rectTabItem As System.Drawing.RectangleF = New System.Drawing.RectangleF(tabR.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)

        '文字の描画
        e.Graphics.DrawString(tabName, e.Font, b, rectTabItem, sf)

        '後始末
        b.Dispose()
        sf.Dispose()
        backb.Dispose()
    End Sub

    Public Sub New()
        MyBase.New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' Without owner-draw mode the DrawItem event is not raised and the tabs keep the standard
        ' look.
        DrawMode = Windows.Forms.TabDrawMode.OwnerDrawFixed

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub
End Class
