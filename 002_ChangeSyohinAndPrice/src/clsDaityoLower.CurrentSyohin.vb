Partial Public Class clsDaityoLower

    ''' <summary>現在の連携ID</summary>
    Public Property RenkeiID As Integer

    ''' <summary>現在の商品名</summary>
    Public Property SyohinName As String

    ''' <summary>現在の商品ID</summary>
    Public Property SyohinID As Integer

    ''' <summary>現在の商品レコードID</summary>
    Public Property SyohinRecordID As Integer

End Class
