' Refreshes the main window's maintenance list and weather panel, and runs the sequence of web
' data loads. Both refresh methods can first show a single placeholder entry with a "please wait"
' text, then load real data asynchronously. They pass the result to the UI before checking for
' errors, and report failure through a message box and a False result. The web refresh awaits its
' weather, app and appointment steps one after another, so each step starts only when the previous
' one has finished.
Imports System.Windows
Imports System.Windows.Forms
Imports WpfAni = System.Windows.Media.Animation
Imports Syncfusion.Windows.Shared
Imports System.Deployment.Application
Imports Calvario.Configuration
Imports Common.VB
Imports Classes

Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.Converter
Imports Common.VB.Helper
Imports Common.VB.WifiHelper
Imports System.Runtime.CompilerServices

Namespace Windows
Partial Public Class MainWindow
    Inherits Window


#Region "  P R I V A T E "

    ''' <summary>
    ''' Returns True when loading was not requested or finished without an error text, and False on
    ''' an error text or exception; pbolShowErrMsg only suppresses the dialogs, not the False
    ''' result.
    ''' </summary>
    Private Async Function WartungenAktualisierenAsync(pbolInit As Boolean, pbolLaden As Boolean, pbolShowErrMsg As Boolean) As Task(Of Boolean)

        Try
            'setzen die Infos
            If pbolInit Then
                Dim lobjPrjs = New Projekte()
                lobjPrjs.Liste.Add(New Projekt() With {
                                    .PrjSuchbegriff = " bitte etwas Geduld, Wartungen werden geladen... "
                                 })
                UIAktualisierenWartungen(lobjPrjs)
            End If

            ' A call with only pbolInit set shows the placeholder at once and leaves the real load
            ' to a later call.
            If (pbolLaden = False) Then Return True

            Dim lobjDataSource As New DataSource()
            Dim strError As String = ""

            'aktualisieren die UI
            Dim lobjPrjs2 = Await Task.Run(Of Projekte)(
                   Function()
                       ' The load runs on a thread-pool thread; strError is captured by the lambda
                       ' and is read only after the Await.
                       Return lobjDataSource.ProjekteLaden(True, strError)
                   End Function)

            ' The result replaces the placeholder even when an error text follows, so the list
            ' never stays stuck on the waiting message.
            UIAktualisierenWartungen(lobjPrjs2)

            'Fehler anzeigen, aber trotzdem die UI aktualisieren
            If Not String.IsNullOrEmpty(strError) Then
                If pbolShowErrMsg Then CdMsgBox.ShowMsg("Die Wartungen konnten nicht geladen werden.",
                                                        "Fehlermeldung", "Die Wartungen konnten nicht geladen werden." & vbCrLf & vbCrLf & strError,
                                                        "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End If

        Catch ex As Exception
            If pbolShowErrMsg Then CdMsgBox.ShowErr(ex, "Die Wartungen konnten nicht geladen werden.")
            Return False
        End Try

        Return True

    End Function

    Private Async Function WebDatenAktualisierenAsync() As Task
        Try
            ' This first call only shows the weather placeholder, because its load flag is False;
            ' the second weather call below does the actual fetch.
            Await WetterAktualisierenAsync(True, False)

            'Lizenzinfo auswerten
            If AppSettings.Einstellungen.DisplayApps >= 0 Then
                Await AppAktualisierenAsync(ucSelreVex.StartApp, False)
            End If

            Await WetterAktualisierenAsync(True, True)

            'Termine
            If AppSettings.Einstellungen.DisplayTermine >= 0 Then
                Await OutlookTermineAktualisierenAsync(ucTermine.CurrentDate, False)
            End If
        Catch ex As Exception
            ' An exception escaping any awaited step skips every step after it.
            CdMsgBox.ShowErr(ex)
        End Try
    End Function


    ''' <summary>
    ''' Works like the maintenance refresh, but always shows its error dialogs.
    ''' </summary>
    Private Async Function WetterAktualisierenAsync(pbolInit As Boolean, pbolLaden As Boolean) As Task(Of Boolean)

        Try
            'setzen die Infos
            If pbolInit Then
                Dim lobjWetterInfos = New WetterInfos()
                lobjWetterInfos.Liste.Add(New WetterInfo(New Common.VB.Classes.WeatherForecast.WeatherInfo()) With {
                                    .WetterText = " bitte etwas Geduld, Wetterdaten werden geladen... "
                                 })
                UIAktualisierenWetter(lobjWetterInfos)
            End If

            If (pbolLaden = False) Then Return True

            Dim lobjDataSource As New DataSource()
            ' Async methods cannot take ByRef parameters, so the error text comes back through
            ' this wrapper's Value.
            Dim lstrError As New Ref(Of String)

            'aktualisieren die UI
            Dim lobjWetterInfos2 = Await lobjDataSource.WetterLadenAsync(lstrError)
            UIAktualisierenWetter(lobjWetterInfos2)

            'Fehler anzeigen, aber trotzdem die UI aktualisieren
            If Not String.IsNullOrEmpty(lstrError.Value) Then
                CdMsgBox.ShowMsg("Die Wetterdaten konnten nicht eingelesen werden.",
                                                        "Fehlermeldung", "Die Wetterdaten konnten nicht eingelesen werden." & vbCrLf & vbCrLf & lstrError.Value,
                                                        "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "Die Wetterdaten konnten nicht eingelesen werden.")
            Return False
        End Try

        Return True

    End Function

#End Region

End Class
End Namespace
