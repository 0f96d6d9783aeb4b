' Panel with a designer-visible ChangeBackColorFlg switch, default False; the class only stores
' the value and never reads it itself.
Imports System.ComponentModel

Public Class SVPanel
    Inherits System.Windows.Forms.Panel

    Private pflgChangeBackColor As Boolean = False
    <Description("「らくらく」「羅針盤」の違いで背景色を変更するかの判定項目"), _
    DefaultValue(False), Category("カスタム")> _
    Public Property ChangeBackColorFlg As Boolean
        Get
            Return pflgChangeBackColor
        End Get
        Set(ByVal value As Boolean)
            pflgChangeBackColor = value
        End Set
    End Property
End Class
