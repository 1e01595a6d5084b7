' Fetches a multi-day forecast as XML from the MSN weather service for a latitude/longitude pair
' and maps each forecast node into a WeatherInfo. GetWeatherForecastAsync builds the request from
' the coordinates and from a culture derived from the stored country identifier. It then downloads
' and checks the XML, reads the forecast attributes with fallback defaults, drops past days and
' sorts by date. Last, it attaches icon bytes through LoadWeatherIconData, which reads PNG
' resources from the folder given to the constructor. Errors are not thrown to the caller: they
' end up in the result's ErrorMessage, followed by the request URL once it has been built.
Option Infer On

Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading.Tasks
Imports System.Windows
Imports System.Xml

Namespace Common.VB.Classes.WeatherForecast
    ''' <summary>
    ''' Implementierung eines Wetter-Forecast Providers basierend auf http://weather.service.msn.com/data.aspx
    ''' </summary>
    Public Class MsnWeatherForecastProvider
        Implements IWeatherForecastProvider

        ''' <summary>
        ''' Used only to derive the culture parameter of the request URL via
        ''' Laenderkennung.NKZToISOCode.
        ''' </summary>
        Private ReadOnly _NKZ As String
        ''' <summary>
        ''' Folder inside the application's resources that holds one PNG per icon id, including the
        ''' fallback "na".
        ''' </summary>
        Private ReadOnly _WeatherIconsFolderPath As String

        ''' <summary>
        ''' Anzahl der Tage, für welchen die Vorhersage erstellt wird
        ''' </summary>
        Public ReadOnly Property ForecastDaysCount As Integer Implements IWeatherForecastProvider.ForecastDaysCount
            Get
                ' Fixed value; the list returned by GetWeatherForecastAsync is not cut to this
                ' count, so it holds however many current or future days the service sends.
                Return 5
            End Get
        End Property


        Public Sub New(pstrNKZ As String, pstrWeatherIconsFolderPath As String)
            _NKZ = pstrNKZ
            _WeatherIconsFolderPath = pstrWeatherIconsFolderPath
        End Sub


        ''' <summary>
        ''' Läd Icon-Daten
        ''' </summary>
        Private Function LoadWeatherIconData(pstrIconId As String) As Byte()
            Try
                Dim strIconUri = String.Format("pack://application:,,,/{0}/{1}.png", _WeatherIconsFolderPath, pstrIconId)
                Dim resInfo = System.Windows.Application.GetResourceStream(New Uri(strIconUri))
                ' Both the resource stream and the buffer are disposed when the block ends, even
                ' on the early Return.
                Using resStream = resInfo.Stream, ms As New MemoryStream()
                    resStream.CopyTo(ms)
                    Return ms.ToArray()
                End Using
            Catch ex As Exception
                ' Any failure, such as a missing resource, returns Nothing, and the caller treats
                ' that the same as empty data.
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Holt die Wetter-Vorhersage
        ''' </summary>
        ''' <param name="pdblLat">Breitengrad</param>
        ''' <param name="pdblLng">Längengrad</param>
        ''' <returns>Wetter-Vorhersage</returns>
        Public Async Function GetWeatherForecastAsync(ByVal pdblLat As Double, ByVal pdblLng As Double) As Task(Of WeatherForecastResult) _
                Implements IWeatherForecastProvider.GetWeatherForecastAsync

            ' Declared outside the Try so the Catch can append it to the error message; it stays
            ' empty if the failure happens before the URL is built.
            Dim strRequestUrl As String = ""

            ' The result is always returned non-null with initialized lists, so callers check
            ' ErrorMessage instead of catching exceptions.
            Dim retValue = New WeatherForecastResult With {
                .ErrorMessage = "",
                .InfoMessages = New List(Of String),
                .WeatherInfos = New List(Of WeatherInfo)
            }

            Try
                Using wClient = New WebClient() With {.Encoding = Encoding.UTF8}

                ' ToString uses the current culture, which may write a decimal comma; replacing it
                ' gives e.g. "48.137 11.575", with latitude and longitude separated by a space.
                Dim strGeo = String.Concat(pdblLat.ToString().Replace(",", "."), " ", pdblLng.ToString().Replace(",", "."))

                Dim strIsoCulture = Laenderkennung.NKZToISOCode(_NKZ, True)
                If (String.IsNullOrEmpty(strIsoCulture)) Then
                    strIsoCulture = "de-DE"
                End If

                strRequestUrl = String.Format("http://weather.service.msn.com/data.aspx?weadegreetype=c&weasearchstr={0}&culture={1}&src=outlook", strGeo, strIsoCulture)
                retValue.InfoMessages.Add("URL: " + strRequestUrl)

                ' The blocking download runs on a thread-pool thread so the awaiting caller is not
                ' blocked; network errors surface in the Catch below.
                Dim strXmlResult = Await Task.Run(Function() wClient.DownloadString(strRequestUrl))
                strXmlResult = If(strXmlResult, "")

                ' A reply that is not weatherdata XML is treated as an error text: a wrapped reply
                ' like "<string>text</string>" loses its tags and surrounding quotes and becomes
                ' the ErrorMessage.
                If (strXmlResult.StartsWith("<weatherdata") = False) Then
                    strXmlResult = strXmlResult.Replace("<string>", """")
                    strXmlResult = strXmlResult.Replace("</string>", """")
                    strXmlResult = strXmlResult.Trim(""""c)
                    retValue.ErrorMessage = "Response from weather.service.msn.com: " + strXmlResult + vbNewLine + "URL: " + strRequestUrl
                    Return retValue
                End If

                Dim xmlDoc As New XmlDocument
                xmlDoc.LoadXml(strXmlResult)
                ' Only the first weather element found below the root is used; further ones are
                ' ignored.
                Dim xmlNodeWeather = xmlDoc.DocumentElement.SelectSingleNode("descendant::weather")

                If (IsNothing(xmlNodeWeather)) Then
                    retValue.ErrorMessage = "XML-Knoten 'weather' nicht gefunden" + vbNewLine + "URL: " + strRequestUrl
                    Return retValue
                End If

                Dim xmlNodeListForecast As XmlNodeList = xmlNodeWeather.SelectNodes("descendant::forecast")
                If (xmlNodeListForecast.Count = 0) Then
                    retValue.ErrorMessage = "XML-Knoten 'forecast' nicht gefunden" + vbNewLine + "URL: " + strRequestUrl
                    Return retValue
                End If


                Dim lstWeatherInfos = New List(Of WeatherInfo)
                For Each node As XmlNode In xmlNodeListForecast
                    ' Stays -1 when the attribute is missing or not an integer, so the range check
                    ' below yields an empty icon id.
                    Dim nCodeDay As Integer = -1
                    If (Not node.Attributes("skycodeday") Is Nothing) Then
                        Dim nCode = 0
                        If Integer.TryParse(node.Attributes("skycodeday").InnerText, nCode) Then
                            nCodeDay = nCode
                        End If
                    End If

                    Dim strCodeDay = ""
                    ' Codes 0 to 47 become two-digit ids matching the resource names, e.g. 5
                    ' becomes "05"; other codes give an empty id, and that lookup is expected to
                    ' fail and use the fallback icon.
                    If ((nCodeDay >= 0) And (nCodeDay <= 47)) Then
                        strCodeDay = nCodeDay.ToString("00")
                    End If

                    ' A missing or unparsable date leaves 1 Jan 2000, so the filter below removes
                    ' that entry as a past day.
                    Dim dtDate As Date = New Date(2000, 1, 1)
                    If (Not node.Attributes("date") Is Nothing) Then
                        Dim dtParsedDate As Date
                        If (Date.TryParse(node.Attributes("date").InnerText, dtParsedDate)) Then
                            dtDate = dtParsedDate
                        End If
                    End If

                    Dim nLow As Integer = 0
                    If (Not node.Attributes("low") Is Nothing) Then
                        ' TryParse also sets 0 on failure, so bad values read as 0 degrees, like a
                        ' missing attribute.
                        Integer.TryParse(node.Attributes("low").InnerText, nLow)
                    End If

                    Dim nHigh As Integer = 0
                    If (Not node.Attributes("high") Is Nothing) Then
                        Integer.TryParse(node.Attributes("high").InnerText, nHigh)
                    End If

                    Dim strTxt As String = ""
                    If (Not node.Attributes("skytextday") Is Nothing) Then
                        strTxt = node.Attributes("skytextday").InnerText
                    End If

                    Dim nPrecip As Integer = 0
                    If (Not node.Attributes("precip") Is Nothing) Then
                        Integer.TryParse(node.Attributes("precip").InnerText, nPrecip)
                    End If

                    lstWeatherInfos.Add(New WeatherInfo With {
                        .DateOfDay = dtDate,
                        .IconId = strCodeDay,
                        .HighTemp = nHigh,
                        .LowTemp = nLow,
                        .WeatherText = strTxt,
                        .Precipitation = nPrecip
                        })
                Next


                ' Drops days before the local current date, including the default-dated entries
                ' above; today itself is kept.
                lstWeatherInfos.RemoveAll(Function(fc) fc.DateOfDay < Date.Today)

                ' Nach Datum sortieren
                lstWeatherInfos = lstWeatherInfos.OrderBy(Function(wi) wi.DateOfDay).ToList()

                ' Icons are loaded only for the remaining days. If even the "na" fallback fails,
                ' IconData is left as Nothing.
                For Each fc In lstWeatherInfos
                    Dim arrIconData = LoadWeatherIconData(fc.IconId)
                    If (IsNothing(arrIconData) OrElse arrIconData.Count = 0) Then

                        retValue.InfoMessages.Add(String.Format("Das Wetter-Icon mit der Id {0} konnte nicht geladen werden.", fc.IconId))

                        ' Fallback-Icon laden
                        arrIconData = LoadWeatherIconData("na")
                    End If
                    fc.IconData = arrIconData
                Next

                retValue.WeatherInfos = lstWeatherInfos

                Return retValue
                End Using

            Catch ex As Exception
                ' Catches everything from the download, XML parsing and mapping, so a partly built
                ' list is not returned, only the message and URL.
                retValue.ErrorMessage = ErrorHelper.GetErrMsg(ex, False) + vbNewLine + "URL: " + strRequestUrl

                Return retValue
            End Try

        End Function

    End Class

End Namespace
