' Fetches a forecast for a coordinate pair from the MSN weather service and turns each forecast
' XML element into a WeatherInfo. Past days are dropped, the rest are sorted by date, and each is
' given icon bytes loaded from the application's resources. Every outcome comes back as a
' WeatherForecastResult. Problems are reported through its ErrorMessage and InfoMessages rather
' than thrown.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Windows
Imports System.Windows.Resources
Imports System.Xml

Namespace Common.VB.Classes.WeatherForecast
    Public Class MsnWeatherForecastProvider
        Implements IWeatherForecastProvider
        ''' <summary>
        ''' Passed to Laenderkennung.NKZToISOCode to choose the culture sent with each request.
        ''' </summary>
        Private ReadOnly _NKZ As String
        ''' <summary>
        ''' Folder inside the application's resources; icons are looked up there as the icon id with
        ''' a .png extension.
        ''' </summary>
        Private ReadOnly _WeatherIconsFolderPath As String

        Public ReadOnly Property ForecastDaysCount() As Integer Implements IWeatherForecastProvider.ForecastDaysCount
            Get
                Return 5
            End Get
        End Property

        Public Sub New(pstrNKZ As String, pstrWeatherIconsFolderPath As String)
            Me._NKZ = pstrNKZ
            Me._WeatherIconsFolderPath = pstrWeatherIconsFolderPath
        End Sub

        ''' <summary>
        ''' Builds a pack URI to an application resource and copies its stream into a byte array;
        ''' any failure, such as a missing resource, yields Nothing instead of an exception.
        ''' </summary>
        Private Function LoadWeatherIconData(pstrIconId As String) As Byte()
            Try
                Dim _resStrInfo As StreamResourceInfo = Application.GetResourceStream(
                    New Uri(String.Format("pack://application:,,,/{0}/{1}.png", _WeatherIconsFolderPath, pstrIconId)))
                '"pack://application:,,,/[ASSEMBLY NAME];component/[PATH TO RESOURCES]",
                '(ASSEMBLY NAME) + ";component" + (PATH TO RESOURCES) + (RESOURCE NAME)

                Using _resStream = _resStrInfo.Stream, _MS As New MemoryStream()
                    _resStream.CopyTo(_MS)
                    Return _MS.ToArray()
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Async Function GetWeatherForecastAsync(pdblLat As Double, pdblLng As Double) As Task(Of WeatherForecastResult) Implements IWeatherForecastProvider.GetWeatherForecastAsync
            ' This one object is returned on every path, so the URL and icon messages gathered
            ' before a failure travel with the error.
            Dim _resultErrMsg As New WeatherForecastResult With {.ErrorMessage = "",
                                                                 .InfoMessages = New List(Of String),
                                                                 .WeatherInfos = New List(Of WeatherInfo)}
            Dim _url As String = ""

            Try
                Dim _lstWeatherInfos As New List(Of WeatherInfo)
                ' Double.ToString follows the current culture, so decimal commas are turned into
                ' points: under a German culture 48,137 and 11,575 become "48.137 11.575".
                Dim _strCoordinates As String = String.Concat(pdblLat.ToString().Replace(",", "."), " ", pdblLng.ToString().Replace(",", "."))

                Dim _culture As String = Laenderkennung.NKZToISOCode(Me._NKZ, True)
                ' When the code yields no culture, de-DE is requested.
                If String.IsNullOrEmpty(_culture) Then _culture = "de-DE"

                ' The coordinates go in as the search string and temperatures are requested in
                ' Celsius.
                _url = String.Format("http://weather.service.msn.com/data.aspx?weadegreetype=c&weasearchstr={0}&culture={1}&src=outlook",
                                     _strCoordinates, _culture)

                _resultErrMsg.InfoMessages.Add("URL: " & _url)

                Using _WebClient As New WebClient()
                    _WebClient.Encoding = Encoding.UTF8
                    ' Task.Run moves the blocking download off the calling thread; the Using block
                    ' encloses the Await, so the client is disposed only after the download
                    ' finishes.
                    Dim response As String = Await Task.Run(Function() _WebClient.DownloadString(_url))
                    response = If(response, "")
                    ' Any body not starting with the weatherdata element is treated as the
                    ' service's error text: "<string>abc</string>" becomes "abc" after the tags
                    ' are replaced by quotes and the quotes are trimmed.
                    If Not response.StartsWith("<weatherdata") Then
                        'Fehlermeldung vom Weather-Service
                        response = response.Replace("<string>", """")
                        response = response.Replace("</string>", """")
                        response = response.Trim(""""c)
                        _resultErrMsg.ErrorMessage = "Response from weather.service.msn.com: " & response & vbNewLine & "URL: " & _url
                        Return _resultErrMsg
                    End If

                    Dim _XmlDoc As New XmlDocument()
                    ' With no resolver, nothing referenced from the document is fetched while
                    ' parsing.
                    _XmlDoc.XmlResolver = Nothing
                    _XmlDoc.LoadXml(response)
                    ' The first weather element anywhere below the root is used; forecasts are
                    ' then taken only from inside it.
                    Dim _xmlNodeWeather As XmlNode = (_XmlDoc.DocumentElement.SelectSingleNode("descendant::weather"))
                    If (IsNothing(_xmlNodeWeather)) Then
                        _resultErrMsg.ErrorMessage = "XML-Knoten 'weather' nicht gefunden" & vbNewLine & "URL: " & _url
                        Return _resultErrMsg
                    End If

                    Dim _forecastsNL As XmlNodeList = (_xmlNodeWeather.SelectNodes("descendant::forecast"))
                    If (_forecastsNL.Count = 0) Then
                        _resultErrMsg.ErrorMessage = "XML-Knoten 'forecast' nicht gefunden" & vbNewLine & "URL: " & _url
                        Return _resultErrMsg
                    End If

                    For Each _xmlNode As XmlNode In _forecastsNL
                        ' -1 marks a missing or unparseable sky code.
                        Dim skyCodeId As Integer = -1
                        If _xmlNode.Attributes("skycodeday") IsNot Nothing Then
                            Dim tryCodeId As Integer = 0
                            If Integer.TryParse(_xmlNode.Attributes("skycodeday").InnerText, tryCodeId) Then
                                skyCodeId = tryCodeId
                            End If
                        End If
                        Dim iconId As String = ""
                        ' Only codes 0 to 47 yield an icon id, as two digits: 7 becomes "07". Any
                        ' other value leaves the id empty, so the icon lookup fails and falls back
                        ' to "na".
                        If skyCodeId >= 0 And skyCodeId <= 47 Then
                            iconId = skyCodeId.ToString("00")
                        End If

                        ' A missing or unparseable date becomes 1 January 2000. The later removal
                        ' of days before today therefore drops such entries.
                        Dim dateOfDay As New Date(2000, 1, 1)
                        Dim tryDate As Date
                        If _xmlNode.Attributes("date") IsNot Nothing AndAlso Date.TryParse(_xmlNode.Attributes("date").InnerText, tryDate) Then
                            dateOfDay = tryDate
                        End If

                        ' Integer.TryParse sets the target to 0 on failure, so a bad low, high or
                        ' precip value reads as 0.
                        Dim lowTemp As Integer = 0
                        If _xmlNode.Attributes("low") IsNot Nothing Then
                            Integer.TryParse(_xmlNode.Attributes("low").InnerText, lowTemp)
                        End If

                        Dim highTemp As Integer = 0
                        If _xmlNode.Attributes("high") IsNot Nothing Then
                            Integer.TryParse(_xmlNode.Attributes("high").InnerText, highTemp)
                        End If

                        Dim weatherText As String = ""
                        If _xmlNode.Attributes("skytextday") IsNot Nothing Then
                            weatherText = _xmlNode.Attributes("skytextday").InnerText
                        End If

                        Dim precipitation As Integer = 0
                        If _xmlNode.Attributes("precip") IsNot Nothing Then
                            Integer.TryParse(_xmlNode.Attributes("precip").InnerText, precipitation)
                        End If

                        _lstWeatherInfos.Add(New WeatherInfo With {.DateOfDay = dateOfDay,
                                                                   .IconId = iconId,
                                                                   .HighTemp = highTemp,
                                                                   .LowTemp = lowTemp,
                                                                   .WeatherText = weatherText,
                                                                   .Precipitation = precipitation})
                    Next

                    '-----------------------------------
                    'nicht mehr benötigte Datensätze entfernen
                    '-----------------------------------
                    _lstWeatherInfos.RemoveAll(Function(fc) fc.DateOfDay < Date.Today())

                    '-----------------------------------
                    'Datensätze nach Datum sortieren
                    '-----------------------------------
                    _lstWeatherInfos = _lstWeatherInfos.OrderBy(Function(wi) wi.DateOfDay).ToList

                    '-----------------------------------
                    'zugehörige Icons laden
                    '-----------------------------------
                    For Each wi As WeatherInfo In _lstWeatherInfos
                        ' Icons are loaded only after filtering and sorting, so removed days cost
                        ' no lookups.
                        Dim bIconData As Byte() = Me.LoadWeatherIconData(wi.IconId)
                        If (IsNothing(bIconData) OrElse bIconData.Count() = 0) Then
                            _resultErrMsg.InfoMessages.Add(String.Format("Das Wetter-Icon mit der Id {0} konnte nicht geladen werden.", wi.IconId))
                            ' The "na" icon can fail to load as well, in which case IconData is
                            ' Nothing.
                            bIconData = Me.LoadWeatherIconData("na")
                        End If
                        wi.IconData = bIconData
                    Next

                    _resultErrMsg.WeatherInfos = _lstWeatherInfos
                    Return _resultErrMsg
                End Using
            Catch ex As Exception
                ' If the failure happens before the URL is built, the URL part of the message is
                ' empty.
                _resultErrMsg.ErrorMessage = ErrorHelper.GetErrMsg(ex, False) & vbNewLine & "URL: " & _url
                Return _resultErrMsg
            End Try
        End Function
    End Class
End Namespace
