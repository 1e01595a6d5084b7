' Describes an asynchronous weather-forecast source for a latitude and longitude, reporting how
' many days it covers.
Namespace Common.VB.Classes.WeatherForecast

    Public Interface IWeatherForecastProvider

        ReadOnly Property ForecastDaysCount As Integer

        Function GetWeatherForecastAsync(pdblLat As Double, pdblLng As Double) As Task(Of WeatherForecastResult)

    End Interface

End Namespace
