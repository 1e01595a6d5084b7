' Wraps the forecast record for one day so bound views refresh when it changes and so it can be
' saved as XML. WetterInfo reads and writes every stored Wetter* value straight through to the
' WeatherInfo passed to its constructor. Each setter raises PropertyChanged both for itself and
' for the display strings derived from it, such as Datum, WetterTag, Temperatur and Niederschlag.
' WetterInfos keeps the days in an ObservableCollection and turns them into one XElement whose
' children come from WetterInfo.ToXElem.
Imports Common.VB.Classes.Common.DatumUhrzeit.TimeFunctions
Imports System.ComponentModel
Imports System.Xml
Imports System.Xml.Linq


Public Class WetterInfos

    ''' <summary>
    ''' Initialised at construction, so Liste is never Nothing unless a caller assigns Nothing.
    ''' </summary>
    Public Property Liste As ObjectModel.ObservableCollection(Of WetterInfo) = New ObjectModel.ObservableCollection(Of WetterInfo)

    ''' <summary>
    ''' Serialises a snapshot taken with ToList; every child is named WetterInfo whatever root name
    ''' is passed, and an empty list gives an empty root element.
    ''' </summary>
    Public Function ToXElem(Optional pstrElemName As String = "WetterInfos") As XElement
        Dim myXElem As New XElement(pstrElemName)
        Me.Liste.ToList.ForEach(Sub(o As WetterInfo)
                                    myXElem.Add(o.ToXElem("WetterInfo"))
                                End Sub)
        ToXElem = myXElem
    End Function

End Class


Public Class WetterInfo
    Inherits Common.VB.Classes.PropertyChangedBase

    ''' <summary>
    ''' Holds all forecast values; this class keeps no copies of its own, so every getter reflects
    ''' the current state of this object.
    ''' </summary>
    Private _WeatherInfo As Common.VB.Classes.WeatherForecast.WeatherInfo

    ''' <summary>
    ''' Public, writable names handed to OnPropertyChanged; they must keep matching the property
    ''' names, or bound views stop refreshing.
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

    ''' <summary>
    '''  gibt das Datum als String nach dem Schema "Tag (dd.MM.)"
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Datum As String
        Get
            Dim myDate = Me.WetterDate
            ' CDate(Nothing) is the default Date, so an unset WetterDate shows as an empty string
            ' instead of a weekday.
            If myDate <> CDate(Nothing) Then
                Datum = DateTimeFunctions.GetWochentag(WetterDate, True) & " (" & Me.WetterDate.ToString("dd.MM.") & ")"
            Else
                Datum = ""
            End If

        End Get
    End Property
    ''' <summary>
    '''  gibt die Temperaturen als String im Schema "Min˚C - Max˚C" zurück
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Temperatur As String
        Get
            ' Low first, then high: WetterLow 3 and WetterHigh 11 give 3˚C - 11˚C.
            Temperatur = String.Format("{0}˚C - {1}˚C", Me.WetterLow, Me.WetterHigh)
        End Get
    End Property
    ''' <summary>
    '''  gibt die Niederschlagswahrscheinlichkeit als String im Schema "Wert % Nieders." zurück
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Niederschlag As String
        Get
            ' A WetterNiederschlag of 40 gives 40 % Nieders.
            Niederschlag = String.Format("{0} % Nieders.", Me.WetterNiederschlag)
        End Get
    End Property


    ''' <summary>
    '''  gibt/setzt das Datum als Date
    ''' </summary>
    ''' <returns></returns>
    Public Property WetterDate As Date
        Get
            WetterDate = _WeatherInfo.DateOfDay
        End Get
        Set(value As Date)
            ' Datum and WetterTag are computed from the date, so they are notified too.
            _WeatherInfo.DateOfDay = value
            OnPropertyChanged(WetterDatePropertyName)
            OnPropertyChanged(DatumPropertyName)
            OnPropertyChanged(WetterTagPropertyName)
        End Set
    End Property
    ''' <summary>
    '''  stellt das Wetter-Icon als Bytearray bereit
    ''' </summary>
    ''' <returns></returns>
    Public Property WetterIconData As Byte()
        Get
            WetterIconData = _WeatherInfo.IconData
        End Get
        Set(value As Byte())
            _WeatherInfo.IconData = value
            OnPropertyChanged(WetterIconDataPropertyName)
        End Set
    End Property

    ''' <summary>
    '''  stellt den Dateinamen des Wetter-Icons bereit
    ''' </summary>
    ''' <returns></returns>
    <Obsolete>
    Public ReadOnly Property WetterIconFileName As String
        Get
            ' An empty or Nothing icon id yields na.png; an id of 12 yields 12.png.
            WetterIconFileName = If(String.IsNullOrEmpty(WetterIconId), "na.png", Me.WetterIconId & ".png")
        End Get
    End Property
    Public Property WetterIconId As String
        Get
            WetterIconId = _WeatherInfo.IconId
        End Get
        Set(value As String)
            ' WetterIconNo and WetterIconFileName derive from the id, hence the extra
            ' notifications.
            _WeatherInfo.IconId = value
            OnPropertyChanged(WetterIconIdPropertyName)
            OnPropertyChanged(WetterIconNoPropertyName)
            OnPropertyChanged(WetterIconFileNamePropertyName)
        End Set
    End Property
    Public ReadOnly Property WetterIconNo As Integer
        Get
            Dim myInt As Integer = 0
            ' A failed parse leaves 0, so an empty or non-numeric id gives 0; an id of 07 gives 7.
            Integer.TryParse(WetterIconId, myInt)
            WetterIconNo = myInt
        End Get
    End Property

    ''' <summary>
    '''  gibt die Höchsttemperatur als Int32 zurück
    ''' </summary>
    ''' <returns></returns>
    Public Property WetterHigh As Integer
        Get
            WetterHigh = _WeatherInfo.HighTemp
        End Get
        Set(value As Integer)
            ' Temperatur contains both limits, so it is notified on either change.
            _WeatherInfo.HighTemp = value
            OnPropertyChanged(WetterHighPropertyName)
            OnPropertyChanged(TemperaturPropertyName)
        End Set
    End Property
    ''' <summary>
    '''  gibt die Mindesttemperatur als Int32 zurück
    ''' </summary>
    ''' <returns></returns>
    Public Property WetterLow As Integer
        Get
            WetterLow = _WeatherInfo.LowTemp
        End Get
        Set(value As Integer)
            _WeatherInfo.LowTemp = value
            OnPropertyChanged(WetterLowPropertyName)
            OnPropertyChanged(TemperaturPropertyName)
        End Set
    End Property
    ''' <summary>
    '''  gibt den Tag als String zurück
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property WetterTag As String
        Get
            ' Unlike Datum, this property does not check for an unset date; the default Date is
            ' passed on to GetWochentag.
            WetterTag = DateTimeFunctions.GetWochentag(WetterDate, True)
        End Get
    End Property
    ''' <summary>
    '''  gibt den Text als String zurück und setzt diesen
    ''' </summary>
    ''' <returns></returns>
    Public Property WetterText As String
        Get
            WetterText = _WeatherInfo.WeatherText
        End Get
        Set(value As String)
            _WeatherInfo.WeatherText = value
            OnPropertyChanged(WetterTextPropertyName)
        End Set
    End Property
    ''' <summary>
    '''  gibt die Niederschlagswahrscheinlichkeit in Prozent zurück
    ''' </summary>
    ''' <returns></returns>
    Public Property WetterNiederschlag As Integer
        Get
            WetterNiederschlag = _WeatherInfo.Precipitation
        End Get
        Set(value As Integer)
            _WeatherInfo.Precipitation = value
            OnPropertyChanged(WetterNiederschlagPropertyName)
            OnPropertyChanged(NiederschlagPropertyName)
        End Set
    End Property

    ''' <summary>
    '''  stellt das Tagesdata als XElement bereit, zur späteren Persistierung
    ''' </summary>
    ''' <returns></returns>
    Public Function ToXElem(Optional pstrElemName As String = "WetterInfo") As XElement
        ' Writes WetterDate, WetterHigh, WetterIconNo, WetterLow, WetterNiederschlag, WetterTag
        ' and WetterText in that order, with numbers formatted through XmlConvert so they do not
        ' depend on the current culture. The icon is written as its parsed number, so a
        ' non-numeric id is saved as 0, and WetterIconData is not written at all.
        Dim str As String
        Dim myXElem As New XElement(pstrElemName)

        ' Unspecified mode writes the date without a time-zone offset.
        str = XmlConvert.ToString(WetterDate, XmlDateTimeSerializationMode.Unspecified)
        myXElem.Add(New XElement("WetterDate", str))

        str = XmlConvert.ToString(WetterHigh)
        myXElem.Add(New XElement("WetterHigh", str))

        str = XmlConvert.ToString(WetterIconNo)
        myXElem.Add(New XElement("WetterIconNo", str))

        str = XmlConvert.ToString(WetterLow)
        myXElem.Add(New XElement("WetterLow", str))

        str = XmlConvert.ToString(WetterNiederschlag)
        myXElem.Add(New XElement("WetterNiederschlag", str))

        ' WetterTag is stored as its computed weekday text alongside the date.
        str = WetterTag
        myXElem.Add(New XElement("WetterTag", str))

        str = WetterText
        myXElem.Add(New XElement("WetterText", str))

        ToXElem = myXElem

    End Function


    ''' <summary>
    ''' Keeps the given WeatherInfo as the store behind every Wetter* property; no property is set
    ''' here, so no change notification is raised.
    ''' </summary>
    Public Sub New(ByVal pWeatherInfo As Common.VB.Classes.WeatherForecast.WeatherInfo)
        _WeatherInfo = pWeatherInfo
    End Sub
End Class
