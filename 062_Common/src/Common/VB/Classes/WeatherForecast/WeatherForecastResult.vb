Imports Codex.OpenWeatherMap.Contract.Consts

Namespace Common.VB.Classes.WeatherForecast
    ''' <summary>
    ''' Ergebnis der Wetter-Vorhersage
    ''' </summary>
    Public Class WeatherForecastResult

        ''' <summary>
        ''' Falls nicht null: Das sind gemappte Wetter-Informationen
        ''' </summary>
        Public Property WeatherInfos As List(Of WeatherInfo)

        ''' <summary>
        ''' Falls err geworfen wurde: Diese ErrMsg
        ''' </summary>
        Public Property ErrorMessage As String

        ''' <summary>
        ''' Eine (ggf. leere) Liste von Info-Meldungen
        ''' </summary>
        Public Property InfoMessages As List(Of String)

    End Class

End Namespace
