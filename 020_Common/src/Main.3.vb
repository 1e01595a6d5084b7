Partial Public Class Main

End Class
