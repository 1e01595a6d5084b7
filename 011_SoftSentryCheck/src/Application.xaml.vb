''' <summary>
''' Application type that My.Application casts the running WPF application to.
''' </summary>
Public Class Application

End Class
