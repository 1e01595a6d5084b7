' Partial code of the main window that imports data from an older release and uploads the current
' daily plan. The import button runs the DataOldRelease import steps in a fixed order, chosen by
' checkboxes and grid selection. While it runs, progress lines are streamed into
' txtProtokollImport through SetProtokollText, and afterwards a numbered protocol is built from
' the lists DataOldRelease fills. A DispatcherTimer whose Tag carries a project number scrolls a
' project tile into view after a delay. The upload menu handler checks the chosen target and
' delegates the work, getting errors back as a ByRef string in which empty means success.
#Region "Imports"

Imports System.Management
Imports System.Windows
Imports System.Windows.Input
Imports CdCustomConverters
Imports CdCustomExtensions
Imports Calvario.AppLicenseCheck
Imports Calvario.Configuration
Imports Codex.INetConCheck
Imports Common.VB.Dialogs
Imports Common.VB.Classes
Imports Common.MSWebviewHelper
Imports CommonInterfaces.OpenWeatherMapInterface
Imports CommonPlanBZP.Classes
Imports Dokumentenmanagement.API
Imports Dokumentenmanagement.Dialogs
Imports DropDbInterface.DropDbInterface
Imports Telerik.Windows.Controls
Imports System.Windows.Threading

#End Region

Partial Public Class Main

    Inherits Window


#Region "Formularspezifische Methoden"

#End Region

