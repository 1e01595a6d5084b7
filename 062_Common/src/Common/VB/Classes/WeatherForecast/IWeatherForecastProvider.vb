Imports System.Threading.Tasks

Namespace Common.VB.Classes.WeatherForecast
''' <summary>
''' Basis anfordernder Schnittstellen für einen Wettervorhersagedienstanbieter (z. B. Open Weather Map)
''' </summary>
Public Interface IWeatherForecastProvider
    ReadOnly Property ForecastDaysCount As Integer
    ''' <summary>
    ''' Latitude comes before longitude; swapping the two arguments queries a different place.
    ''' </summary>
    Function GetWeatherForecastAsync(pdblLat As Double, pdblLng As Double) As Task(Of WeatherForecastResult)
End Interface
End Namespace
