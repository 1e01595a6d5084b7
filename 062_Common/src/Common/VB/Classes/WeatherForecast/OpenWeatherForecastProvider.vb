' Gets a daily forecast from the OpenWeatherMap client library for a latitude/longitude pair and
' maps each day into a WeatherInfo. The constructor fixes the number of days, the icon style and a
' two-letter language taken from the country identifier. GetWeatherForecastAsync first maps all
' days, shifting times by the city's UTC offset, and then loads each icon from the same client,
' one after another, with the "na" icon as fallback. All exceptions are caught and returned as the
' result's ErrorMessage.
Option Infer On

Imports System.Threading.Tasks

Imports Codex.OpenWeatherMap
Imports Codex.OpenWeatherMap.Contract.Consts
Imports Codex.OpenWeatherMap.Contract.DataClasses


Namespace Common.VB.Classes.WeatherForecast
    ''' <summary>
    ''' Implementierung eines Wetter-Forecast Providers basierend auf http://openweathermap.org
    ''' </summary>
    Public Class OpenWeatherForecastProvider
        Implements IWeatherForecastProvider

        ''' <summary>
        ''' Client
        ''' </summary>
        Private ReadOnly _OpenWeatherMapClient As OpenWeatherMapClient

        ''' <summary>
        ''' Passed to every icon request so all icons of one provider share the same look.
        ''' </summary>
        Private ReadOnly _WeatherIconStyle As WeatherIconStyle

        ''' <summary>
        ''' Anzahl der Tage, für welchen die Vorhersage erstellt wird
        ''' </summary>
        Public ReadOnly Property ForecastDaysCount As Integer Implements IWeatherForecastProvider.ForecastDaysCount

        Public Sub New(pstrNKZ As String, pintForecastDaysCount As Integer,
                       penuWeatherIconStyle As WeatherIconStyle)

            ' A read-only auto property can be set only here, so the day count is fixed for the
            ' provider's lifetime.
            ForecastDaysCount = pintForecastDaysCount
            _WeatherIconStyle = penuWeatherIconStyle

            ' language "de-DE" -> "de"
            Dim strLang = Laenderkennung.NKZToISOCode(pstrNKZ, True)
            ' An unknown country identifier falls back to German; a code without a hyphen, e.g.
            ' "en", is used unchanged.
            If (String.IsNullOrEmpty(strLang)) Then
                strLang = "de"

            ElseIf (strLang.Contains("-")) Then
                strLang = strLang.Substring(0, strLang.IndexOf("-"))

            End If

            ' Language and metric units are set once on the client and apply to every forecast
            ' request of this provider.
            _OpenWeatherMapClient = New OpenWeatherMapClient("YOUR_OPENWEATHERMAP_API_KEY", strLang, "metric")
        End Sub


        ''' <summary>
        ''' Mapped das Vorhersage-Ergebnis
        ''' </summary>
        ''' <param name="pintUtcTimeOffsetSec">Zeitverschiebung zur UTC-Zeit in Sekunden</param>
        Private Sub MapForecastToWeatherInfo(pForecast As IDayForecast, pWeatherInfo As WeatherInfo,
                                             pintUtcTimeOffsetSec As Integer)
            ' The only caller already skips null entries; these checks guard against direct
            ' misuse, and the exception would end in GetWeatherForecastAsync's Catch.
            If (IsNothing(pForecast)) Then
                Throw New ArgumentNullException("pForecast")
            End If

            If (IsNothing(pWeatherInfo)) Then
                Throw New ArgumentNullException("pWeatherInfo")
            End If

            ' Only the calendar date of Dt is kept, with no time part.
            Dim dtDateOfDay = pForecast.Dt.Date
            Dim dtSunrise = pForecast.Sunrise.AddSeconds(pintUtcTimeOffsetSec)
            Dim dtSunset = pForecast.Sunset.AddSeconds(pintUtcTimeOffsetSec)
            ' A missing Temp object gives 0; otherwise values are rounded away from zero, e.g. 2.5
            ' becomes 3 and -2.5 becomes -3.
            Dim nLowTemp = If(IsNothing(pForecast.Temp), 0, CInt(Math.Round(pForecast.Temp.Min, MidpointRounding.AwayFromZero)))
            Dim nHighTemp = If(IsNothing(pForecast.Temp), 0, CInt(Math.Round(pForecast.Temp.Max, MidpointRounding.AwayFromZero)))
            ' Pop is scaled by 100, e.g. 0.4 becomes 40; CInt rounds halves to even, so 12.5
            ' becomes 12.
            Dim nIntPrecip = CInt(pForecast.Pop * 100)

            ' Only the first weather entry is used; a null or empty list gives an empty text.
            Dim strWeatherText = If(pForecast.Weather?.FirstOrDefault()?.Description, "")

            ' An empty id is passed to the icon loader as is, which then usually falls back to
            ' "na".
            Dim strWeatherIcon = If(pForecast.Weather?.FirstOrDefault()?.Icon, "")

            With pWeatherInfo
                .DateOfDay = dtDateOfDay
                .IconId = strWeatherIcon
                .HighTemp = nHighTemp
                .LowTemp = nLowTemp
                .WeatherText = strWeatherText
                .Precipitation = nIntPrecip
            End With
        End Sub


        ''' <summary>
        ''' Läd das Icon als Bytes
        ''' </summary>
        Private Async Function LoadWeatherIconDataAsync(pstrIconId As String) As Task(Of Byte())
            Try
                ' Any client error returns Nothing, so one failing icon does not stop the whole
                ' forecast.
                Return Await _OpenWeatherMapClient.GetWeatherIconDataAsync(pstrIconId, False, _WeatherIconStyle)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Holt die Wetter-Vorhersage
        ''' </summary>
        ''' <param name="pdblLat">Breitengrad</param>
        ''' <param name="pdblLng">Längengrad</param>
        ''' <returns>Wetter-Vorhersage</returns>
        Public Async Function GetWeatherForecastAsync(ByVal pdblLat As Double, ByVal pdblLng As Double) As _
                Task(Of WeatherForecastResult) Implements IWeatherForecastProvider.GetWeatherForecastAsync


            Dim retValue = New WeatherForecastResult With {
                .ErrorMessage = "",
                .InfoMessages = New List(Of String),
                .WeatherInfos = New List(Of WeatherInfo)
            }


            Try
                ' Requests exactly ForecastDaysCount days from the client.
                Dim forecastResponse = Await _OpenWeatherMapClient.GetDailyForecastAsync(pdblLat, pdblLng,
                                                                                   ForecastDaysCount)
                ' Die Zeitverschiebung zur UTC-Zeit in Sekunden ist ein Bestandteil der Antwort
                If Not IsNothing(forecastResponse?.List) Then

                    ' A missing city or timezone gives an offset of 0, so the shifted times stay
                    ' in UTC.
                    Dim nUtcTimeOffsetSec As Integer = If(forecastResponse.City?.Timezone, 0)

                    For Each forecast In forecastResponse.List
                        ' Null entries are skipped, so the result can hold fewer days than
                        ' requested.
                        If (IsNothing(forecast)) Then
                            Continue For
                        End If
                        Dim wi = New WeatherInfo
                        MapForecastToWeatherInfo(forecast, wi, nUtcTimeOffsetSec)
                        retValue.WeatherInfos.Add(wi)
                    Next


                    ' Icons are fetched only after all days are mapped, one request at a time; if
                    ' the "na" fallback also fails, IconData stays Nothing.
                    For Each wi In retValue.WeatherInfos

                        ' ------ Icon-Daten nachladen ----------

                        Dim arrIconData = Await LoadWeatherIconDataAsync(wi.IconId)

                        If (IsNothing(arrIconData) OrElse arrIconData.Count = 0) Then

                            retValue.InfoMessages.Add(String.Format("Das Wetter-Icon mit der Id {0} konnte nicht geladen werden.", wi.IconId))

                            ' Fallback-Icon laden
                            arrIconData = Await LoadWeatherIconDataAsync("na")
                        End If

                        wi.IconData = arrIconData

                    Next
                End If


                ' A response without a list returns empty WeatherInfos and an empty ErrorMessage,
                ' so this case looks like a successful forecast with no days.
                Return retValue
            Catch ex As Exception
                ' Unlike the XML-based provider, no request URL is appended, since the client
                ' builds the request itself.
                retValue.ErrorMessage = ErrorHelper.GetErrMsg(ex, False)

                Return retValue
            End Try

        End Function

    End Class

End Namespace
