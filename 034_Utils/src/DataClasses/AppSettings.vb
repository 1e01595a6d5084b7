' Plain settings holder with one unvalidated string property, TempPath.
Namespace DataClasses
Public Class AppSettings

    Private _TempPath As String
    Public Property TempPath As String
        Get
            Return _TempPath
        End Get
        Set(value As String)
            _TempPath = value
        End Set
    End Property

End Class
End Namespace
