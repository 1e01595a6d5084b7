Namespace Models
''' <summary>
''' Employee of a company, as the apps know it. Text setters turn Nothing into an empty string and cut
''' the value to its MaxLen constant, as in the other Web* models.
''' </summary>
Public Class WebMitarbeiter
    Public Property ID_Mitarbeiter As Integer = 0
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
    Public Property FirmenNr As Integer = 0
    Public Const NummerMaxLen = 4
    Private _Nummer As String = ""
    Public Property Nummer As String
        Get
            Return _Nummer
        End Get
        Set(value As String)
            _Nummer = Left(If(value, ""), NummerMaxLen)
        End Set
    End Property
    Public Const NameMaxLen = 50
    Private _Name As String = ""
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = Left(If(value, ""), NameMaxLen)
        End Set
    End Property
End Class
End Namespace
