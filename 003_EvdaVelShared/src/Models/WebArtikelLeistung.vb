' Holds one article or service row as a plain data object in which each text property writes its
' private field only through its setter. Numeric keys and the creation time are auto-properties.
' Several text limits differ from WebPosition; for example, Bezeichnung is limited to 80
' characters here and to 255 there.
Namespace Models
''' <summary>
''' Article (PosArt A) or service (PosArt L) of a group, uploaded for the apps. Text setters turn Nothing into an empty string and cut
''' the value to its MaxLen constant, as in the other Web* models.
''' </summary>
Public Class WebArtikelLeistung
    Public Property ID_ArtikelLeistung As Integer = 0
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
    ''' <summary>
    ''' LfdNr starts at 0 like the other integer keys, so an unset number cannot be told apart from
    ''' a real 0.
    ''' </summary>
    Public Property LfdNr As Integer = 0
    Public Const NrMaxLen = 50
    Private _Nr As String = ""
    Public Property Nr As String
        Get
            Return _Nr
        End Get
        Set(value As String)
            ' Nr keeps up to 50 characters, and a longer value loses its tail without any error.
            _Nr = Left(If(value, ""), NrMaxLen)
        End Set
    End Property
    Public Const MengeneinheitMaxLen = 10
    Private _Mengeneinheit As String = ""
    Public Property Mengeneinheit As String
        Get
            Return _Mengeneinheit
        End Get
        Set(value As String)
            ' A unit longer than 10 characters is stored as its first 10.
            _Mengeneinheit = Left(If(value, ""), MengeneinheitMaxLen)
        End Set
    End Property
    Public Const PosArtMaxLen = 1
    Private _PosArt As String = ""
    Public Property PosArt As String
        Get
            Return _PosArt
        End Get
        Set(value As String)
            ' With a limit of 1, only the first character survives, so "Leistung" is stored as "L"
            ' and "Artikel" as "A"; the setter does not check that the letter is A or L.
            _PosArt = Left(If(value, ""), PosArtMaxLen)
        End Set
    End Property
    Public Const BezeichnungMaxLen = 80
    Private _Bezeichnung As String = ""
    Public Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            ' Bezeichnung, Gruppe and Kurztext each cut at 80 characters, so a 100-character text
            ' keeps characters 1 to 80.
            _Bezeichnung = Left(If(value, ""), BezeichnungMaxLen)
        End Set
    End Property
    Public Const GruppeMaxLen = 80
    Private _Gruppe As String = ""
    Public Property Gruppe As String
        Get
            Return _Gruppe
        End Get
        Set(value As String)
            _Gruppe = Left(If(value, ""), GruppeMaxLen)
        End Set
    End Property
    Public Const KurztextMaxLen = 80
    Private _Kurztext As String = ""
    Public Property Kurztext As String
        Get
            Return _Kurztext
        End Get
        Set(value As String)
            _Kurztext = Left(If(value, ""), KurztextMaxLen)
        End Set
    End Property
    ''' <summary>
    ''' Stays Nothing until a creation time is set.
    ''' </summary>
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
End Class
End Namespace
