Namespace Models
''' <summary>
''' Assignment of an app device to an employee. Text setters turn Nothing into an empty string and cut
''' the value to its MaxLen constant, as in the other Web* models.
''' </summary>
Public Class WebGeraetMitarbeiter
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
    Public Const GeräteIDMaxLen = 50
    Private _GeräteID As String = ""
    Public Property GeräteID As String
        Get
            Return _GeräteID
        End Get
        Set(value As String)
            _GeräteID = Left(If(value, ""), GeräteIDMaxLen)
        End Set
    End Property
    Public Const MitarbeiterNrMaxLen = 4
    Private _MitarbeiterNr As String = ""
    Public Property MitarbeiterNr As String
        Get
            Return _MitarbeiterNr
        End Get
        Set(value As String)
            _MitarbeiterNr = Left(If(value, ""), MitarbeiterNrMaxLen)
        End Set
    End Property
End Class
End Namespace
