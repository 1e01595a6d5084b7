' Carries the details that come with one imported picture: project and customer identifiers, a
' Boolean flag, extra text, file and device names, a coordinate pair and two optional dates. The
' class is a passive container whose parameterless constructor does nothing, so every string
' starts as Nothing, the flag as False and the coordinates as 0 until a caller fills them.
Namespace DataObjects
Public Class ImportInfoBild

    Public Sub New()

    End Sub
    Private _PrjNr As String
    Public Property PrjNr As String
        Get
            Return _PrjNr
        End Get
        Set(value As String)
            _PrjNr = value
        End Set
    End Property
    Private _PrjSuchbegriff As String
    Public Property PrjSuchbegriff As String
        Get
            Return _PrjSuchbegriff
        End Get
        Set(value As String)
            _PrjSuchbegriff = value
        End Set
    End Property
    Private _KundeNr As String
    Public Property KundeNr As String
        Get
            Return _KundeNr
        End Get
        Set(value As String)
            _KundeNr = value
        End Set
    End Property
    Private _KundeName As String
    Public Property KundeName As String
        Get
            Return _KundeName
        End Get
        Set(value As String)
            _KundeName = value
        End Set
    End Property

    ''' <summary>
    ''' Reparatur is a plain Boolean, so an object that never had it set reads False, the same as an
    ''' explicit no.
    ''' </summary>
    Private _Reparatur As Boolean
    Public Property Reparatur As Boolean
        Get
            Return _Reparatur
        End Get
        Set(value As Boolean)
            _Reparatur = value
        End Set
    End Property

    Private _ZusatzInfo As String
    Public Property ZusatzInfo As String
        Get
            Return _ZusatzInfo
        End Get
        Set(value As String)
            _ZusatzInfo = value
        End Set
    End Property

    Private _FileName As String
    Public Property FileName As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            _FileName = value
        End Set
    End Property
    Private _GeraeteName As String
    Public Property GeraeteName As String
        Get
            Return _GeraeteName
        End Get
        Set(value As String)
            _GeraeteName = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the dates below, the coordinates are non-nullable Doubles: a picture without a
    ''' position reads 0 and 0, which is also a valid point, so a missing location cannot be
    ''' detected from these fields.
    ''' </summary>
    Private _Latitude As Double
    Public Property Latitude As Double
        Get
            Return _Latitude
        End Get
        Set(value As Double)
            _Latitude = value
        End Set
    End Property
    Private _Longitude As Double
    Public Property Longitude As Double
        Get
            Return _Longitude
        End Get
        Set(value As Double)
            _Longitude = value
        End Set
    End Property

    ''' <summary>
    ''' Both dates are Date?, so a missing import or capture date stays Nothing instead of falling
    ''' back to the minimum Date; callers must check HasValue before reading Value.
    ''' </summary>
    Private _ImportDatum As Date?
    Public Property ImportDatum As Date?
        Get
            Return _ImportDatum
        End Get
        Set(value As Date?)
            _ImportDatum = value
        End Set
    End Property
    Private _AufnahmeDatum As Date?
    Public Property AufnahmeDatum As Date?
        Get
            Return _AufnahmeDatum
        End Get
        Set(value As Date?)
            _AufnahmeDatum = value
        End Set
    End Property

End Class
End Namespace
