' Runs the window's startup in order: clears the project overview, applies program parameters,
' awaits weather loading, then hooks drag-drop updates and selects the chart tab.
Imports Geocoding
Imports Geocoding.Google
Imports Codex.OpenWeatherMap
Imports Codex.OpenWeatherMap.Contract

Imports Telerik.Windows.Controls

Imports Common.VB.Classes
Imports System.Web

Partial Class Main

    Private Async Sub StartAsync()

        Try
            Me.Cursor = System.Windows.Input.Cursors.Wait


            Call Me.SetDataProjektÜbersicht("", False, Nothing, False)
            Call Me.StartWithProgPara()

            ' Later steps run only once this load completes; if it throws, they are skipped.
            Await WetterLadenAsync()

            AddHandler CustomDragDropBehavior.SaveAndUpdateAfterDragDrop, AddressOf UpdateAfterDropEvent

            Call Me.SelectChartTabItem()

            Call Me.CheckBauphaseGerüstStichtag()

            Me.Cursor = Nothing

        Catch ex As Exception
            ' The Try block's cursor reset is skipped when a step throws.
            Me.Cursor = Nothing
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radSchedProjektÜbersicht_Loaded()", "Fehlermeldung...",
                            MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

End Class
