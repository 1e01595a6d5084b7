' Turns a PLZ and NKZ pair into a list of daily forecasts. GetWeatherForecastAsync first looks the
' pair up in an XML cache file under the temp folder. On a miss, it asks a geocoder from the
' injected factory for coordinates and appends them to that cache. It then passes latitude and
' longitude to the injected forecast provider. Failures are logged and end in an empty list, and
' the shared constructor deletes the protocol file in that temp folder before the class is first
' used.
Imports System.Threading.Tasks
Imports System.Web
Imports System.Xml
Imports System.Xml.Linq
Imports Codex.OpenWeatherMap
Imports Codex.OpenWeatherMap.Contract


Namespace Common.VB.Classes.WeatherForecast

    Public Class WeatherForecastService

        ''' <summary>
        ''' May be Nothing, since the constructor checks only the provider; a Nothing factory fails
        ''' on the first cache miss and is caught and logged there.
        ''' </summary>
        Private ReadOnly _GeocoderFactory As Geocoding.IGeocoderFactory
        Private ReadOnly _WeatherForecastProvider As IWeatherForecastProvider

        Public ReadOnly Property ForecastDaysCount As Integer
            Get
                Return _WeatherForecastProvider.ForecastDaysCount
            End Get
        End Property

        Private Shared _CacheFilePath As String = ""
        ''' <summary>
        ''' Built once from TempPath on first access and then reused.
        ''' </summary>
        Private Shared ReadOnly Property CacheFilePath As String
            Get
                If String.IsNullOrEmpty(_CacheFilePath) = True Then
                    _CacheFilePath = TempPath & "\Geocoding.xml"
                End If
                Return _CacheFilePath
            End Get
        End Property

        Private Shared _TempPath As String = ""
        Public Shared ReadOnly Property TempPath As String
            Get
                If String.IsNullOrEmpty(_TempPath) = True Then
                    ' TrimEnd keeps a temp path that ends in a backslash from producing a doubled
                    ' separator before the subfolder name.
                    _TempPath = System.IO.Path.GetTempPath.TrimEnd("\"c) & "\Codex Wetter"
                End If
                Return _TempPath
            End Get
        End Property

        Shared Sub New()

            ' If Delete throws here (for example, the file is locked), the type initializer fails
            ' and the class can't be used in this process.
            Dim strProtFilePath As String = TempPath & "\Wetter_Protokoll.txt"
            If System.IO.File.Exists(strProtFilePath) = True Then
                'Protokoll-Datei löschen, wenn App geöffnet wird:
                System.IO.File.Delete(strProtFilePath)
            End If

        End Sub

        Public Sub New(ByVal pWeatherForecastProvider As IWeatherForecastProvider, ByVal pGeocoderFactory As Geocoding.IGeocoderFactory)
            If pWeatherForecastProvider Is Nothing Then Throw New ArgumentNullException("pWeatherForecastProvider")
            _WeatherForecastProvider = pWeatherForecastProvider
            _GeocoderFactory = pGeocoderFactory
        End Sub

        ''' <summary>
        ''' Adressdetails aus einem Dictionary-Objekt in einen String umwandeln
        ''' </summary>
        Private Shared Function AddressToString(ByVal pdicAddress As Dictionary(Of String, Object)) As String
            ' Needs all six keys, otherwise it throws KeyNotFoundException, so both the cache
            ' loader and the geocoding branch fill every key. XmlConvert writes numbers
            ' culture-invariantly, for example 48.137 rather than 48,137.
            Dim strAddress As String = ""
            strAddress &= "PLZ: " & pdicAddress("PLZ").ToString & vbCrLf
            strAddress &= "NKZ: " & pdicAddress("NKZ").ToString & vbCrLf
            strAddress &= "FormattedAddress: " & pdicAddress("FormattedAddress").ToString & vbCrLf
            strAddress &= "Latitude: " & XmlConvert.ToString(CDbl(pdicAddress("Latitude"))) & vbCrLf
            strAddress &= "Longitude: " & XmlConvert.ToString(CDbl(pdicAddress("Longitude"))) & vbCrLf
            strAddress &= "Timestamp: " & XmlConvert.ToString(CDate(pdicAddress("Timestamp")), XmlDateTimeSerializationMode.Unspecified) & vbCrLf
            Return strAddress
        End Function

        ''' <summary>
        ''' Adresse aus der XML-Cache-Datei laden
        ''' </summary>
        Private Shared Function LoadAddressFromCache(ByVal pstrPLZ As String, ByVal pstrNKZ As String) As Dictionary(Of String, Object)

            ' Returns Nothing when the file doesn't exist or no Address matches. Matching ignores
            ' case, so "at" and "AT" find the same entry. An Address missing a PLZ or NKZ child
            ' makes the lambda throw, and that exception reaches the caller's Catch.
            Dim dicAddress As Dictionary(Of String, Object) = Nothing

            If System.IO.File.Exists(CacheFilePath) = True Then

                Dim xDoc As XDocument = XDocument.Load(CacheFilePath)
                Dim xAddress As XElement = xDoc.Root.Elements("Address").FirstOrDefault(Function(e) String.Equals(e.Element("PLZ").Value, pstrPLZ, StringComparison.InvariantCultureIgnoreCase) AndAlso _
                                                                                                    String.Equals(e.Element("NKZ").Value, pstrNKZ, StringComparison.InvariantCultureIgnoreCase))

                'Adresse im Cache vorhanden?
                If IsNothing(xAddress) = False Then

                    dicAddress = New Dictionary(Of String, Object)
                    dicAddress("PLZ") = xAddress.Element("PLZ").Value
                    dicAddress("NKZ") = xAddress.Element("NKZ").Value
                    dicAddress("FormattedAddress") = xAddress.Element("FormattedAddress").Value
                    ' Values come back typed as Double and Date, like the ones the geocoding
                    ' branch stores, so CDbl and CDate treat both sources alike. The Timestamp is
                    ' read back, but nothing in this file compares it.
                    dicAddress("Latitude") = XmlConvert.ToDouble(xAddress.Element("Latitude").Value)
                    dicAddress("Longitude") = XmlConvert.ToDouble(xAddress.Element("Longitude").Value)
                    dicAddress("Timestamp") = XmlConvert.ToDateTime(xAddress.Element("Timestamp").Value, XmlDateTimeSerializationMode.Unspecified)

                End If
            End If

            Return dicAddress

        End Function

        ''' <summary>
        ''' Adresse in die XML-Cache-Datei schreiben
        ''' </summary>
        Private Shared Sub SaveAddressToCache(ByVal pdicAddress As Dictionary(Of String, Object))

            ' Always appends a new Address, even if the same key is already stored;
            ' LoadAddressFromCache then returns the first match.
            Dim xDoc As XDocument

            If System.IO.File.Exists(CacheFilePath) = False Then

                xDoc = New XDocument(New XElement("Geocoding"))

                ' Save needs the folder to exist, so it is created whenever the file is new.
                Dim strDirectoryName As String = System.IO.Path.GetDirectoryName(CacheFilePath)
                If System.IO.Directory.Exists(strDirectoryName) = False Then
                    System.IO.Directory.CreateDirectory(strDirectoryName)
                End If

            Else

                xDoc = XDocument.Load(CacheFilePath)

            End If

            Dim xAddress As New XElement("Address")
            xAddress.Add(New XElement("PLZ", pdicAddress("PLZ")))
            xAddress.Add(New XElement("NKZ", pdicAddress("NKZ")))
            xAddress.Add(New XElement("FormattedAddress", pdicAddress("FormattedAddress")))
            xAddress.Add(New XElement("Latitude", XmlConvert.ToString(CDbl(pdicAddress("Latitude")))))
            xAddress.Add(New XElement("Longitude", XmlConvert.ToString(CDbl(pdicAddress("Longitude")))))
            ' Unspecified mode writes the time without an offset, which matches how
            ' LoadAddressFromCache reads it back.
            xAddress.Add(New XElement("Timestamp", XmlConvert.ToString(CDate(pdicAddress("Timestamp")), XmlDateTimeSerializationMode.Unspecified)))

            xDoc.Root.Add(xAddress)

            ' The whole document is rewritten on every save.
            xDoc.Save(CacheFilePath)

        End Sub

        ''' <summary>
        ''' Diese KLasse benötigt die CommonPlanBZP-Klasse Logger nicht,
        ''' sie kann unabhängig von CommonPlanBZP verwendet werden.
        ''' </summary>
        Private Shared Sub WriteLogEntry(ByVal pstrMessage As String, ByVal penuSeverity As TraceEventType)
            ' The Static local keeps the type name between calls, so it is computed only on the
            ' first call.
            Static strApplicationName As String = ""
            If String.IsNullOrEmpty(strApplicationName) = True Then
                strApplicationName = GetType(WeatherForecastService).FullName
            End If
            Logging.Logger.WriteEntry(pstrMessage, penuSeverity, strApplicationName)
        End Sub

        ''' <summary>
        ''' Liefert für die angegebene PLZ und den NKZ 
        ''' die Wettervorhersage für die kommenden Tage.
        ''' </summary>
        ''' <param name="pstrPLZ">Postleitzahl des Wetter-Standortes</param>
        ''' <param name="pstrNKZ">Ländercode des Wetter-Standortes</param>
        ''' <returns>Objekt mit den Wetter-Informationen.</returns>
        Public Async Function GetWeatherForecastAsync(ByVal pstrPLZ As String, ByVal pstrNKZ As String) As Task(Of List(Of WeatherInfo))

            Try
                ' Both inputs must be non-empty. An empty one logs an error and returns an empty
                ' list without touching the cache or the geocoder.
                If String.IsNullOrEmpty(pstrPLZ) = True Then
                    WriteLogEntry("Keine PLZ angegeben!", TraceEventType.Error)
                    Return New List(Of WeatherInfo)
                End If
                If String.IsNullOrEmpty(pstrNKZ) = True Then
                    WriteLogEntry("Kein NKZ angegeben!", TraceEventType.Error)
                    Return New List(Of WeatherInfo)
                End If

                Dim dblLatitude As Double = 0
                Dim dblLongitude As Double = 0

                'Adresssuche in Cache:

                Dim dicAddress As Dictionary(Of String, Object) = LoadAddressFromCache(pstrPLZ, pstrNKZ)
                ' A cache hit skips geocoding and cache writing entirely.
                If IsNothing(dicAddress) = False Then

                    dblLatitude = CDbl(dicAddress("Latitude"))
                    dblLongitude = CDbl(dicAddress("Longitude"))
                    WriteLogEntry("Cache -> Adresse:" & vbCrLf & AddressToString(dicAddress), TraceEventType.Information)

                Else

                    'Über die Google-Maps-API anhand von PLZ und NKZ den Wetter-Standort ermitteln:

                    Dim strISOLandCode As String = Laenderkennung.NKZToISOCode(pstrNKZ, False)

                    ' The factory receives both NKZ and PLZ. The geocoder receives the PLZ and the
                    ' ISO code converted from NKZ, with its first three arguments empty.
                    Dim geocoder As Global.Geocoding.IGeocoder = _GeocoderFactory.CreateGeocoder(pstrNKZ, pstrPLZ)
                    Dim addresses As IEnumerable(Of Global.Geocoding.Address) = Await geocoder.GeocodeAsync("", "", "", pstrPLZ, strISOLandCode)
                    ' Only the first result counts. When there is none, a warning is logged and
                    ' nothing is cached, so the next call asks the geocoder again.
                    Dim firstAddress As Global.Geocoding.Address = addresses.FirstOrDefault()
                    If IsNothing(firstAddress) = True Then
                        Dim strErrorMessage As String = "Wetter-Standort nicht gefunden. Möglicherweise handelt es sich bei der PLZ um ein Postfach oder die PLZ passt nicht zum NKZ." & vbCrLf & _
                                                        "PLZ: " & pstrPLZ & vbCrLf & _
                                                        "NKZ: " & pstrNKZ
                        WriteLogEntry(strErrorMessage, TraceEventType.Warning)
                        Return New List(Of WeatherInfo)
                    End If

                    dblLatitude = firstAddress.Coordinates.Latitude
                    dblLongitude = firstAddress.Coordinates.Longitude

                    'Adresse in den Cache speichern:

                    dicAddress = New Dictionary(Of String, Object)
                    dicAddress("PLZ") = pstrPLZ
                    dicAddress("NKZ") = pstrNKZ
                    dicAddress("FormattedAddress") = firstAddress.FormattedAddress
                    dicAddress("Latitude") = dblLatitude
                    dicAddress("Longitude") = dblLongitude
                    ' Local time, stored without an offset by SaveAddressToCache.
                    dicAddress("Timestamp") = Date.Now

                    WriteLogEntry("Google Maps Geocoding API -> Adresse:" & vbCrLf & AddressToString(dicAddress), TraceEventType.Information)

                    ' Saving happens after logging; if it throws, the call ends in the Catch and
                    ' returns an empty list even though coordinates were found.
                    SaveAddressToCache(dicAddress)

                End If

                'Anhand der dblLatitude und der dblLongitude über die Weather-API das Wetter am Standort ermitteln:

                Dim weatherForecastResult As WeatherForecastResult = Await _WeatherForecastProvider.GetWeatherForecastAsync(dblLatitude, dblLongitude)

                ' A Nothing result, or one without WeatherInfos, falls through to the empty list.
                ' An ErrorMessage is only logged and does not stop WeatherInfos from being
                ' returned.
                If IsNothing(weatherForecastResult) = False Then

                    If String.IsNullOrEmpty(weatherForecastResult.ErrorMessage) = False Then
                        WriteLogEntry(weatherForecastResult.ErrorMessage, TraceEventType.Error)
                    End If

                    If IsNothing(weatherForecastResult.InfoMessages) = False Then
                        weatherForecastResult.InfoMessages.ForEach(Sub(info) WriteLogEntry(info, TraceEventType.Information))
                    End If

                    If IsNothing(weatherForecastResult.WeatherInfos) = False Then
                        Return weatherForecastResult.WeatherInfos
                    End If
                End If

            Catch ex As Exception
                ' Exceptions from the cache, the geocoder or the provider all end here as one
                ' error entry.
                WriteLogEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error)
            End Try

            Return New List(Of WeatherInfo)

        End Function

    End Class

End Namespace
