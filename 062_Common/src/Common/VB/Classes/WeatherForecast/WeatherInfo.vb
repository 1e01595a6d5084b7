' Data for a single forecast day, as returned by WeatherForecastService: date, icon bytes and id,
' high and low temperature, text and precipitation.
Namespace Common.VB.Classes.WeatherForecast

    Public Class WeatherInfo

        Public Property DateOfDay As Date
        Public Property IconData As Byte()
        Public Property IconId As String
        Public Property HighTemp As Integer
        Public Property LowTemp As Integer
        Public Property WeatherText As String
        Public Property Precipitation As Integer


    End Class

End Namespace