#Region "interne Daten-Übernahme"


    ''' <summary>
    ''' Daten von alten Releases übernehmen
    ''' </summary>
    Private Sub Event_radbtnDatenübernahme_Click(sender As Object, e As RoutedEventArgs) Handles radbtnDatenübernahme.Click
        ' Every step runs synchronously on the UI thread. An exception in any import stops the
        ' remaining steps and is shown by the Catch, and Finally always resets the wait cursor.
        Try
            MessageBox.Show(Me,
                            "Der Vorgang kann unter bestimmten Umständen einige Zeit in Anspruch nehmen." & vbCrLf &
                            "Bitte unterbrechen Sie den Vorgang nicht. Sie erhalten eine Mitteilung sobald der Datenimport abgeschlossen ist.",
                            "Datenübernahme...", MessageBoxButton.OK, MessageBoxImage.Information)
            Me.Cursor = Cursors.Wait
            ' Clears the protocol box so the progress lines appended below start fresh, one line
            ' per SetProtokollText(..., True) call.
            SetProtokollText(String.Empty)


            If chkDatenübernahmeMitarbeiter.IsChecked Then
                'Mitarbeiter
                Me.SetProtokollText("importiere Mitarbeiter...", True)
                ' Each import receives the state of the JET data-source checkbox, which IIf turns
                ' into True or False. Mitarbeiter and Kolonnen are both imported under the single
                ' Mitarbeiter checkbox.
                DataOldRelease.ImportMitarbeiter(IIf(chkDatenquelleJET.IsChecked.Value, True, False))

                'Kolonnen
                Me.SetProtokollText("importiere Kolonnen...", True)
                DataOldRelease.ImportKolonnen(IIf(chkDatenquelleJET.IsChecked.Value, True, False))
            End If

            If chkDatenübernahmeFahrzeugeGeräte.IsChecked Then
                ' Vehicles and devices are imported only when the JET source is also checked, so
                ' the argument passed here is always True.
                If chkDatenquelleJET.IsChecked Then
                    Me.SetProtokollText("importiere Fahrzeuge und Geräte...", True)
                    DataOldRelease.ImportFahrzeugeGeräte(IIf(chkDatenquelleJET.IsChecked.Value, True, False))
                End If
            End If

            If chkDatenübernahmeLohnarten.IsChecked Then
                'Lohnarten
                Me.SetProtokollText("importiere Lohnarten...", True)
                DataOldRelease.ImportLohnarten(IIf(chkDatenquelleJET.IsChecked.Value, True, False))
            End If

            ' Unlike the other steps, this one writes no progress line before it runs.
            If chkDatenübernahmeStandardprojekte.IsChecked Then
                'Standardprojekte
                DataOldRelease.ImportStandardprojekte(IIf(chkDatenquelleJET.IsChecked.Value, True, False))
            End If

            ' The grid must be bound to a List(Of DataObjectProjekt). With no source, FindAll
            ' throws and the Catch reports it, after the earlier import steps have already run.
            Dim lstProjekte As List(Of DataObjects.DataObjectProjekt) = CType(radgrdDatenübernahme.ItemsSource, List(Of DataObjects.DataObjectProjekt))
            Dim lstProjekteSelected As List(Of DataObjects.DataObjectProjekt) = lstProjekte.FindAll(Function(fc)
                                                                                                        Return fc.IsSelected
                                                                                                    End Function)
            ' Projects are imported only for rows ticked in the grid, and this step is skipped
            ' entirely when none are ticked.
            If lstProjekteSelected.Count > 0 Then
                Me.SetProtokollText("importiere Projekte...", True)
                DataOldRelease.ImportProjekt(IIf(chkDatenquelleJET.IsChecked.Value, True, False), lstProjekteSelected)
            End If

            'Tagesplanung
            Me.SetProtokollText("importiere Tagesplanung...", True)
            ' The Tagesplanung import runs regardless of the checkboxes and uses the selected
            ' Stichtag. If no date is selected, .Value throws and the Catch reports it.
            DataOldRelease.ImportTagesplanungStdProjekte(IIf(chkDatenquelleJET.IsChecked.Value, True, False), raddtpStichtag.SelectedDate.Value)


            'Protokoll-Eintrag schreiben
            Dim strProtokoll As String = "Import-Protokoll:" & vbCrLf

            ' Each section reads a list that DataOldRelease exposes after the imports. A list that
            ' is Nothing or empty produces "keine" on the same line as the heading.
            strProtokoll &= vbCrLf & "importierte Mitarbeiter: "
            If (Not IsNothing(DataOldRelease.ImportListMitarbeiter)) AndAlso DataOldRelease.ImportListMitarbeiter.Count > 0 Then
                strProtokoll &= vbCrLf
                Dim i As Integer = 0
                ' Entries are numbered from 1, so two entries A and B give the lines "1. A" and
                ' "2. B".
                For Each strEntry In DataOldRelease.ImportListMitarbeiter
                    i += 1
                    strProtokoll &= i.ToString & ". " & strEntry & vbCrLf
                Next
            Else
                strProtokoll &= "keine" & vbCrLf
            End If

            strProtokoll &= vbCrLf & "importierte Kolonnen: "
            If (Not IsNothing(DataOldRelease.ImportListKolonnen)) AndAlso DataOldRelease.ImportListKolonnen.Count > 0 Then
                strProtokoll &= vbCrLf
                Dim i As Integer = 0
                For Each strEntry In DataOldRelease.ImportListKolonnen
                    i += 1
                    strProtokoll &= i.ToString & ". " & strEntry & vbCrLf
                Next
            Else
                strProtokoll &= "keine" & vbCrLf
            End If

            strProtokoll &= vbCrLf & "importierte Fahrzeuge und Geräte: "
            If (Not IsNothing(DataOldRelease.ImportListFahrzeugeMaschinen)) AndAlso DataOldRelease.ImportListFahrzeugeMaschinen.Count > 0 Then
                strProtokoll &= vbCrLf
                Dim i As Integer = 0
                For Each strEntry In DataOldRelease.ImportListFahrzeugeMaschinen
                    i += 1
                    strProtokoll &= i.ToString & ". " & strEntry & vbCrLf
                Next
            Else
                strProtokoll &= "keine" & vbCrLf
            End If

            strProtokoll &= vbCrLf & "importierte Lohnarten: "
            If (Not IsNothing(DataOldRelease.ImportListLohnarten)) AndAlso DataOldRelease.ImportListLohnarten.Count > 0 Then
                strProtokoll &= vbCrLf
                Dim i As Integer = 0
                For Each strEntry In DataOldRelease.ImportListLohnarten
                    i += 1
                    strProtokoll &= i.ToString & ". " & strEntry & vbCrLf
                Next
            Else
                strProtokoll &= "keine" & vbCrLf
            End If

            strProtokoll &= vbCrLf & "importierte Standardprojekte: "
            If (Not IsNothing(DataOldRelease.ImportListStdProjekte)) AndAlso DataOldRelease.ImportListStdProjekte.Count > 0 Then
                strProtokoll &= vbCrLf
                Dim i As Integer = 0
                For Each strEntry In DataOldRelease.ImportListStdProjekte
                    i += 1
                    strProtokoll &= i.ToString & ". " & strEntry & vbCrLf
                Next
            Else
                strProtokoll &= "keine" & vbCrLf
            End If

            strProtokoll &= vbCrLf & "importierte Projekte: "
            If (Not IsNothing(DataOldRelease.ImportListProjekte)) AndAlso DataOldRelease.ImportListProjekte.Count > 0 Then
                strProtokoll &= vbCrLf
                Dim i As Integer = 0
                For Each strEntry In DataOldRelease.ImportListProjekte
                    i += 1
                    strProtokoll &= i.ToString & ". " & strEntry & vbCrLf
                Next
            Else
                strProtokoll &= "keine" & vbCrLf
            End If

            ' These two counters are appended unconditionally, without the Nothing check used for
            ' the lists.
            strProtokoll &= vbCrLf & "Tagesplanung (importierte Mitarbeiter): " & DataOldRelease.ImportTagesplanungMitarbeiter.ToString & vbCrLf
            strProtokoll &= vbCrLf & "Tagesplanung (importierte Fahrzeuge, Geräte): " & DataOldRelease.ImportTagesplanungFahrzeugeMaschinen.ToString & vbCrLf

            ' Called without the append flag, so the finished protocol replaces the progress
            ' lines.
            Me.SetProtokollText(strProtokoll)

            MessageBox.Show(Me, "Der Import wurde erfolgreich abgeschlossen." & vbCrLf & "Bitte beachten Sie das Importprotokoll und starten Sie den WinPlaner anschließend neu damit die Änderungen wirksam werden.", "Datenimport abgeschlossen.", MessageBoxButton.OK, MessageBoxImage.Information)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' In append mode a line break is written before the text, so the first line appended to an
    ''' empty box starts on a second line.
    ''' </summary>
    Private Sub SetProtokollText(pstrText As String, Optional pbolAppend As Boolean = False)
        Try
            If pbolAppend Then
                txtProtokollImport.Text &= vbCrLf & pstrText
            Else
                txtProtokollImport.Text = pstrText
            End If
            ' Invoking at Background priority returns only after the dispatcher has handled
            ' higher-priority work such as layout and rendering. This lets each progress line
            ' appear even though the import keeps the UI thread busy.
            txtProtokollImport.Dispatcher.Invoke(New System.CrossAppDomainDelegate(AddressOf RefreshProtokoll), DispatcherPriority.Background, Nothing)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    Private Sub RefreshProtokoll()
        txtProtokollImport.UpdateLayout()
    End Sub

    ''' <summary>
    ''' Unticks every project in the import grid. Rebind makes the grid reread its items so the
    ''' cleared checkboxes are displayed.
    ''' </summary>
    Private Sub Event_hypAuswahlLöschen_Click(sender As Object, e As RoutedEventArgs) Handles hypAuswahlLöschen.Click
        Try
            If Not IsNothing(radgrdDatenübernahme.ItemsSource) Then
                For Each objProjekt As DataObjects.DataObjectProjekt In radgrdDatenübernahme.ItemsSource
                    objProjekt.IsSelected = False
                Next
                radgrdDatenübernahme.Rebind()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

#End Region

#Region "Objekte zeigen"

    ''' <summary>
    ''' Only stores the project number in the timer's Tag and starts the timer. If it is called
    ''' again before the tick, the later number overwrites the earlier one and only that project is
    ''' shown.
    ''' </summary>
    Public Sub BringProjektIntoVisibleView(pstrPrjNr As String)
        Try
            'BringProjektIntoVisibleView nach kurzer Verzögerung durchführen (sonst gibt es manchmal Exceptions wg. Arbeitsaufkommen
            BringProjektIntoVisibleViewTimer.Tag = pstrPrjNr
            BringProjektIntoVisibleViewTimer.Interval = New TimeSpan(0, 0, 0, 0, 500)
            ' Removing the handler before adding it keeps exactly one Tick subscription, however
            ' often this method is called.
            RemoveHandler BringProjektIntoVisibleViewTimer.Tick, AddressOf Event_BringProjektIntoVisibleViewTimer_Tick
            AddHandler BringProjektIntoVisibleViewTimer.Tick, AddressOf Event_BringProjektIntoVisibleViewTimer_Tick
            BringProjektIntoVisibleViewTimer.Start()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    Private Sub Event_BringProjektIntoVisibleViewTimer_Tick(sender As Object, e As EventArgs)

        ' Stopping the timer first makes it fire once per request.
        BringProjektIntoVisibleViewTimer.Stop()

        Try
            Dim strPrjNr As String = CType(BringProjektIntoVisibleViewTimer.Tag, String)

            If Not String.IsNullOrEmpty(strPrjNr) Then
                Dim rtiv As RadTileView

                ' The comfort planning tab shows its tiles in ProjektAnsicht's tile view, while
                ' every other tab uses the window's own radtivProjekte.
                If radtabPlanung.SelectedItem Is radtabitmPlanungKomfort Then
                    rtiv = ProjektAnsicht.radtivProjekte
                Else
                    rtiv = radtivProjekte
                End If

                For Each rtiv_Item As RadTileViewItem In rtiv.Items
                    ' Tiles are matched by their Tag against the project number. Only the first
                    ' match is scrolled into view, and nothing happens when no tile matches.
                    If rtiv_Item.Tag = strPrjNr Then
                        rtiv.BringIntoView(rtiv_Item)
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
#End Region

