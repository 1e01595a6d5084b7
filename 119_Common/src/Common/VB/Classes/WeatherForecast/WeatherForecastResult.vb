' Holds one forecast call's outcome: error text, info messages and per-day weather entries.
Namespace Common.VB.Classes.WeatherForecast
Public Class WeatherForecastResult
    Public Property ErrorMessage As String
    Public Property InfoMessages As List(Of String)
    Public Property WeatherInfos As List(Of WeatherInfo)
End Class
End Namespace
