Namespace Models
''' <summary>
''' Logo of a customer, shown by the apps. Text setters turn Nothing into an empty string and cut
''' the value to its MaxLen constant, as in the other Web* models.
''' </summary>
Public Class WebKundeLogo
    Public Property Id As Integer = 0
    Public Const KundeNrMaxLen = 10
    Private _KundeNr As String = ""
    Public Property KundeNr As String
        Get
            Return _KundeNr
        End Get
        Set(value As String)
            _KundeNr = Left(If(value, ""), KundeNrMaxLen)
        End Set
    End Property
    Public Property Logo As Byte() = Nothing
End Class
End Namespace
