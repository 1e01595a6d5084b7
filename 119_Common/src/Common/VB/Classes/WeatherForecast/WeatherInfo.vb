' Holds one day's forecast as plain properties, returned by the forecast provider and passed on by
' WeatherForecastService.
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