#Region "Navigation und Menü"

    Private Sub Event_radoutNavigation_SelectionChanged(sender As Object, e As RadSelectionChangedEventArgs) Handles radoutNavigation.SelectionChanged
        Try
            ' Reacts only when the selection leaves the item named radobiDrucken. Its three print
            ' expanders are then collapsed, so the print view is collapsed when it is opened
            ' again.
            If e.RemovedItems.Count > 0 AndAlso TypeOf e.RemovedItems(0) Is RadOutlookBarItem AndAlso CType(e.RemovedItems(0), RadOutlookBarItem).Name = "radobiDrucken" Then
                With ucDruckAuswahl
                    .radexpDruckArbeitseinteilungTag.IsExpanded = False
                    .radexpDruckAbwesenheitJahresübersicht.IsExpanded = False
                    .radexpDruckBilddoku.IsExpanded = False
                End With
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radmnuitmInfoboard_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            StartInfoboard()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radmnuitmGeräteverwaltung_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            StartGeräteverwaltung()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

#End Region

#Region "Tagesplanung Export"
    Private Sub Event_radmnuitmTagesplanungUpload_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try

            ' One handler serves both upload menu items, and the target is decided by which item
            ' raised the event.
            Dim bolOutlook As Boolean = sender Is radmnuitmTagesplanungUploadToOutlook
            Dim bolSelreVex As Boolean = sender Is radmnuitmTagesplanungUploadToSelreVex
            Dim strTarget As String = String.Empty

            If bolOutlook Then
                strTarget = "in den Outlook-Kalender"

                If Not OutlookHelper.IsOutlookInstalled Then
                    MessageBox.Show("Kein Outlook installiert.", "WinPlaner - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If

                ' An Outlook upload needs a target calendar configured in the company settings;
                ' without one, the user is told where to choose it and nothing is uploaded.
                If String.IsNullOrEmpty(AppSettings.Einstellungen.Firma.OutlookKalender) Then
                    MessageBox.Show("Es wurde noch kein Outlook-Kalender zur Anzeige der Tagesplanungs-Termine ausgewählt." & vbCrLf & "Bitte wählen Sie unter Konfiguration/Tagesplanung den Ziel-Outlook-Kalender aus.", "WinPlaner - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
            End If

            If bolSelreVex Then

                strTarget = "auf die SelreVex"

                ' This check accepts only the old apps being registered. The upload routine itself
                ' also proceeds when just CodexAppPro is registered.
                If Not EvdaVelInterface.Instance.AlteAppsRegistriert Then
                    MessageBox.Show("Es sind keine SelreVex registriert.", "WinPlaner - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If

            End If

            ' Shows the info panel with the target text while the synchronous upload runs.
            InfoPanel($"übertrage die Projekte aus der Tagesplanung {strTarget} ...", True)

            Dim strErrMsg As String = ""
            ' Both routines fill strErrMsg through ByRef, and an empty string is taken as success.
            If bolSelreVex Then TagesplanungUploadToSelreVex(strErrMsg)
            If bolOutlook Then TagesplanungUploadToOutlook(strErrMsg)

            InfoPanel(String.Empty, False)

            If Not String.IsNullOrEmpty(strErrMsg) Then
                Dim strMsg As String = $"Fehler beim Übertragen der Projekte aus der Tagesplanung {strTarget}"
                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Warning)
            Else
                MessageBox.Show($"Die Projekte aus der aktuellen Tagesplanung wurden erfolgreich {strTarget} übertragen.",
                                "WinPlaner - Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        Finally
            Try
                ' The panel is cleared again in Finally so it also disappears after an exception.
                ' A failure here is only logged, so it cannot hide the original error.
                InfoPanel(String.Empty, False)
            Catch exc As Exception
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(exc))
            End Try
        End Try

    End Sub
    ''' <summary>
    ''' Uploads the projects of the configured planning period, and then the daily plan, through
    ''' EvdaVelInterface. Errors are collected newest first and returned joined with blank lines,
    ''' and an empty result means success.
    ''' </summary>
    Private Sub TagesplanungUploadToSelreVex(ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""
        Dim errMsg As New List(Of String)

        Try

            If Not (EvdaVelInterface.Instance.AlteAppsRegistriert _
                    Or EvdaVelInterface.Instance.CodexAppProRegistriert) Then Exit Sub

            Dim dtStart As Date = Date.Today
            ' The period starts today and covers TagesplanungUploadZeitraumTage days inclusive.
            ' For example, a value of 3 gives today through today plus 2, and a value of 1 gives
            ' only today.
            Dim dtende As Date = dtStart.Date.AddDays(AppSettings.Einstellungen.Firma.TagesplanungUploadZeitraumTage - 1)
            Dim strErrMsg As String = ""
            Dim ds As DataSet = PlanBZPData.GetDataProjektDatenZeitraum(strErrMsg, , False, dtStart, dtende)

            If Not String.IsNullOrEmpty(strErrMsg) Then
                ' Insert(0) puts the newest error first, and the Finally block joins all collected
                ' errors into the ByRef result.
                errMsg.Insert(0, "Fehler beim Laden der Projekte aus der aktuellen Tagesplanung" & vbCrLf & strErrMsg)
                Logging.Logger.WriteEntry(errMsg(0))
                ' Leaving with Exit Sub inside the Try still runs Finally, so the caller receives
                ' this message.
                Exit Sub
            End If

            'Projekte auf die SelreVex uploanden
            ' - Alte App "Codex-ProduktivitätsApp" und "Codex-ZeitApp"
            ' - Codex-App-Pro und -Team
            For Each dr As DataRow In ds.Tables(0).Rows

                Dim bolIstReparatur As Boolean = DataAccess.CBool(dr(ParaPrjRepVelveLor))
                Dim strPrjNr As String = DataAccess.CStr(dr(ParaPrjNrVelveLor))

                ' When the old apps are registered, each project is activated and synchronized at
                ' once. Otherwise its synchronization is only activated.
                If EvdaVelInterface.Instance.AlteAppsRegistriert Then
                    EvdaVelInterface.Instance.ProjektSynchroAktivierenUndSynchronisieren(strPrjNr, bolIstReparatur, strErrMsg)
                Else
                    EvdaVelInterface.Instance.ProjektSynchroAktivieren(strPrjNr, bolIstReparatur, strErrMsg)
                End If

                If Not String.IsNullOrEmpty(strErrMsg) Then
                    errMsg.Insert(0, $"Fehler beim Übertragen des {If(bolIstReparatur, "Reparatur-", "")}Projekts {strPrjNr} auf die SelreVex{vbCrLf}{strErrMsg}")

                    ' Messages beginning with "Fehler" are logged as errors, and any other message
                    ' is logged as a warning.
                    Logging.Logger.WriteEntry(errMsg(0), If(strErrMsg.StartsWith("Fehler"),
                                                                                TraceEventType.Error, TraceEventType.Warning))
                End If

                ' An error beginning with "Fehler" stops the whole upload, including the
                ' daily-plan step below. Warnings let the loop continue with the next project.
                If strErrMsg.StartsWith("Fehler") Then Exit Sub

            Next

            'Tagesplanung auf die SelreVex uploanden
            ' - Alte App "Codex-ZeitApp"
            ' - Codex-App-Pro und -Team

            If EvdaVelInterface.Instance.AlteNeueZeitAppRegistriert Then
                ' Appends a status line to the text already in the info panel instead of replacing
                ' it.
                InfoPanel(String.Concat(txbInfoText.Text, $"{vbCrLf}übertrage Tagesplanungen auf ZeitApp ..."), True)
                ' Uploads the daily plan for the same start and end dates that were used to load
                ' the projects.
                EvdaVelInterface.Instance.TagesplanungUploaden(strErrMsg, dtStart, dtende)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    errMsg.Insert(0, $"Fehler beim Übertragen der Tagesplanungsdaten auf die SelreVex{vbCrLf}{strErrMsg}")
                    Logging.Logger.WriteEntry(errMsg(0))
                End If
            End If

        Catch ex As Exception
            errMsg.Insert(0, ErrorHelper.GetErrMsg(ex))
            Logging.Logger.WriteEntry(errMsg(0))
        Finally
            ' Runs on every exit path, including early returns and exceptions. With no errors, the
            ' joined string is empty.
            prefstrErrMsg = String.Join(vbCrLf & vbCrLf, errMsg)
        End Try

    End Sub

#End Region
End Class
