' Refreshes the main window's database-backed sections by loading their data off the UI thread and
' pushing the results into the UI. DBDatenAktualisierenAsync drives the section refresh methods in
' two passes. The first pass only shows placeholder entries. The second pass shows the
' placeholders again and then loads the real data. Each section method follows one pattern: an
' optional placeholder list goes to the UI, a DataSource loader runs through Task.Run, and the
' result goes back to the UI after the Await. A loader signals failure through a non-empty
' exception message string, and a running success flag decides whether that failure is shown.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports Telerik.Windows
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls.Schedule
Imports Common.VB.Interfaces
Imports Common.VB.Extensions
Imports Common.VB.Dialogs
Imports Common.VB.Classes.Animations
Imports Common.VB.Classes.Reporting
Imports Codex.INetConCheck
Imports Calvario.AppLicenseCheck
Imports Classes
Imports Classes.AppSettings

Namespace Windows
Partial Public Class MainWindow

#Region "Data sources"

    ''' <summary>
    ''' DBDaten aktualisieren
    ''' </summary>
    Private Async Function DBDatenAktualisierenAsync() As Task

        ' An exception that escapes a section method ends the whole refresh, and every later
        ' section is skipped.
        Try

            Dim bolAlleErfolgreich As Boolean
            Dim bolErgebnis As Boolean

            ' Starts as True so that the first section called may show its error message.
            bolAlleErfolgreich = True

            ' Arguments (True, False, flag) only show the placeholder and load nothing. The flag
            ' is passed on as the show-error switch, as the ErinnerungenAktualisierenAsync
            ' signature shows.
            bolErgebnis = Await GeneralDataAktualisierenAsync(True, False, bolAlleErfolgreich)
            ' Once a section fails, the flag stays False for the rest of the pass. For example, if
            ' projects fail, maintenance and every later section get False and stay silent, so at
            ' most one message box appears per pass.
            bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis

            '--- Projekte
            If Einstellungen.DisplayPrjRep >= 0 Then

                ' A section whose display setting is negative is skipped in both passes.
                bolErgebnis = Await ProjekteAktualisierenAsync(True, False, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis

            End If

            '--- Wartungen
            If Einstellungen.DisplayWartung >= 0 Then

                bolErgebnis = Await WartungenAktualisierenAsync(True, False, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis

            End If

            '--- Organisationspläne
            If Einstellungen.DisplayOP >= 0 Then

                bolErgebnis = Await OPAktualisierenAsync(True, False, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis

            End If

            '--- Geburtstage
            If Einstellungen.DisplayMitarbeiter >= 0 Then

                bolErgebnis = Await GeburtstageAktualisierenAsync(True, False, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis

            End If

            '--- Erinnerungen
            If Einstellungen.DisplayArchiv >= 0 Then

                bolErgebnis = Await ErinnerungenAktualisierenAsync(True, False, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis

            End If

            '--- Rechnungsprüfung
            If Einstellungen.DisplayRechPruef >= 0 Then

                bolErgebnis = Await RechPruefAktualisierenAsync(True, False, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis

            End If

            ' The newsletter section follows the same pattern as the sections above.
            If Einstellungen.DisplayNewsletter >= 0 Then

                bolErgebnis = Await NewsletterAktualisierenAsync(True, False, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis

            End If

            ' Resets the flag so that the load pass reports its own first failure, even if the
            ' placeholder pass already failed.
            bolAlleErfolgreich = True

            ' Arguments (True, True, flag) show the placeholder again and then load the data in
            ' the same call.
            bolErgebnis = Await GeneralDataAktualisierenAsync(True, True, bolAlleErfolgreich)
            bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis

            If Einstellungen.DisplayPrjRep >= 0 Then
                bolErgebnis = Await ProjekteAktualisierenAsync(True, True, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis
            End If

            If Einstellungen.DisplayWartung >= 0 Then
                bolErgebnis = Await WartungenAktualisierenAsync(True, True, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis
            End If

            If Einstellungen.DisplayOP >= 0 Then
                bolErgebnis = Await OPAktualisierenAsync(True, True, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis
            End If

            If Einstellungen.DisplayMitarbeiter >= 0 Then
                bolErgebnis = Await GeburtstageAktualisierenAsync(True, True, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis
            End If

            If Einstellungen.DisplayArchiv >= 0 Then
                bolErgebnis = Await ErinnerungenAktualisierenAsync(True, True, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis
            End If

            If Einstellungen.DisplayRechPruef >= 0 Then
                bolErgebnis = Await RechPruefAktualisierenAsync(True, True, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis
            End If

            If Einstellungen.DisplayAbwesenheit >= 0 Then
                ' Absences are refreshed only in this pass and take a different argument order:
                ' the control's current date first and the success flag second.
                bolErgebnis = Await AbwesenheitenAktualisierenAsync(ucAbwesenheit.CurrentDate, bolAlleErfolgreich, False)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis
            End If

            If Einstellungen.DisplayNewsletter >= 0 Then
                bolErgebnis = Await NewsletterAktualisierenAsync(True, True, bolAlleErfolgreich)
                bolAlleErfolgreich = bolAlleErfolgreich And bolErgebnis
            End If

        Catch ex As Exception

            ' Called with an empty text, unlike the section methods, which pass their own message.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Function

#Region "Drucklisten"
    ''' <summary>
    ''' Drucklisten Laden
    ''' </summary>
    ''' <param name="pbolInit"></param>
    ''' <param name="pbolLaden"></param>
    ''' <returns></returns>
    Private Async Function DruckListenAktualisierenAsync(ByVal pbolInit As Boolean, ByVal pbolLaden As Boolean) As Task(Of Boolean)

        Try

            ' Shows a single "loading" entry so the list is not empty while the real data loads.
            If pbolInit = True Then

                Dim objX As New DruckListen

                objX.Liste.Add(New ReportFile With {
                               .ReportName = "wird geladen..."})
                UIAktualisierenDruckListen(objX)

            End If

            If pbolLaden = True Then

                Dim objY As DruckListen

                ' A new DataSource is created for each call, so nothing is shared between
                ' refreshes.
                Dim objDataSource As New DataSource
                Dim strExceptionMessage As String = ""

                ' The loader runs on a thread-pool thread. The code reads strExceptionMessage
                ' afterwards, so the loader reports failure through it. The Await resumes on the
                ' calling context, so the next line updates the UI from the UI thread.
                objY = Await Task.Run(Function() objDataSource.DruckListenLaden(strExceptionMessage))

                ' The loader's result replaces the placeholder even when an error was reported,
                ' before the message is shown.
                UIAktualisierenDruckListen(objY)

                If String.IsNullOrEmpty(strExceptionMessage) = False Then

                    ' There is no show-error switch here, so every load failure shows this
                    ' message.
                    CdMsgBox.ShowMsg("Die Druck-Listen konnten nicht eingelesen werden.", "Fehlermeldung", "Die Druck-Listen konnten nicht eingelesen werden." & vbNewLine & vbNewLine & strExceptionMessage, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return False

                End If

            End If

            ' Returns True both when loading succeeded and when neither step was requested.
            Return True

        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "Die Druck-Listen konnten nicht eingelesen werden.", MessageBoxButton.OK)
            Return False

        End Try

    End Function

#End Region

#Region "Erinnerungen"
    ''' <summary>
    ''' Erinnerungen aktualisieren
    ''' </summary>
    Private Async Function ErinnerungenAktualisierenAsync(pbolInit As Boolean, pbolLaden As Boolean, pbolShowErrMsg As Boolean) As Task(Of Boolean)

        Try

            ' The placeholder title is shown as a list entry while the reminders load.
            If pbolInit = True Then

                Dim objX As New Erinnerungen

                objX.Liste.Add(New Erinnerung With {
                    .Titel = " bitte etwas Geduld, Erinnerungen werden geladen... "})
                UIAktualisierenErinnerungen(objX)

            End If

            If pbolLaden = True Then

                Dim objY As Erinnerungen

                Dim objDataSource As New DataSource
                Dim strExceptionMessage As String = ""

                ' Uses the same background-load and error-string pattern as the print lists.
                objY = Await Task.Run(Function() objDataSource.ErinnerungenLaden(strExceptionMessage))

                UIAktualisierenErinnerungen(objY)

                If String.IsNullOrEmpty(strExceptionMessage) = False Then

                    ' When the flag is False, the failure is only reported through the False
                    ' result, so the caller can keep a single message per pass.
                    If pbolShowErrMsg = True Then
                        CdMsgBox.ShowMsg("Die Erinnerungen konnten nicht geladen werden.", "Fehlermeldung", "Die Erinnerungen konnten nicht geladen werden." & vbNewLine & vbNewLine & strExceptionMessage, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    End If
                    Return False

                End If

            End If

            Return True

        Catch ex As Exception

            ' An exception is treated like a reported load error: shown only when allowed and
            ' always returned as False.
            If pbolShowErrMsg = True Then
                CdMsgBox.ShowErr(ex, "Die Erinnerungen konnten nicht geladen werden.", MessageBoxButton.OK)
            End If

            Return False

        End Try

    End Function

#End Region

#End Region

End Class
End Namespace
