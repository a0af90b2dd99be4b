Partial Public Class clsAccess
End Class
