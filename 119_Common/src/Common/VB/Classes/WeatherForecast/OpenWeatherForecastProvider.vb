' Fetches a daily forecast for given coordinates from an OpenWeatherMap client and turns it into a
' WeatherForecastResult of per-day WeatherInfo entries with icon bytes. The constructor fixes the
' day count, the icon style and the code handed to the client, and every later call reads them.
' GetWeatherForecastAsync first maps each non-null day through MapForecastToWeatherInfo, then
' loads icons one by one via LoadWeatherIconDataAsync, falling back to the "na" icon. Exceptions
' inside the call end up in ErrorMessage instead of propagating, and missing icons only add info
' messages.
Imports System.Threading.Tasks
Imports Calvario.OpenWeatherMap

Namespace Common.VB.Classes.WeatherForecast
Public Class OpenWeatherForecastProvider

    Implements IWeatherForecastProvider


    Private ReadOnly _OpenWeatherMapClient As OpenWeatherMapClient
    Private ReadOnly _WeatherIconStyle As Contract.Consts.WeatherIconStyle

#Region "Public Properties"

    Private _ForecastDaysCount As Integer
    Public ReadOnly Property ForecastDaysCount As Integer Implements IWeatherForecastProvider.ForecastDaysCount
        Get
            Return _ForecastDaysCount
        End Get
    End Property

#End Region


#Region "Ctor"

    Public Sub New(pstrNKZ As String, pintForecastDaysCount As Integer, penuWeatherIconStyle As Contract.Consts.WeatherIconStyle)

        _ForecastDaysCount = pintForecastDaysCount
        _WeatherIconStyle = penuWeatherIconStyle

        ' A null or empty lookup falls back to "de", and only the part before the first hyphen is
        ' kept, e.g. "de-AT" becomes "de".
        Dim strISOCode As String = Laenderkennung.NKZToISOCode(pstrNKZ, True)
        If String.IsNullOrEmpty(strISOCode) Then
            strISOCode = "de"
        End If

        If strISOCode.Contains("-") Then
            strISOCode = strISOCode.Substring(0, strISOCode.IndexOf("-"))
        End If

        _OpenWeatherMapClient = New OpenWeatherMapClient("YOUR_OPENWEATHERMAP_API_KEY", strISOCode, "metric")
    End Sub

#End Region


#Region "Private Methods"

    Private Sub MapForecastToWeatherInfo(
                                          pForecast As Contract.DataClasses.IDayForecast,
                                          pWeatherInfo As WeatherInfo,
                                          pintUtcTimeOffsetSec As Integer)


        ' The caller already skips null days, so these checks only guard other callers.
        If pForecast Is Nothing Then
            Throw New ArgumentNullException("pForecast")
        End If

        If pWeatherInfo Is Nothing Then
            Throw New ArgumentNullException("pWeatherInfo")
        End If


        ' Only the date part of Dt is stored, without a time of day.
        Dim dateOfDay = pForecast.Dt.Date
        Dim dateSunrise = pForecast.Sunrise
        Dim dateSunset = pForecast.Sunset
        dateSunrise = dateSunrise.AddSeconds(pintUtcTimeOffsetSec)
        dateSunset = dateSunset.AddSeconds(pintUtcTimeOffsetSec)


        ' A missing Temp yields 0 for both values; otherwise halves round away from zero, e.g.
        ' 12.5 becomes 13 and -2.5 becomes -3.
        Dim lowTemp As Integer = If(IsNothing(pForecast.Temp), 0, Math.Round(pForecast.Temp.Min, MidpointRounding.AwayFromZero))
        Dim highTemp As Integer = If(IsNothing(pForecast.Temp), 0, Math.Round(pForecast.Temp.Max, MidpointRounding.AwayFromZero))

        ' Pop is scaled by 100 into a whole percentage, e.g. 0.4 becomes 40.
        Dim intPrecipitation As Integer = pForecast.Pop * 100

        ' Only the first weather entry is used; a missing list or entry leaves empty text and an
        ' empty icon id.
        Dim strWeather As String = pForecast.Weather?.FirstOrDefault?.Description
        If IsNothing(strWeather) Then
            strWeather = ""
        End If

        Dim strIconIdDay As String = pForecast.Weather?.FirstOrDefault?.Icon
        If IsNothing(strIconIdDay) Then
            strIconIdDay = ""
        End If

        pWeatherInfo.DateOfDay = dateOfDay
        pWeatherInfo.IconId = strIconIdDay
        pWeatherInfo.HighTemp = highTemp
        pWeatherInfo.LowTemp = lowTemp
        pWeatherInfo.WeatherText = strWeather
        pWeatherInfo.Precipitation = intPrecipitation
    End Sub

    ''' <summary>
    ''' Any exception is swallowed and the function then ends without a Return, so it yields
    ''' Nothing, which the caller treats like empty data.
    ''' </summary>
    Private Async Function LoadWeatherIconDataAsync(pstrIconId As String) As Task(Of Byte())
        Try
            Dim bytes = Await _OpenWeatherMapClient.GetWeatherIconDataAsync(pstrIconId, False, _WeatherIconStyle)
            Return bytes

        Catch ex As Exception
            'kein Throw nötig
        End Try
    End Function

#End Region


#Region "Public Methods"

    Public Async Function GetWeatherForecastAsync(pdblLat As Double, pdblLng As Double) As Task(Of WeatherForecastResult) Implements IWeatherForecastProvider.GetWeatherForecastAsync
        Dim result As New WeatherForecastResult
        result.ErrorMessage = ""
        result.InfoMessages = New List(Of String)
        result.WeatherInfos = New List(Of WeatherInfo)

        Try
            Dim dayForecast = Await _OpenWeatherMapClient.GetDailyForecastAsync(pdblLat, pdblLng, ForecastDaysCount)
            ' Without a day list the result comes back with empty lists and an empty ErrorMessage.
            If IsNothing(dayForecast?.List) Then
                Return result
            End If

            ' The city's offset in seconds, or 0 when City is missing, is passed to every mapping.
            Dim intUtcTimeOffset As Integer = If(dayForecast.City?.Timezone, 0)
            For Each dayForecastSpecific In dayForecast.List

                If IsNothing(dayForecastSpecific) Then
                    Continue For
                End If
                Dim weatherInfo = New WeatherInfo()
                MapForecastToWeatherInfo(dayForecastSpecific, weatherInfo, intUtcTimeOffset)
                result.WeatherInfos.Add(weatherInfo)
            Next

            ' Icons are fetched sequentially, only after all days are mapped; an empty icon id is
            ' still requested.
            For Each weatherInfo In result.WeatherInfos
                Dim iconData = Await LoadWeatherIconDataAsync(weatherInfo.IconId)
                If IsNothing(iconData) OrElse iconData.Count = 0 Then
                    'Ersatzweise das 'na' Icon laden
                    result.InfoMessages.Add($"Das Wetter-Icon mit der Id {weatherInfo.IconId} konnte nicht geladen werden.")
                    ' The fallback can also return Nothing, which leaves IconData as Nothing.
                    iconData = Await LoadWeatherIconDataAsync("na")
                End If
                weatherInfo.IconData = iconData
            Next

        Catch ex As Exception
            ' Entries added before the failure stay in WeatherInfos.
            result.ErrorMessage = ErrorHelper.GetErrMsg(ex, False)
            Return result
        End Try

        Return result
    End Function

#End Region


End Class

End Namespace
