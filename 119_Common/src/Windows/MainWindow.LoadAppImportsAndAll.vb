' Refreshes the main window's data. Three private loaders, for imported documents, projects and
' imported times, share one pattern: they can show a waiting message, load through a new
' DataSource on a thread-pool thread, pass the result to the matching UI update, then report
' problems and return True or False. DatenAktualisierenAsync starts three further refresh tasks
' together and waits for all of them.
Imports System.Windows
Imports Classes
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces

Namespace Windows
Partial Public Class MainWindow
    Inherits Window
    Implements IViewStateManagerClient

#Region "Daten aktualisieren"

    ''' <summary>
    ''' Returns True only when the load finished without an exception and errMsg stayed empty. It
    ''' returns False when the loader left text in errMsg or anything threw. Errors are shown to the
    ''' user here, so callers only get the flag.
    ''' </summary>
    Private Async Function AppDokusAktualisierenAsync(pbolShowInfoPanel As Boolean) As Task(Of Boolean)

        ' The same flag guards the hiding in the Finally block, so a call with False neither shows
        ' nor hides the panel.
        If pbolShowInfoPanel = True Then
            'Nachricht zur Info-Message-Ausgabe
            InfoPanel("Bitte etwas Geduld, importierte Dokumente werden geladen...", True)
        End If

        Try

            Dim pResult As ImportDokus
            ' The lambda below captures this local, so the check after the Await sees whatever the
            ' loading call left in it.
            Dim errMsg As String = ""

            'Daten-Objekt
            Dim odaten As New DataSource()

            'Daten laden
            pResult = Await Task.Run(Function() odaten.ImportDokusLaden(errMsg))

            'User Interface aktualisieren
            UIAktualisierenAppDokus(pResult)

            'Prüfen, ob Fehler vorhanden sind
            If String.IsNullOrEmpty(errMsg) = False Then
                ' The UI has already been updated with pResult at this point, so a partial load is
                ' still displayed before this dialog appears. The dialog shows a short text plus a
                ' detail section that holds errMsg.
                CdMsgBox.ShowMsg("Die importierten Dokumente konnten nicht (vollständig) geladen werden.", _
                                 "Fehlermeldung", _
                                 "Die importierten Dokumente konnten nicht (vollständig) geladen werden." & vbNewLine & vbNewLine & errMsg, _
                                 "Details", _
                                 MessageBoxButton.OK, _
                                 MessageBoxImage.Error, _
                                 MessageBoxResult.None)
                Return False
            End If

            'Alles OK
            Return True

        Catch ex As Exception

            'Fehlermeldung
            CdMsgBox.ShowErr(ex, "Die importierten Dokumente konnten nicht (vollständig) geladen werden.", MessageBoxButton.OK)
            ' The exception is shown here and not rethrown, so awaiting callers never see it. The
            ' Finally block still runs and hides the panel.
            Return False

        Finally

            ' This runs on every exit path, including both Return statements and the Catch, so the
            ' waiting message does not stay visible after an error.
            If pbolShowInfoPanel = True Then
                'Info-Message ausblenden
                InfoPanel(String.Empty, False)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same flow as AppDokusAktualisierenAsync, but it loads projects through AppProjekteLaden and
    ''' passes them to UIAktualisierenAppProjekte.
    ''' </summary>
    Private Async Function AppProjekteAktualisierenAsync(pbolShowInfoPanel As Boolean) As Task(Of Boolean)

        If pbolShowInfoPanel = True Then
            'Nachricht zur Info-Message-Ausgabe
            InfoPanel("Bitte etwas Geduld, Projekte aus der Codex DachApp werden geladen...", True)
        End If

        Try

            Dim pResult As AppProjekte
            Dim errMsg As String = ""

            'Daten-Objekt
            Dim odaten As New DataSource()

            'Daten laden
            pResult = Await Task.Run(Function() odaten.AppProjekteLaden(errMsg))

            'User Interface aktualisieren
            UIAktualisierenAppProjekte(pResult)

            'Prüfen, ob Fehler vorhanden sind
            If String.IsNullOrEmpty(errMsg) = False Then
                CdMsgBox.ShowMsg("Die Projekte von der Codex DachApp konnten nicht geladen werden.", _
                                 "Fehlermeldung", _
                                 "Die Projekte von der Codex DachApp konnten nicht geladen werden." & vbNewLine & vbNewLine & errMsg, _
                                 "Details", _
                                 MessageBoxButton.OK, _
                                 MessageBoxImage.Error, _
                                 MessageBoxResult.None)
                Return False
            End If

            'Alles OK
            Return True

        Catch ex As Exception

            'Fehlermeldung
            CdMsgBox.ShowErr(ex, "Die Projekte von der Codex DachApp konnten nicht geladen werden.", MessageBoxButton.OK)
            Return False

        Finally

            If pbolShowInfoPanel = True Then
                'Info-Message ausblenden
                InfoPanel(String.Empty, False)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Same flow again for imported times, loaded through ImportZeitenLaden and passed to
    ''' UIAktualisierenAppZeiten.
    ''' </summary>
    Private Async Function AppZeitenAktualisierenAsync(pbolShowInfoPanel As Boolean) As Task(Of Boolean)

        If pbolShowInfoPanel = True Then
            'Nachricht zur Info-Message-Ausgabe
            InfoPanel("Bitte etwas Geduld, importierte Zeiten werden geladen...", True)
        End If

        Try

            Dim pResult As ImportZeiten
            Dim errMsg As String = ""

            'Daten-Objekt
            Dim odaten As New DataSource()

            'Daten laden
            pResult = Await Task.Run(Function() odaten.ImportZeitenLaden(errMsg))

            'User Interface aktualisieren
            UIAktualisierenAppZeiten(pResult)

            'Prüfen, ob Fehler vorhanden sind
            If String.IsNullOrEmpty(errMsg) = False Then
                CdMsgBox.ShowMsg("Die importierten Zeiten konnten nicht (vollständig) geladen werden.", _
                                 "Fehlermeldung", _
                                 "Die importierten Zeiten konnten nicht (vollständig) geladen werden." & vbNewLine & vbNewLine & errMsg, _
                                 "Details", _
                                 MessageBoxButton.OK, _
                                 MessageBoxImage.Error, _
                                 MessageBoxResult.None)
                Return False
            End If

            'Alles OK
            Return True

        Catch ex As Exception

            'Fehlermeldung
            CdMsgBox.ShowErr(ex, "Die importierten Zeiten konnten nicht (vollständig) geladen werden.", MessageBoxButton.OK)
            Return False

        Finally

            If pbolShowInfoPanel = True Then
                'Info-Message ausblenden
                InfoPanel(String.Empty, False)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Each refresh method is called without being awaited on its own, so all three run
    ''' concurrently, interleaving at their awaits. Only Task.WhenAll waits for them together.
    ''' </summary>
    Public Async Function DatenAktualisierenAsync() As Task

        Dim pTaskList As New List(Of Task)
        Dim pTask As Task

        'DB-Daten
        pTask = DBDatenAktualisierenAsync()
        pTaskList.Add(pTask)

        'Web-Daten
        pTask = WebDatenAktualisierenAsync()
        pTaskList.Add(pTask)

        'Sonstige Daten
        pTask = SonstigeDatenAktualisierenAsync()
        pTaskList.Add(pTask)

        'Warten, bis alle fertig sind.
        Await Task.WhenAll(pTaskList)

        ' This line is reached only after all three tasks complete successfully. If any of them
        ' faults, Await Task.WhenAll rethrows and this forced collection is skipped.
        GC.Collect()

    End Function

#End Region

End Class
End Namespace
