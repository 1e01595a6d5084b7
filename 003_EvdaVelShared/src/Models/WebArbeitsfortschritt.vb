' Stores one day's progress record for a position as a plain data object: keys, counts, hours,
' percent and timestamps are auto-properties, while each text property keeps a private backing
' field that is filled only through its setter. Because the getter returns that field, a text
' value read back is always between zero characters and its MaxLen constant long.
Namespace Models
''' <summary>
''' Work progress of a position on one day (mapped from Arbeitsfortschritt). Text setters turn Nothing into an empty string and cut
''' the value to its MaxLen constant, as in the other Web* models.
''' </summary>
Public Class WebArbeitsfortschritt
    Public Property ID_Arbeitsfortschritt As Integer = 0
    Public Property ID_Position As Integer = 0
    Public Const KundeNrMaxLen = 10
    Private _KundeNr As String = ""
    Public Property KundeNr As String
        Get
            Return _KundeNr
        End Get
        Set(value As String)
            ' Left keeps a short value whole, so "K1" stays "K1", while an 11-character value
            ' drops its last character; the If runs first, so Left never sees Nothing.
            _KundeNr = Left(If(value, ""), KundeNrMaxLen)
        End Set
    End Property
    Public Property FirmenNr As Integer = 0
    Public Const PrjNrMaxLen = 8
    Private _PrjNr As String = ""
    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            ' A project number longer than 8 characters is stored as its first 8 characters, for
            ' example "123456789" becomes "12345678".
            _PrjNr = Left(If(value, ""), PrjNrMaxLen)
        End Set
    End Property
    Public Property Variante As Integer = 0
    Public Const PosSchluesselMaxLen = 32
    Private _PosSchluessel As String = ""
    Public Property PosSchluessel As String
        Get
            Return _PosSchluessel
        End Get
        Set(value As String)
            ' The limit of 32 characters matches the one WebPosition uses for its Schluessel.
            _PosSchluessel = Left(If(value, ""), PosSchluesselMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' Stays Nothing until a day is assigned, so the absence of a date can be told apart from any
    ''' real date.
    ''' </summary>
    Public Property Tagesdatum As DateTime? = Nothing
    Public Property Reihenfolge As Integer = 0
    Public Property AnzahlMitarbeiter As Integer = 0
    Public Property Stunden As Double = 0
    Public Property Prozent As Double = 0
    Public Property ErstelltAm As DateTime? = Nothing
    Public Const ErstelltVonMaxLen = 100
    Private _ErstelltVon As String = ""
    Public Property ErstelltVon As String
        Get
            Return _ErstelltVon
        End Get
        Set(value As String)
            _ErstelltVon = Left(If(value, ""), ErstelltVonMaxLen)
        End Set
    End Property
    Public Property BearbeitetAm As DateTime? = Nothing
    Public Const BearbeitetVonMaxLen = 100
    Private _BearbeitetVon As String = ""
    Public Property BearbeitetVon As String
        Get
            Return _BearbeitetVon
        End Get
        Set(value As String)
            _BearbeitetVon = Left(If(value, ""), BearbeitetVonMaxLen)
        End Set
    End Property
End Class
End Namespace
