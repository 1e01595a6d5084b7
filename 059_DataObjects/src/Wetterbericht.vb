' Fetches weather forecasts for the projects planned on a day and stores a one-line weather
' summary per project in the plan's extra info. The synchronous entry point runs the async worker
' on the thread pool, waits for it, and then reports each postcode for which no forecast came
' back. For each project, the worker checks whether a summary is missing or a refresh is forced.
' It then calls GetWeatherAsync with the project's postcode and country and writes the entry that
' matches the day. GetWeatherAsync converts the injected service's forecast items into
' DataObjectWetterbericht objects.
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports DataObjects
Imports PlanData
Imports System.Threading.Tasks
Imports Common.VB.Classes
Imports Common.VB.Classes.WeatherForecast
Imports Common.VB.Dialogs

Public Class Wetterbericht

    ''' <summary>
    ''' Set once in the constructor and used by both ForecastDaysCount and GetWeatherAsync.
    ''' </summary>
    Private ReadOnly _WeatherForecastService As WeatherForecastService

    Public ReadOnly Property ForecastDaysCount As Integer
        Get
            Return _WeatherForecastService.ForecastDaysCount
        End Get
    End Property

    Public Sub New(pWeatherForecastService As WeatherForecastService)
        _WeatherForecastService = pWeatherForecastService
    End Sub

    Public Sub GetWeatherProjekteOfDay(pdatDay As Date, pbolAlwaysUpdate As Boolean)

        Try
            ' Async functions cannot take ByRef parameters, so the list of failed postcodes comes
            ' back through this holder.
            Dim refFehlerPlzListe As New Ref(Of List(Of String))()
            ' Running the async work on the thread pool and blocking on GetResult keeps its
            ' continuations off the caller's synchronization context, so waiting here does not
            ' deadlock a UI thread. Exceptions from the worker surface here and reach the Catch.
            Task.Run(Function() GetWeatherProjekteOfDayAsync(pdatDay, pbolAlwaysUpdate, refFehlerPlzListe)).GetAwaiter().GetResult()
            Dim listFehlerPlzListe As List(Of String) = refFehlerPlzListe.Value
            If Not IsNothing(listFehlerPlzListe) AndAlso listFehlerPlzListe.Count > 0 Then
                MessageBox.Show("Der Wetterbericht für folgende PLZ-Gebiete konnte nicht ermittelt werden: " + String.Join(", ", listFehlerPlzListe) + vbNewLine + vbNewLine +
                                "Möglicherweise handelt es sich bei der PLZ um ein Postfach oder die PLZ passt nicht zur Ländereinstellung." + vbNewLine + vbNewLine +
                                "Bitte überprüfen Sie die Ländereinstellung des Projekts im WinPlaner unter Projekt/Bearbeiten sowie die Standard-Ländereinstellung in Velvelor unter Firmendaten/Firmenadresse.",
                                "Info Wetterbericht...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    Private Async Function GetWeatherProjekteOfDayAsync(pdatDay As Date, pbolAlwaysUpdate As Boolean, pRefFehlerPlzListe As Ref(Of List(Of String))) As Task

        If (pRefFehlerPlzListe Is Nothing) Then
            Throw New ArgumentNullException(NameOf(pRefFehlerPlzListe))
        End If

        Dim listFehlerPlzListe = New List(Of String)()

        Dim dataProjekteZuordnung = ProjektData.GetDataProjekteTagesplanung(pdatDay, True)
        If dataProjekteZuordnung.Count > 0 Then

            Dim dataProjektePlanInfo = ProjektData.GetDataProjektePlanZusatzInfo(pdatDay)

            For Each objProjekt In dataProjekteZuordnung

                ' For example, a day formatted as dd.MM.yyyy and PrjNr 100 produce the filter
                ' Datum = '<day>' AND PrjNr = '100', matching the date text against the Datum
                ' column.
                Dim drProjektPlanInfo = dataProjektePlanInfo.Tables(0).Select("Datum = '" + pdatDay.ToString("dd.MM.yyyy") + "' AND PrjNr = '" + objProjekt.PrjNr + "'")

                Dim bolUpdate As Boolean = False
                ' A summary is needed when the day has no plan-info row for the project or its
                ' Wetter column is DBNull. pbolAlwaysUpdate forces a refresh, and a project
                ' without a PLZ is never queried.
                If drProjektPlanInfo.Count = 0 Then
                    bolUpdate = True
                Else
                    If IsDBNull(drProjektPlanInfo(0)("Wetter")) Then
                        bolUpdate = True
                    End If
                End If

                If (bolUpdate Or pbolAlwaysUpdate) AndAlso Not String.IsNullOrEmpty(objProjekt.PLZ) Then

                    Dim listWeatherForecast = Await GetWeatherAsync(objProjekt.PLZ, objProjekt.LKZ)

                    ' A Nothing or empty forecast list records the PLZ as failed. A list without
                    ' an entry for this exact day writes nothing and records no failure.
                    If Not IsNothing(listWeatherForecast) AndAlso listWeatherForecast.Count > 0 Then

                        Dim objWetterbericht As DataObjects.DataObjectWetterbericht = listWeatherForecast.Find(Function(fc) fc.Datum = pdatDay)

                        If Not IsNothing(objWetterbericht) Then

                            ' For example, text "sonnig", values 5° and 12°, and 20% give "Wetter:
                            ' sonnig, Temperatur: 5° bis 12°, Niederschlag: 20%".
                            Dim strWetterbericht As String = "Wetter: " & objWetterbericht.Text & ", " &
                                                             "Temperatur: " & objWetterbericht.TempMin & " bis " & objWetterbericht.TempMax & ", " &
                                                             "Niederschlag: " & objWetterbericht.Niederschlag

                            Call ProjektData.UpatePlanZusatzInfo(pdatDay, objProjekt.PrjNr, strWetterbericht)

                        End If


                    Else
                        listFehlerPlzListe.Add(objProjekt.PLZ)
                    End If

                End If

            Next

        End If

        ' The holder is assigned only after the loop, so an exception part way through leaves it
        ' unchanged and propagates to the caller.
        pRefFehlerPlzListe.Value = listFehlerPlzListe

    End Function

    Public Async Function GetWeatherAsync(pstrPLZ As String, pstrLKZ As String) As Task(Of List(Of DataObjectWetterbericht))

        Const Bildordner As String = "/WinPlaner;Component/Graphics/WeatherIcons"

        Dim listWeatherForecast = New List(Of DataObjectWetterbericht)()

        ' An empty PLZ returns an empty list without calling the service.
        If Not String.IsNullOrEmpty(pstrPLZ) Then

            ' The country code falls back from the passed LKZ to the company address NKZ and
            ' finally to "D".
            Dim strNKZ = pstrLKZ
            If String.IsNullOrEmpty(strNKZ) Then
                strNKZ = AppSettings.FirmenAdresse.NKZ
            End If
            If String.IsNullOrEmpty(strNKZ) Then strNKZ = "D"

            Dim listWeatherInfos = Await _WeatherForecastService.GetWeatherForecastAsync(pstrPLZ, strNKZ)

            For Each objWeatherInfo In listWeatherInfos

                Dim objWetterbericht As New DataObjectWetterbericht()

                ' A new converter with the na.png fallback image is created for each forecast
                ' item. The icon bytes are converted with no target type, parameter or culture.
                Dim converter As New Common.VB.Converters.ByteArrayToImageConverter() With
                    {
                        .FallbackValue = New BitmapImage(New Uri($"{Bildordner}/na.png", UriKind.Relative))
                    }

                objWetterbericht.Icon = converter.Convert(objWeatherInfo.IconData, Nothing, Nothing, Nothing)
                objWetterbericht.Datum = objWeatherInfo.DateOfDay

                ' A degree sign is appended to each temperature and a percent sign to the
                ' precipitation; for example, 12 becomes "12°" and 20 becomes "20%".
                objWetterbericht.TempMin = $"{objWeatherInfo.LowTemp}°"
                objWetterbericht.TempMax = $"{objWeatherInfo.HighTemp}°"

                objWetterbericht.Text = objWeatherInfo.WeatherText
                objWetterbericht.Niederschlag = $"{objWeatherInfo.Precipitation}%"

                listWeatherForecast.Add(objWetterbericht)

            Next

        End If

        Return listWeatherForecast

    End Function

End Class
