' Describes one position type for a customer and application code as an integer ID plus a set of
' independent Boolean switches. AppCodeBez adds a read-only display name derived from AppCode
' through the license contract library. No property raises change notifications, and nothing ties
' the switches together, so any combination of them can be set at once.
Namespace DataObjects
Public Class Positionsart
    Private _KundeNr As String
    Public Property KundeNr As String
        Get
            Return _KundeNr
        End Get
        Set(value As String)
            _KundeNr = value
        End Set
    End Property
    Private _AppCode As String
    Public Property AppCode As String
        Get
            Return _AppCode
        End Get
        Set(value As String)
            _AppCode = value
        End Set
    End Property

    ''' <summary>
    ''' Computed on each read from the current _AppCode by CodexAppCode.GetAppName, with no caching,
    ''' so it reflects the latest AppCode; since no notification is raised, a bound view that shows
    ''' it refreshes only when it is read again.
    ''' </summary>
    Public ReadOnly Property AppCodeBez As String
        Get
            Return Calvario.AppLicenseCheck.Contract.CodexAppCode.GetAppName(_AppCode)
        End Get
    End Property

    ''' <summary>
    ''' Plain Integer that starts at 0 until assigned, so an unassigned object and one with an ID of
    ''' 0 look the same here.
    ''' </summary>
    Private _ID_PositionArt As Integer
    Public Property ID_PositionArt As Integer
        Get
            Return _ID_PositionArt
        End Get
        Set(value As Integer)
            _ID_PositionArt = value
        End Set
    End Property
    ''' <summary>
    ''' From here to the end each switch is a plain Boolean that starts False; no setter clears the
    ''' others, so marking one kind of position never unmarks another.
    ''' </summary>
    Private _Titel As Boolean
    Public Property Titel As Boolean
        Get
            Return _Titel
        End Get
        Set(value As Boolean)
            _Titel = value
        End Set
    End Property
    Private _Hauptposition As Boolean
    Public Property Hauptposition As Boolean
        Get
            Return _Hauptposition
        End Get
        Set(value As Boolean)
            _Hauptposition = value
        End Set
    End Property
    Private _Artikel As Boolean
    Public Property Artikel As Boolean
        Get
            Return _Artikel
        End Get
        Set(value As Boolean)
            _Artikel = value
        End Set
    End Property
    Private _Leistung As Boolean
    Public Property Leistung As Boolean
        Get
            Return _Leistung
        End Get
        Set(value As Boolean)
            _Leistung = value
        End Set
    End Property
    Private _LVBaustein As Boolean
    Public Property LVBaustein As Boolean
        Get
            Return _LVBaustein
        End Get
        Set(value As Boolean)
            _LVBaustein = value
        End Set
    End Property
    Private _ManuellePosition As Boolean
    Public Property ManuellePosition As Boolean
        Get
            Return _ManuellePosition
        End Get
        Set(value As Boolean)
            _ManuellePosition = value
        End Set
    End Property
    Private _Kurztext As Boolean
    Public Property Kurztext As Boolean
        Get
            Return _Kurztext
        End Get
        Set(value As Boolean)
            _Kurztext = value
        End Set
    End Property
    Private _InterneNotizen As Boolean
    Public Property InterneNotizen As Boolean
        Get
            Return _InterneNotizen
        End Get
        Set(value As Boolean)
            _InterneNotizen = value
        End Set
    End Property
    ''' <summary>
    ''' ZuAbschlaege, Nachtrag, Gewerk and Los follow the same pattern: stored as given, with no
    ''' dependency on the flags above.
    ''' </summary>
    Private _ZuAbschlaege As Boolean
    Public Property ZuAbschlaege As Boolean
        Get
            Return _ZuAbschlaege
        End Get
        Set(value As Boolean)
            _ZuAbschlaege = value
        End Set
    End Property
    Private _Nachtrag As Boolean
    Public Property Nachtrag As Boolean
        Get
            Return _Nachtrag
        End Get
        Set(value As Boolean)
            _Nachtrag = value
        End Set
    End Property
    Private _Gewerk As Boolean
    Public Property Gewerk As Boolean
        Get
            Return _Gewerk
        End Get
        Set(value As Boolean)
            _Gewerk = value
        End Set
    End Property
    Private _Los As Boolean
    Public Property Los As Boolean
        Get
            Return _Los
        End Get
        Set(value As Boolean)
            _Los = value
        End Set
    End Property
    ''' <summary>
    ''' Datum is a switch like the others, not a date value; it only records whether this option is
    ''' on.
    ''' </summary>
    Private _Datum As Boolean
    Public Property Datum As Boolean
        Get
            Return _Datum
        End Get
        Set(value As Boolean)
            _Datum = value
        End Set
    End Property
End Class
End Namespace
