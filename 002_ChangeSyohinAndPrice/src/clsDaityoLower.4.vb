Partial Public Class clsDaityoLower

End Class
