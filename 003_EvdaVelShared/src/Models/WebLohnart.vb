Namespace Models
''' <summary>
''' Wage type of a company for the time app. Text setters turn Nothing into an empty string and cut
''' the value to its MaxLen constant, as in the other Web* models.
''' </summary>
Public Class WebLohnart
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
    Public Const BezeichnungMaxLen = 50
    Private _Bezeichnung As String = ""
    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            _Bezeichnung = Left(If(value, ""), BezeichnungMaxLen)
        End Set
    End Property
    Public Const BeschreibungMaxLen = 255
    Private _Beschreibung As String = ""
    Public Property Beschreibung As String
        Get
            Return _Beschreibung
        End Get
        Set(value As String)
            _Beschreibung = Left(If(value, ""), BeschreibungMaxLen)
        End Set
    End Property
    Public Property IsDefault As Boolean = False
    Public Property LohnartTyp As Integer? = Nothing
End Class
End Namespace
