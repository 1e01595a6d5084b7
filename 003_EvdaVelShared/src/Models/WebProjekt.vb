' Holds one project record as a plain data object with customer and project numbers, names,
' address, contact and audit fields. Every string property has a private backing field. Its setter
' turns Nothing into an empty string and, for all but BauAdresse, cuts the value to the matching
' MaxLen constant with Left. Getters therefore never return Nothing, and stored text never exceeds
' those limits. There are no methods and no shared state, so callers set properties in any order;
' values that are too long are shortened silently rather than rejected.
Namespace Models
Public Class WebProjekt
    ''' <summary>
    ''' Plain integer key fields that start at 0 and accept any value, since no range check is
    ''' applied.
    ''' </summary>
    Public Property FirmenNr As Integer = 0
    Public Property ID_Projekt As Integer = 0
    ''' <summary>
    ''' Character limit for KundeNr; the setter uses it, and callers can read it to size inputs or
    ''' columns.
    ''' </summary>
    Public Const KundeNrMaxLen = 10
    Private _KundeNr As String = ""
    Public Property KundeNr As String
        Get
            Return _KundeNr
        End Get
        Set(value As String)
            ' If() maps Nothing to an empty string, then Left keeps at most 10 characters: a
            ' 14-character value such as 12345678901234 is stored as 1234567890, while a shorter
            ' value like 4711 passes through unchanged.
            _KundeNr = Left(If(value, ""), KundeNrMaxLen)
        End Set
    End Property

    Private _PrjNr As String = ""
    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            ' PrjNrMaxLen is declared below this setter, but as a constant it is still usable
            ' here, so declaration order does not matter; a value of ABCDEFGHIJ becomes ABCDEFGH.
            _PrjNr = Left(If(value, ""), PrjNrMaxLen)
        End Set
    End Property

    Public Const PrjNrMaxLen = 8
    Public Property Reparatur As Boolean = False
    ''' <summary>
    ''' Nullable, so a record without an import time can be told apart from one with a real date; it
    ''' starts as Nothing.
    ''' </summary>
    Public Property ImportDatum As DateTime? = Nothing
    Public Const Name1MaxLen = 50
    Private _Name1 As String = ""
    Public Property Name1 As String
        Get
            Return _Name1
        End Get
        Set(value As String)
            _Name1 = Left(If(value, ""), Name1MaxLen)
        End Set
    End Property
    Public Const Name2MaxLen = 50
    Private _Name2 As String = ""
    Public Property Name2 As String
        Get
            Return _Name2
        End Get
        Set(value As String)
            _Name2 = Left(If(value, ""), Name2MaxLen)
        End Set
    End Property
    Public Const Name3MaxLen = 50
    Private _Name3 As String = ""
    Public Property Name3 As String
        Get
            Return _Name3
        End Get
        Set(value As String)
            _Name3 = Left(If(value, ""), Name3MaxLen)
        End Set
    End Property
    Public Const Name4MaxLen = 50
    Private _Name4 As String = ""
    Public Property Name4 As String
        Get
            Return _Name4
        End Get
        Set(value As String)
            _Name4 = Left(If(value, ""), Name4MaxLen)
        End Set
    End Property
    Public Property IsMaster As Boolean = False
    Public Const SuchbegriffMaxLen = 50
    Private _Suchbegriff As String = ""
    Public Property Suchbegriff As String
        Get
            Return _Suchbegriff
        End Get
        Set(value As String)
            _Suchbegriff = Left(If(value, ""), SuchbegriffMaxLen)
        End Set
    End Property
    Public Const StrasseMaxLen = 30
    Private _Strasse As String = ""
    Public Property Strasse As String
        Get
            Return _Strasse
        End Get
        Set(value As String)
            _Strasse = Left(If(value, ""), StrasseMaxLen)
        End Set
    End Property
    Public Const LKZMaxLen = 5
    Public Const PLZMaxLen = 6
    Public Const OrtMaxLen = 30
    Private _LKZ As String = ""
    Public Property LKZ As String
        Get
            Return _LKZ
        End Get
        Set(value As String)
            _LKZ = Left(If(value, ""), LKZMaxLen)
        End Set
    End Property
    Private _PLZ As String = ""
    Public Property PLZ As String
        Get
            Return _PLZ
        End Get
        Set(value As String)
            _PLZ = Left(If(value, ""), PLZMaxLen)
        End Set
    End Property
    Private _Ort As String = ""
    Public Property Ort As String
        Get
            Return _Ort
        End Get
        Set(value As String)
            _Ort = Left(If(value, ""), OrtMaxLen)
        End Set
    End Property
    Private _BauAdresse As String = ""
    Public Property BauAdresse As String
        Get
            Return _BauAdresse
        End Get
        Set(value As String)
            ' Unlike the other text properties, only Nothing is replaced here and no length limit
            ' is applied, so the full string is kept.
            _BauAdresse = If(value, "")
        End Set
    End Property
    Public Const KundeNr2MaxLen = 10
    Private _KundeNr2 As String = ""
    Public Property KundeNr2 As String
        Get
            Return _KundeNr2
        End Get
        Set(value As String)
            _KundeNr2 = Left(If(value, ""), KundeNr2MaxLen)
        End Set
    End Property

    Public Const BauNrMaxLen = 50
    Public Const Telefon1MaxLen = 50
    Public Const Telefon2MaxLen = 50
    Public Const BauTelefonMaxLen = 50
    Public Const Mobil1MaxLen = 50
    Public Const Mobil2MaxLen = 50
    Public Const EMailMaxLen = 100
    Private _BauNr As String = ""
    Public Property BauNr As String
        Get
            Return _BauNr
        End Get
        Set(value As String)
            _BauNr = Left(If(value, ""), BauNrMaxLen)
        End Set
    End Property
    Private _Telefon1 As String = ""
    Public Property Telefon1 As String
        Get
            Return _Telefon1
        End Get
        Set(value As String)
            _Telefon1 = Left(If(value, ""), Telefon1MaxLen)
        End Set
    End Property
    Private _Telefon2 As String = ""
    Public Property Telefon2 As String
        Get
            Return _Telefon2
        End Get
        Set(value As String)
            _Telefon2 = Left(If(value, ""), Telefon2MaxLen)
        End Set
    End Property
    Private _BauTelefon As String = ""
    Public Property BauTelefon As String
        Get
            Return _BauTelefon
        End Get
        Set(value As String)
            _BauTelefon = Left(If(value, ""), BauTelefonMaxLen)
        End Set
    End Property
    Private _Mobil1 As String = ""
    Public Property Mobil1 As String
        Get
            Return _Mobil1
        End Get
        Set(value As String)
            _Mobil1 = Left(If(value, ""), Mobil1MaxLen)
        End Set
    End Property
    Private _Mobil2 As String = ""
    Public Property Mobil2 As String
        Get
            Return _Mobil2
        End Get
        Set(value As String)
            _Mobil2 = Left(If(value, ""), Mobil2MaxLen)
        End Set
    End Property
    Private _EMail As String = ""
    Public Property EMail As String
        Get
            Return _EMail
        End Get
        Set(value As String)
            _EMail = Left(If(value, ""), EMailMaxLen)
        End Set
    End Property
    Private _ErstelltVon As String = ""
    Public Property ErstelltVon As String
        Get
            Return _ErstelltVon
        End Get
        Set(value As String)
            ' ErstelltVonMaxLen is declared after this property; a 120-character value is cut to
            ' its first 100 characters.
            _ErstelltVon = Left(If(value, ""), ErstelltVonMaxLen)
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until a creation time is assigned, because nothing in this class fills it in.
    ''' </summary>
    Public Property ErstelltAm As DateTime? = Nothing

    Public Const ErstelltVonMaxLen = 100

    Private _BearbeitetVon As String = ""
    Public Property BearbeitetVon As String
        Get
            Return _BearbeitetVon
        End Get
        Set(value As String)
            _BearbeitetVon = Left(If(value, ""), BearbeitetVonMaxLen)
        End Set
    End Property

    ''' <summary>
    ''' Like ErstelltAm, this stays Nothing unless set; BearbeitetVon and BearbeitetAm are
    ''' independent properties and are not kept in step by this class.
    ''' </summary>
    Public Property BearbeitetAm As DateTime? = Nothing

    Public Const BearbeitetVonMaxLen = 100
End Class
End Namespace
