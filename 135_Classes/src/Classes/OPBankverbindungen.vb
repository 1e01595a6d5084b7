' Holds one bank connection record in memory, with no database access of its own. Every string
' setter turns Nothing into an empty string and cuts the value to a maximum length with Left, so a
' stored string is never Nothing or longer than its limit. The Boolean, Integer and Double
' properties store their values unchanged.
Namespace Classes
''' <summary>
''' Tabelle OPBankVerbindungen
''' </summary>
Public Class OPBankverbindungen
    ''' <summary>
    ''' Maximum lengths applied by the string setters; BIC, IBAN and Kürzel use these constants,
    ''' while the other setters repeat the same numbers as literals, so a changed limit has to be
    ''' edited in both places.
    ''' </summary>
    Public Const AuftraggeberMaxLen As Integer = 255
    Public Const BICMaxLen As Integer = 11
    Public Const BLZMaxLen As Integer = 8
    Public Const DATEVKontoMaxLen As Integer = 10
    Public Const FIBUKontoMaxLen As Integer = 10
    Public Const IBANMaxLen As Integer = 34
    Public Const KontonummerMaxLen As Integer = 10
    Public Const KürzelMaxLen As Integer = 50
    Public Const NameMaxLen As Integer = 255

    ''' <summary>
    ''' Backing fields start as empty strings, False and 0, so a new instance returns these values
    ''' before any property is set.
    ''' </summary>
    Private _Auftraggeber As String = ""
    Private _Bankbezeichnung As Boolean = False
    Private _BIC As String = ""
    Private _BLZ As String = ""
    Private _DATEVKonto As String = ""
    Private _FIBUKonto As String = ""
    Private _IBAN As String = ""
    Private _Kontonummer As String = ""
    Private _Kürzel As String = ""
    Private _Name As String = ""
    Private _Nr As Integer = 0
    Private _Saldo As Double = 0

    Public Property Auftraggeber As String
        Get
            Auftraggeber = _Auftraggeber
        End Get
        Set(value As String)
            ' Left keeps shorter values whole and cuts longer ones, e.g. a 300-character value is
            ' stored as its first 255 characters.
            _Auftraggeber = Left(If(value, ""), 255)
        End Set
    End Property
    Public Property Bankbezeichnung As Boolean
        Get
            Bankbezeichnung = _Bankbezeichnung
        End Get
        Set(value As Boolean)
            _Bankbezeichnung = value
        End Set
    End Property
    Public Property BIC As String
        Get
            BIC = _BIC
        End Get
        Set(value As String)
            _BIC = Left(If(value, ""), BICMaxLen)
        End Set
    End Property
    Public Property BLZ As String
        Get
            BLZ = _BLZ
        End Get
        Set(value As String)
            _BLZ = Left(If(value, ""), 8)
        End Set
    End Property
    Public Property DATEVKonto As String
        Get
            DATEVKonto = _DATEVKonto
        End Get
        Set(value As String)
            _DATEVKonto = Left(If(value, ""), 10)
        End Set
    End Property
    Public Property FIBUKonto As String
        Get
            FIBUKonto = _FIBUKonto
        End Get
        Set(value As String)
            _FIBUKonto = Left(If(value, ""), 10)
        End Set
    End Property
    Public Property IBAN As String
        Get
            IBAN = _IBAN
        End Get
        Set(value As String)
            ' A 40-character input keeps its first 34 characters; Nothing becomes an empty string.
            _IBAN = Left(If(value, ""), IBANMaxLen)
        End Set
    End Property
    Public Property Kontonummer As String
        Get
            Kontonummer = _Kontonummer
        End Get
        Set(value As String)
            _Kontonummer = Left(If(value, ""), 10)
        End Set
    End Property
    Public Property Kürzel As String
        Get
            Kürzel = _Kürzel
        End Get
        Set(value As String)
            _Kürzel = Left(If(value, ""), KürzelMaxLen)
        End Set
    End Property
    Public Property Name As String
        Get
            Name = _Name
        End Get
        Set(value As String)
            _Name = Left(If(value, ""), 255)
        End Set
    End Property
    Public Property Nr As Integer
        Get
            Nr = _Nr
        End Get
        Set(value As Integer)
            _Nr = value
        End Set
    End Property
    Public Property Saldo As Double
        Get
            Saldo = _Saldo
        End Get
        Set(value As Double)
            _Saldo = value
        End Set
    End Property

End Class
End Namespace
