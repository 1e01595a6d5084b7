' Represents one planning entry identified by ID_Tagesplanung, carrying a Datum, employee, project
' and customer keys, a vehicle description and several Boolean flags. String setters replace
' Nothing with an empty string and cut to the MaxLen constants grouped at the top using Left. The
' remaining properties are auto-properties with default values.
Namespace Models
Public Class WebTagesplanung
    Public Const KFZ_BezeichnungMaxLen = 40
    Public Const KundeNrMaxLen = 10
    ''' <summary>
    ''' MitarbeiterNr keeps at most 4 characters, so 12345 is stored as 1234.
    ''' </summary>
    Public Const MitarbeiterNrMaxLen = 4
    Public Const PrjNrMaxLen = 8
    Public Const BezeichnungMaxLen = 100
    Private _Bezeichnung As String = ""
    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            _Bezeichnung = Left(If(value, ""), BezeichnungMaxLen)
        End Set
    End Property
    Public Property BL As Boolean = False
    ''' <summary>
    ''' Nullable; Nothing means no date has been set, as distinct from any real date.
    ''' </summary>
    Public Property Datum As DateTime? = Nothing
    Public Property FirmenNr As Integer = 0
    Public Property ID_Mitarbeiter As Integer = 0
    Public Property ID_Projekt As Integer = 0
    Public Property ID_Tagesplanung As Integer = 0
    Private _KFZ_Bezeichnung As String = ""
    Public Property KFZ_Bezeichnung As String
        Get
            Return _KFZ_Bezeichnung
        End Get
        Set(value As String)
            _KFZ_Bezeichnung = Left(If(value, ""), KFZ_BezeichnungMaxLen)
        End Set
    End Property
    Private _KundeNr As String = ""
    Public Property KundeNr As String
        Get
            Return _KundeNr
        End Get
        Set(value As String)
            _KundeNr = Left(If(value, ""), KundeNrMaxLen)
        End Set
    End Property
    Private _MitarbeiterNr As String = ""
    Public Property MitarbeiterNr As String
        Get
            Return _MitarbeiterNr
        End Get
        Set(value As String)
            _MitarbeiterNr = Left(If(value, ""), MitarbeiterNrMaxLen)
        End Set
    End Property
    Public Property NM As Boolean = False
    Private _PrjNr As String = ""
    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            _PrjNr = Left(If(value, ""), PrjNrMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' Reparatur, TL and VM, like BL and NM above, are independent Booleans that start as False;
    ''' the class does not make any of them mutually exclusive.
    ''' </summary>
    Public Property Reparatur As Boolean = False
    Public Property TL As Boolean = False
    Public Property VM As Boolean = False
End Class
End Namespace
