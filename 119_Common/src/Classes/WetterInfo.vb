' Bindable wrapper around a WeatherForecast.WeatherInfo: every settable property reads and writes
' the wrapped object directly. Each setter raises change notifications for itself and for the
' derived display strings that depend on it, using the public property-name fields. Derived
' properties format the data for display, and ToXElem exports a fixed set of values as child
' elements. The wrapped object is set only by the constructor, and passing Nothing there makes any
' later property access throw.
Imports System.Xml
Imports System.Xml.Linq

Namespace Classes
  Public Class WetterInfo
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' The only backing store; no property keeps its own copy of the data.
    ''' </summary>
    Private _WeatherInfo As Common.VB.Classes.WeatherForecast.WeatherInfo

    Public ReadOnly Property Datum As String
      Get
        Dim ret As String
        ' The default DateTime means no date and yields an empty string; otherwise the result is
        ' GetWochentag's text followed by day and month in parentheses, such as " (05.03.)".
        Select Case Me.WetterDate
          Case New DateTime
            ret = ""
          Case Else
            ret = Common.VB.Classes.DateTimeFunctions.GetWochentag(Me.WetterDate, False) & " (" & Me.WetterDate.ToString("dd.MM.") & ")"
        End Select
        Return ret
      End Get
    End Property
    Public ReadOnly Property Temperatur As String
      Get
        ' For a low of 3 and a high of 11 this gives "3˚C - 11˚C"; the low value always comes
        ' first.
        Return String.Format("{0}˚C - {1}˚C", Me.WetterLow, Me.WetterHigh)
      End Get
    End Property
    Public ReadOnly Property Niederschlag As String
      Get
        Return String.Format("{0} % Niederschlag", Me.WetterNiederschlag)
      End Get
    End Property
    Public Property WetterDate As DateTime
      Get
        Return Me._WeatherInfo.DateOfDay
      End Get
      Set(value As DateTime)
        Me._WeatherInfo.DateOfDay = value
        ' Datum and WetterTag are also notified because both are computed from this date.
        OnPropertyChanged(Me.WetterDatePropertyName)
        OnPropertyChanged(Me.DatumPropertyName)
        OnPropertyChanged(Me.WetterTagPropertyName)
      End Set
    End Property
    Public Property WetterIconData As Byte()
      Get
        Return Me._WeatherInfo.IconData
      End Get
      Set(value As Byte())
        Me._WeatherInfo.IconData = value
        OnPropertyChanged(Me.WetterIconDataPropertyName)
      End Set
    End Property
    ''' <summary>
    ''' Builds the name from the icon id, so id "10" gives "10.png"; a Nothing or empty id gives
    ''' "na.png".
    ''' </summary>
    <Obsolete> Public ReadOnly Property WetterIconFileName As String
      Get
        If Not String.IsNullOrEmpty(WetterIconId) Then
          Return WetterIconId & ".png"
        Else
          Return "na.png"
        End If
      End Get
    End Property
    Public Property WetterIconId As String
      Get
        Return Me._WeatherInfo.IconId
      End Get
      Set(value As String)
        Me._WeatherInfo.IconId = value
        ' WetterIconNo and WetterIconFileName are derived from the id, so they are notified as
        ' well.
        OnPropertyChanged(Me.WetterIconIdPropertyName)
        OnPropertyChanged(Me.WetterIconNoPropertyName)
        OnPropertyChanged(Me.WetterIconFileNamePropertyName)
      End Set
    End Property
    Public ReadOnly Property WetterIconNo As Integer
      Get
        Dim ret As Integer = 0
        ' An empty or non-numeric id yields 0 because TryParse sets the output to 0 on failure;
        ' "09" gives 9.
        Integer.TryParse(WetterIconId, ret)
        Return ret
      End Get
    End Property
    Public Property WetterHigh As Integer
      Get
        Return Me._WeatherInfo.HighTemp
      End Get
      Set(value As Integer)
        Me._WeatherInfo.HighTemp = value
        OnPropertyChanged(Me.WetterHighPropertyName)
        ' Temperatur combines both bounds, so each bound setter also notifies it.
        OnPropertyChanged(Me.TemperaturPropertyName)
      End Set
    End Property
    Public Property WetterLow As Integer
      Get
        Return Me._WeatherInfo.LowTemp
      End Get
      Set(value As Integer)
        Me._WeatherInfo.LowTemp = value
        OnPropertyChanged(Me.WetterLowPropertyName)
        OnPropertyChanged(Me.TemperaturPropertyName)
      End Set
    End Property
    Public ReadOnly Property WetterTag As String
      Get
        Return Common.VB.Classes.DateTimeFunctions.GetWochentag(WetterDate, True)
      End Get
    End Property
    Public Property WetterText As String
      Get
        Return Me._WeatherInfo.WeatherText
      End Get
      Set(value As String)
        Me._WeatherInfo.WeatherText = value
        OnPropertyChanged(Me.WetterTextPropertyName)
      End Set
    End Property
    Public Property WetterNiederschlag As Integer
      Get
        Return Me._WeatherInfo.Precipitation
      End Get
      Set(value As Integer)
        Me._WeatherInfo.Precipitation = value
        OnPropertyChanged(Me.WetterNiederschlagPropertyName)
        OnPropertyChanged(NiederschlagPropertyName)
      End Set
    End Property

    ''' <summary>
    ''' These are public mutable fields, not constants; the setters pass them to OnPropertyChanged,
    ''' so each must keep matching its property's name for bindings to refresh.
    ''' </summary>
    Public DatumPropertyName As String = "Datum"
    Public TemperaturPropertyName As String = "Temperatur"
    Public NiederschlagPropertyName As String = "Niederschlag"
    Public WetterDatePropertyName As String = "WetterDate"
    Public WetterIconDataPropertyName As String = "WetterIconData"
    Public WetterIconFileNamePropertyName As String = "WetterIconFileName"
    Public WetterIconIdPropertyName As String = "WetterIconId"
    Public WetterIconNoPropertyName As String = "WetterIconNo"
    Public WetterHighPropertyName As String = "WetterHigh"
    Public WetterLowPropertyName As String = "WetterLow"
    Public WetterTagPropertyName As String = "WetterTag"
    Public WetterTextPropertyName As String = "WetterText"
    Public WetterNiederschlagPropertyName As String = "WetterNiederschlag"

    Sub New(ByVal pWeatherInfo As Common.VB.Classes.WeatherForecast.WeatherInfo)
      _WeatherInfo = pWeatherInfo
    End Sub

    ''' <summary>
    ''' Gibt ein XElement zurück
    ''' </summary>
    ''' <param name="pstrElemName">Elementname</param>
    Public Function ToXElem(Optional ByVal pstrElemName As String = "WetterInfo") As XElement
      ' The icon is exported as its parsed number rather than the raw id, and the icon data and
      ' the formatted Datum, Temperatur and Niederschlag strings are left out.
      Dim xElRet As New XElement(pstrElemName)
      Dim str As String

      str = XmlConvert.ToString(Me.WetterDate, XmlDateTimeSerializationMode.Unspecified)
      xElRet.Add(New XElement("WetterDate", str))

      ' XmlConvert writes integers in invariant form, so -3 becomes "-3".
      str = XmlConvert.ToString(Me.WetterHigh)
      xElRet.Add(New XElement("WetterHigh", str))

      str = XmlConvert.ToString(Me.WetterIconNo)
      xElRet.Add(New XElement("WetterIconNo", str))

      str = XmlConvert.ToString(Me.WetterLow)
      xElRet.Add(New XElement("WetterLow", str))

      str = XmlConvert.ToString(Me.WetterNiederschlag)
      xElRet.Add(New XElement("WetterNiederschlag", str))

      str = Me.WetterTag
      xElRet.Add(New XElement("WetterTag", str))

      str = Me.WetterText
      xElRet.Add(New XElement("WetterText", str))

      Return xElRet
    End Function

  End Class

End Namespace
