' Turns a PLZ and NKZ pair into coordinates and passes them to an injected forecast provider,
' returning its WeatherInfo list or an empty one. Coordinates come first from an XML cache file in
' a temp folder. On a miss, the Google geocoding service is queried, the first result in an
' accepted country is kept, and that result is appended to the cache. Shared state is limited to
' lazily built paths, and a static constructor removes a leftover protocol file before first use.
' Errors inside GetWeatherForecastAsync are logged and turned into an empty list.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Threading.Tasks
Imports Geocoding
Imports Geocoding.Google
Imports System.Xml.Linq
Imports System.Xml

Namespace Common.VB.Classes.WeatherForecast

    Public Class WeatherForecastService

        ''' <summary>
        ''' Set once in the constructor and checked there for Nothing, so ForecastDaysCount and the
        ''' forecast call use it without further checks.
        ''' </summary>
        Private ReadOnly _WeatherForecastProvider As IWeatherForecastProvider


        ''' <summary>
        ''' Runs once per process, before any instance or shared member is used, which also makes it
        ''' the first reader of TempPath.
        ''' </summary>
        Shared Sub New()

            ' Temp-File löschen von vorheriger Ausführung
            Dim strTempFile As String = WeatherForecastService.TempPath & "\Wetter_Protokoll.txt"

            ' Deleting only when the file exists avoids an exception on a first run, when the
            ' folder may not exist yet.
            If File.Exists(strTempFile) Then
                File.Delete(strTempFile)
            End If

        End Sub


        Public Sub New(pWeatherForecastProvider As IWeatherForecastProvider)

            If pWeatherForecastProvider Is Nothing Then
                Throw New ArgumentNullException("pWeatherForecastProvider")
            End If

            _WeatherForecastProvider = pWeatherForecastProvider

        End Sub


        ''' <summary>
        ''' Passed straight through from the provider; the service adds no days of its own.
        ''' </summary>
        Public ReadOnly Property ForecastDaysCount As Integer
            Get
                Return _WeatherForecastProvider.ForecastDaysCount
            End Get
        End Property


        ''' <summary>
        ''' An empty string means the path has not been built yet; the getter builds it on first
        ''' read as TempPath plus "\Geocoding.xml".
        ''' </summary>
        Private Shared _CacheFilePath As String = ""

        Private Shared ReadOnly Property CacheFilePath As String
            Get
                If String.IsNullOrEmpty(_CacheFilePath) Then
                    _CacheFilePath = WeatherForecastService.TempPath & "\Geocoding.xml"
                End If

                Return _CacheFilePath
            End Get
        End Property


        Private Shared _TempPath As String = ""

        ''' <summary>
        ''' Shared folder for the cache file and the protocol file; the getter only builds the path,
        ''' and SaveAddressToCache creates the folder when it is missing.
        ''' </summary>
        Public Shared ReadOnly Property TempPath As String
            Get
                If String.IsNullOrEmpty(_TempPath) Then
                    ' GetTempPath ends with a backslash, so it is trimmed first to avoid a doubled
                    ' separator, e.g. "C:\Temp\" becomes "C:\Temp\Calvario Wetter".
                    _TempPath = IO.Path.GetTempPath().TrimEnd("\"c) & "\Calvario Wetter"
                End If

                Return _TempPath
            End Get
        End Property


        Private Shared Sub WriteLogEntry(pstrMessage As String, penuSeverity As TraceEventType)
            ' A Static local keeps the type name between calls, so the name is computed only once
            ' and every entry is tagged with it as the module path.
            Static mstrModulePath As String = ""

            If String.IsNullOrEmpty(mstrModulePath) Then
                mstrModulePath = GetType(WeatherForecastService).FullName
            End If

            Classes.Logging.Logger.WriteEntry(pstrMessage, penuSeverity, mstrModulePath)

        End Sub


        ''' <summary>
        ''' A missing PLZ or NKZ is logged and gives an empty list before any cache or network
        ''' access; every other failure also ends in an empty list, so callers always receive a
        ''' list.
        ''' </summary>
        Public Async Function GetWeatherForecastAsync(pstrPLZ As String, pstrNKZ As String) As Task(Of List(Of WeatherInfo))

            Try
                If String.IsNullOrEmpty(pstrPLZ) Then
                    WeatherForecastService.WriteLogEntry("Keine PLZ angegeben!", TraceEventType.Error)
                    Return New List(Of WeatherInfo)
                End If

                If String.IsNullOrEmpty(pstrNKZ) Then
                    WeatherForecastService.WriteLogEntry("Kein NKZ angegeben!", TraceEventType.Error)
                    Return New List(Of WeatherInfo)
                End If

                ' Adressen-Cache von vorhergehender Abfrage prüfen
                Dim dblLatitude As Double = 0
                Dim dblLongitude As Double = 0

                ' A cache hit skips geocoding entirely; Timestamp is stored and logged but never
                ' compared, so a cached entry is reused however old it is.
                Dim dicAddress As Dictionary(Of String, Object) = WeatherForecastService.LoadAddressFromCache(pstrPLZ, pstrNKZ)

                If Not IsNothing(dicAddress) Then
                    ' The values are stored as Object, so CDbl unboxes them; from the cache they
                    ' are already Doubles parsed with XmlConvert.
                    dblLatitude = CDbl(dicAddress("Latitude"))
                    dblLongitude = CDbl(dicAddress("Longitude"))

                    WeatherForecastService.WriteLogEntry("Cache -> Adresse:" & vbNewLine & WeatherForecastService.AddressToString(dicAddress), TraceEventType.Information)
                Else
                    ' Koordinaten für PLZ und NKZ ermittlen (mit Google Maps Geocoding API)
                    Dim strLanguageCode As String = Laenderkennung.NKZToISOCode(pstrNKZ, True)

                    Dim geocoder As New GoogleGeocoder() With {
                            .ApiKey = "YOUR_GOOGLE_API_KEY",
                            .Language = strLanguageCode
                    }

                    ' The same NKZ gives two different codes: the True call feeds the geocoder
                    ' language, and this one feeds the country filter.
                    Dim strCountryCode As String = Laenderkennung.NKZToISOCode(pstrNKZ, False)

                    ' Component filters restrict Google results to the given country and postal
                    ' code; GeocodeAsync additionally passes PLZ and country as the postal-code
                    ' and country address parts.
                    geocoder.ComponentFilters = New List(Of GoogleComponentFilter)
                    geocoder.ComponentFilters.Add(New GoogleComponentFilter("country", strCountryCode))
                    geocoder.ComponentFilters.Add(New GoogleComponentFilter("postal_code", pstrPLZ))

                    Dim colAdresses As IEnumerable(Of Address) = Await CType(geocoder, IGeocoder).GeocodeAsync("", "", "", pstrPLZ, strCountryCode)

                    ' Adressen filtern, sodass nur Adressen in Frage kommen, welche in den NKZ-Ländern liegen
                    Dim lstAddresses As List(Of GoogleAddress) = colAdresses.OfType(Of GoogleAddress).ToList()

                    ' Only results whose country short name is one of these nine codes qualify,
                    ' and the first one in result order wins; for example, results for US then DE
                    ' pick the DE address.
                    Dim asCountryCodes() As String = {"AT", "LI", "LU", "CH", "BE", "FR", "DE", "DK", "IT"}
                    Dim adr As GoogleAddress = lstAddresses.FirstOrDefault(Function(pAddress) asCountryCodes.Contains(pAddress(GoogleAddressType.Country).ShortName))

                    ' Returning here writes nothing to the cache, so the next call with the same
                    ' pair geocodes again.
                    If IsNothing(adr) Then
                        ' Betrifft fast immer Postfächer oder falsche Kombinationen NKZ <-> PLZ
                        WeatherForecastService.WriteLogEntry("Wetter-Standort nicht gefunden. Möglicherweise handelt es sich bei der PLZ um ein Postfach oder die PLZ passt nicht zum NKZ." & vbNewLine &
                                                             "PLZ: " & pstrPLZ & vbNewLine &
                                                             "NKZ: " & pstrNKZ, TraceEventType.Warning)
                        Return New List(Of WeatherInfo)
                    Else
                        dblLatitude = adr.Coordinates.Latitude
                        dblLongitude = adr.Coordinates.Longitude
                    End If

                    ' In Cache speichern
                    dicAddress = New Dictionary(Of String, Object)()
                    dicAddress("PLZ") = pstrPLZ
                    dicAddress("NKZ") = pstrNKZ
                    dicAddress("FormattedAddress") = adr.FormattedAddress
                    dicAddress("Latitude") = dblLatitude
                    dicAddress("Longitude") = dblLongitude
                    dicAddress("Timestamp") = Date.Now

                    WeatherForecastService.WriteLogEntry("Google Maps Geocoding API -> Adresse:" & vbNewLine & WeatherForecastService.AddressToString(dicAddress), TraceEventType.Information)
                    WeatherForecastService.SaveAddressToCache(dicAddress)
                End If

                ' Wetter ermittlen
                Dim wfr As WeatherForecastResult = Await _WeatherForecastProvider.GetWeatherForecastAsync(dblLatitude, dblLongitude)

                ' An error message is logged but does not stop the call; any WeatherInfos the
                ' provider still returned are passed on.
                If Not IsNothing(wfr) Then
                    If Not String.IsNullOrEmpty(wfr.ErrorMessage) Then
                        WeatherForecastService.WriteLogEntry(wfr.ErrorMessage, TraceEventType.Error)
                    End If

                    If Not IsNothing(wfr.InfoMessages) Then
                        wfr.InfoMessages.ForEach(Sub(info) WeatherForecastService.WriteLogEntry(info, TraceEventType.Information))
                    End If

                    If Not IsNothing(wfr.WeatherInfos) Then
                        Return wfr.WeatherInfos
                    End If
                End If

                ' Reached when the provider returns Nothing or a result without a WeatherInfos
                ' list.
                Return New List(Of WeatherInfo)()

            Catch ex As Exception
                ' Also catches network errors from geocoding and XML or parse errors from the
                ' cache file, so none of these reach the caller.
                WeatherForecastService.WriteLogEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error)
                Return New List(Of WeatherInfo)

            End Try

        End Function


        ''' <summary>
        ''' Numbers and the date go through XmlConvert, so the log shows culture-invariant text, for
        ''' example 47.5 rather than 47,5 under a German culture.
        ''' </summary>
        Private Shared Function AddressToString(pdicAddress As Dictionary(Of String, Object)) As String
            Dim strTempAdr As String = ""

            strTempAdr = strTempAdr & "PLZ: " & pdicAddress("PLZ").ToString & vbNewLine
            strTempAdr = strTempAdr & "NKZ: " & pdicAddress("NKZ").ToString & vbNewLine
            strTempAdr = strTempAdr & "FormattedAddress: " & pdicAddress("FormattedAddress").ToString & vbNewLine
            strTempAdr = strTempAdr & "Latitude: " & XmlConvert.ToString(CDbl(pdicAddress("Latitude"))) & vbNewLine
            strTempAdr = strTempAdr & "Longitude: " & XmlConvert.ToString(CDbl(pdicAddress("Longitude"))) & vbNewLine
            strTempAdr = strTempAdr & "Timestamp: " & XmlConvert.ToString(CDate(pdicAddress("Timestamp")), XmlDateTimeSerializationMode.Unspecified) & vbNewLine

            Return strTempAdr

        End Function


        ''' <summary>
        ''' PLZ and NKZ are compared case-insensitively and the first matching Address element wins;
        ''' Nothing is returned when the file or a match is absent. Each Address element needs all
        ''' six child elements, or reading it throws.
        ''' </summary>
        Private Shared Function LoadAddressFromCache(pstrPLZ As String, pstrNKZ As String) As Dictionary(Of String, Object)
            Dim dicAddress As Dictionary(Of String, Object) = Nothing

            If File.Exists(WeatherForecastService.CacheFilePath) Then
                Dim eleAddress As XElement = XDocument.Load(WeatherForecastService.CacheFilePath).Root.Elements("Address").FirstOrDefault(
                    Function(e) String.Equals(e.Element("PLZ").Value, pstrPLZ, StringComparison.InvariantCultureIgnoreCase) AndAlso
                                String.Equals(e.Element("NKZ").Value, pstrNKZ, StringComparison.InvariantCultureIgnoreCase))

                If Not IsNothing(eleAddress) Then
                    dicAddress = New Dictionary(Of String, Object)

                    dicAddress("PLZ") = eleAddress.Element("PLZ").Value
                    dicAddress("NKZ") = eleAddress.Element("NKZ").Value
                    dicAddress("FormattedAddress") = eleAddress.Element("FormattedAddress").Value
                    dicAddress("Latitude") = XmlConvert.ToDouble(eleAddress.Element("Latitude").Value)
                    dicAddress("Longitude") = XmlConvert.ToDouble(eleAddress.Element("Longitude").Value)
                    ' Unspecified matches the mode used when writing, so the stored clock time
                    ' comes back without any time-zone conversion.
                    dicAddress("Timestamp") = XmlConvert.ToDateTime(eleAddress.Element("Timestamp").Value, XmlDateTimeSerializationMode.Unspecified)
                End If
            End If

            Return dicAddress

        End Function


        ''' <summary>
        ''' Called only after a cache miss, so each new pair adds one Address element; the whole
        ''' file is loaded and rewritten on every save.
        ''' </summary>
        Private Shared Sub SaveAddressToCache(pdicAddress As Dictionary(Of String, Object))
            Dim xdeGeocoding As XDocument

            If Not File.Exists(WeatherForecastService.CacheFilePath) Then
                xdeGeocoding = New XDocument(New XElement("Geocoding"))

                ' The folder is only checked when the file is missing, because an existing cache
                ' file implies its folder exists.
                Dim strTargetDir As String = Path.GetDirectoryName(WeatherForecastService.CacheFilePath)

                If Not Directory.Exists(strTargetDir) Then
                    Directory.CreateDirectory(strTargetDir)
                End If
            Else
                xdeGeocoding = XDocument.Load(WeatherForecastService.CacheFilePath)
            End If

            Dim eleAddress As New XElement("Address")

            eleAddress.Add(New XElement("PLZ", pdicAddress("PLZ")))
            eleAddress.Add(New XElement("NKZ", pdicAddress("NKZ")))
            eleAddress.Add(New XElement("FormattedAddress", pdicAddress("FormattedAddress")))
            eleAddress.Add(New XElement("Latitude", XmlConvert.ToString(CDbl(pdicAddress("Latitude")))))
            eleAddress.Add(New XElement("Longitude", XmlConvert.ToString(CDbl(pdicAddress("Longitude")))))
            eleAddress.Add(New XElement("Timestamp", XmlConvert.ToString(CDate(pdicAddress("Timestamp")), XmlDateTimeSerializationMode.Unspecified)))

            xdeGeocoding.Root.Add(eleAddress)
            xdeGeocoding.Save(WeatherForecastService.CacheFilePath)

        End Sub

    End Class

End Namespace
