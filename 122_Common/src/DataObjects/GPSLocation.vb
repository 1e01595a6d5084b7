' Holds one located point as a plain set of values: an index, a timestamp, two device strings, a
' coordinate pair, a text, a WPF color and two further strings. Every property only reads or
' writes its backing field, with no validation and no change notification, so a bound view does
' not refresh by itself when a value changes.
Namespace DataObjects
Public Class GPSLocation
    Private _Index As Integer
    Public Property Index As Integer
        Get
            Return _Index
        End Get
        Set(value As Integer)
            _Index = value
        End Set
    End Property
    ''' <summary>
    ''' Date is a value type, so an unset timestamp reads as the minimum Date rather than Nothing,
    ''' and callers cannot tell it apart from a real value.
    ''' </summary>
    Private _DatumZeit As Date
    Public Property DatumZeit As Date
        Get
            Return _DatumZeit
        End Get
        Set(value As Date)
            _DatumZeit = value
        End Set
    End Property
    Private _DeviceName As String
    Public Property DeviceName As String
        Get
            Return _DeviceName
        End Get
        Set(value As String)
            _DeviceName = value
        End Set
    End Property
    Private _GeräteID As String
    Public Property GeräteID As String
        Get
            Return _GeräteID
        End Get
        Set(value As String)
            _GeräteID = value
        End Set
    End Property

    ''' <summary>
    ''' Latitude and Longitude are stored exactly as given with no range check; an unset pair reads
    ''' 0 and 0.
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
    Private _Text As String
    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            _Text = value
        End Set
    End Property

    ''' <summary>
    ''' System.Windows.Media.Color is a structure, so the getter returns a copy; changing a channel
    ''' on that copy does not change the stored color until it is assigned back.
    ''' </summary>
    Private _Color As System.Windows.Media.Color
    Public Property Color As System.Windows.Media.Color
        Get
            Return _Color
        End Get
        Set(value As System.Windows.Media.Color)
            _Color = value
        End Set
    End Property

    Private _RouteInfo As String
    Public Property RouteInfo As String
        Get
            Return _RouteInfo
        End Get
        Set(value As String)
            _RouteInfo = value
        End Set
    End Property
    Private _Adresse As String
    Public Property Adresse As String
        Get
            Return _Adresse
        End Get
        Set(value As String)
            _Adresse = value
        End Set
    End Property
End Class
End Namespace
