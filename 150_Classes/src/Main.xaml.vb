' Handles the main window's menu commands for the selected work orders, along with a few control
' and settings events. Rubric changes are written through ArbeitsauftragRepository, status changes
' through AppSettings.DokuMan, and appointment deletions through ArbAufTerminRepository. Each
' handler then updates the affected view model in place and calls Refresh, so the grid and other
' windows show the change. Every handler runs inside Try and sends unexpected exceptions to
' CdMsgBox.ShowErr. Database errors come back as an error string or a False result and are shown
' to the user.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Runtime.CompilerServices
Imports WinGALLENEX.Extensions
Imports System.Windows.Controls.Primitives
Imports Telerik.Windows.Controls.Scheduler
Imports System.Windows.Interop
Imports System.ComponentModel
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports Common.VB.Dialogs
Imports Common.VB.Classes
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Data.Entities
Imports Common.VB.Interfaces
Imports Common.VB.Data
Imports Common.VB.Data.Repositories
Imports Common.VB.Classes.SQLBuilder
Imports Classes


Partial Public Class Main
    Inherits System.Windows.Window
    Implements IViewStateManagerClient

    ''' <summary>
    ''' Document-type captions chosen by the user; ConvertDokuTypToKategorieCodexID turns them into
    ''' category codes.
    ''' </summary>
    Dim _AuswahlDokuFilter As New List(Of String)
    Dim _BearbStatusFilter As New List(Of String)
    ''' <summary>
    ''' Shared, so one collection is seen by every Main instance.
    ''' </summary>
    Public Shared Property DropDokuments As ObjectModel.ObservableCollection(Of Object)
    Dim _KarteWnd As Views.KarteArbAufListWnd
    Dim _RubrikFilter As List(Of String)
    Dim _RubrikSelectionVM As ViewModels.RubrikSelectionViewModel
    Dim _BufferSearchString As String

#Region "Public Properties"
    Public ReadOnly Property VSM() As Common.VB.Classes.ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            ' The view state manager is looked up in the window's resources on every access;
            ' FindResource throws if no resource with the key "VSM" can be found.
            Return CType(FindResource("VSM"), Common.VB.Classes.ViewStateManager.ViewStateManager)
        End Get
    End Property
#End Region

#Region "Command Delegate private Methods"


    ''' <summary>
    ''' Umsetzung Rubrik-Change (terminOnly = False)
    ''' </summary>
    Private Sub Cmd_MenuItemEditRubrikClick(ByVal oZielRubrik As ViewModels.RubrikViewModel)

        Try

            'Vorbedingung: mind. Eintrag ist im Grid/Schedule ausgewählt:
            Dim oArbAufList As System.Collections.ObjectModel.ObservableCollection(Of Object)
            ' Only a Nothing collection triggers this hint. An empty selection passes through, so
            ' the loop below does nothing and only Refresh runs.
            If IsNothing(CType(radgrdArbeitsauftraege.SelectedItems, System.Collections.ObjectModel.ObservableCollection(Of Object))) Then
                CdMsgBox.ShowMsg("bitte wählen Sie zunächst (min.) einen Arbeitsauftrag aus!",
                                 "prüfe Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Try
            Else
                oArbAufList = CType(radgrdArbeitsauftraege.SelectedItems, System.Collections.ObjectModel.ObservableCollection(Of Object))
            End If
            ' A single selected order needs no confirmation. With three selected, the question
            ' shows "(3)", and No leaves everything unchanged.
            If oArbAufList.Count > 1 Then
                If CdMsgBox.ShowMsg("Sie haben mehrere Arbeitsaufträge ausgewählt (" & oArbAufList.Count.ToString & ")" & vbCrLf _
                                    & "Wollen Sie die Rubrik aller markierten Arbeitsaufträge ändern?",
                                  "Status ändern...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                    Exit Try
                End If
            End If

            'Änderung der Datenbankeinträge für alle ausgewählten Arb.Aufträge(Dokumente)
            Dim strErr As String = ""
            ' PropertiesFilter gets only RecordNr and ArbAufRubrikGUID, the two values set on the
            ' new Arbeitsauftrag below; all its other properties stay at their defaults.
            Dim oArbAufRepo = New ArbeitsauftragRepository(AppSettings.DataAccess)
            oArbAufRepo.PropertiesFilter.Add(NameOf(Arbeitsauftrag.RecordNr))
            oArbAufRepo.PropertiesFilter.Add(NameOf(Arbeitsauftrag.ArbAufRubrikGUID))
            For Each oArbAuf As ViewModels.ArbeitsauftragViewModel In oArbAufList
                With oArbAufRepo
                    ' When oZielRubrik is Nothing, the ?. operator yields a Nothing GUID, so the
                    ' rubric is cleared, and the view model's Rubrik is also set to Nothing.
                    .Update(New Arbeitsauftrag() With {.RecordNr = oArbAuf.RecordNr, .ArbAufRubrikGUID = oZielRubrik?.ArbAufRubrikGUID}, strErr)
                    ' strErr is the only failure signal from Update; an empty string means
                    ' success.
                    If Not String.IsNullOrEmpty(strErr) Then
                        CdMsgBox.ShowMsg("Rubrik-Änderung für Auftrag: " & oArbAuf.AuftragKey & " fehlgeschlagen!", "Rubrik-Änderung...",
                                         strErr, "Details:", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                        ' The loop stops at the first failure. Orders already handled keep their
                        ' new rubric, orders after the failed one are left as they were, and
                        ' Refresh below still runs.
                        Exit For
                    End If
                    'UI-Ansicht aktualisieren:
                    oArbAuf.Rubrik = oZielRubrik
                End With
            Next
            'Refresh muss auch Anpassungen in einem anderen Fenster aktualisieren:
            Refresh()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Umsetzung Rubrik-Change via Scheduler(timeline)
    ''' </summary>
    Private Sub Cmd_MenuItemEditRubrikClickFromSchedule(ByVal oZielRubrik As ViewModels.RubrikViewModel)

        Try

            ' With no appointment selected in the scheduler, the command does nothing and shows no
            ' message.
            If Not IsNothing(radschedTerminPlaner.SelectedAppointment) Then

                'Feststellen welcher Arbeitsauftrag betroffen ist:
                Dim oSelAppoint As Telerik.Windows.Controls.ScheduleView.Appointment
                oSelAppoint = CType(radschedTerminPlaner.SelectedAppointment, Telerik.Windows.Controls.ScheduleView.Appointment)
                ' The appointment's Url carries the ArbAufTerminGUID. The Termin found with it
                ' leads to the order through ArbeitsauftragGUID. If either lookup finds nothing, no
                ' message is shown and nothing changes.
                Dim strSelTerminGUID = oSelAppoint.Url
                Dim oSelTermin = AppData.Termine.Find(Function(a) a.ArbAufTerminGUID = strSelTerminGUID)
                If Not IsNothing(oSelTermin) Then
                    Dim oArbAuf = AppData.Arbeitsauftraege.Find(Function(o) o.ArbeitsauftragGUID = oSelTermin.ArbeitsauftragGUID)
                    If Not IsNothing(oArbAuf) Then

                        'Änderung in der Datebank durchführen
                        Dim strErr As String = ""
                        Dim oArbAufRepo = New ArbeitsauftragRepository(AppSettings.DataAccess)
                        oArbAufRepo.PropertiesFilter.Add(NameOf(Arbeitsauftrag.RecordNr))
                        oArbAufRepo.PropertiesFilter.Add(NameOf(Arbeitsauftrag.ArbAufRubrikGUID))
                        With oArbAufRepo
                            ' The same two-property update as in the grid variant, but for exactly
                            ' one order, found through its appointment.
                            .Update(New Arbeitsauftrag() With {.RecordNr = oArbAuf.RecordNr, .ArbAufRubrikGUID = oZielRubrik?.ArbAufRubrikGUID}, strErr)
                            ' On failure the view model keeps its old rubric, yet Refresh below
                            ' runs in both cases.
                            If Not String.IsNullOrEmpty(strErr) Then
                                CdMsgBox.ShowMsg("Rubrik-Änderung für Auftrag: " & oArbAuf.AuftragKey & " fehlgeschlagen!", "Rubrik-Änderung...",
                                                 strErr, "Details:", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                            Else
                                'UI-Ansicht aktualisieren:
                                oArbAuf.Rubrik = oZielRubrik
                            End If
                        End With

                        'UI-Ansicht aktualisieren:
                        Refresh()

                    End If
                End If

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    Private Sub Cmd_MenuItemEditStatusClick(ByVal pstrZielBearbStatus As String)

        Try

            'Vorbedingung: mind. Eintrag ist im Grid/Schedule ausgewählt:
            Dim oArbAufList As System.Collections.ObjectModel.ObservableCollection(Of Object)
            If IsNothing(CType(radgrdArbeitsauftraege.SelectedItems, System.Collections.ObjectModel.ObservableCollection(Of Object))) Then
                CdMsgBox.ShowMsg("bitte wählen Sie zunächst (min.) einen Arbeitsauftrag aus!",
                                 "prüfe Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Try
            Else
                oArbAufList = CType(radgrdArbeitsauftraege.SelectedItems, System.Collections.ObjectModel.ObservableCollection(Of Object))
            End If
            If oArbAufList.Count > 1 Then
                If CdMsgBox.ShowMsg("Sie haben mehrere Arbeitsaufträge ausgewählt (" & oArbAufList.Count.ToString & ")" & vbCrLf _
                                    & "Wollen Sie den Status aller markierten Arbeitsaufträge ändern?",
                                  "Status ändern...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.No Then
                    Exit Try
                End If
            End If

            'Statusänderung der zugeordneten Dokumente in der Dokumentenverwaltung durchführen
            For Each oArbAuf As ViewModels.ArbeitsauftragViewModel In oArbAufList
                ' The status is stored by DokumentGUID in the document management; a False return
                ' means failure, and LastError holds the text for the details box.
                If Not AppSettings.DokuMan.DokumentDatenAktualisieren(oArbAuf.DokumentGUID, pstrZielBearbStatus) Then
                    CdMsgBox.ShowMsg("Statusänderung für Auftrag: " & oArbAuf.AuftragKey & " fehlgeschlagen!", "Statusänderung...",
                                     AppSettings.DokuMan.LastError, "Details:", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                    ' Orders before the failed one keep their new status; the rest are not
                    ' touched.
                    Exit For
                End If

                'UI-Ansicht aktualisieren:
                If Not IsNothing(oArbAuf.Dokument) Then
                    ' The view model is only updated when its Dokument is loaded; the stored
                    ' status was already changed through the GUID above.
                    CType(oArbAuf, ViewModels.ArbeitsauftragViewModel).Dokument.BearbStatus = pstrZielBearbStatus
                End If
            Next
            'Refresh muss auch Anpassungen in einem anderen Fenster aktualisieren:
            Refresh()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Unlike the other commands, cancellation acts only on the single SelectedItem of the grid,
    ''' even when more rows are marked.
    ''' </summary>
    Private Sub Cmd_MenuitemStornoAuftragClick()
        Try

            'Vorbedingung: mind. Eintrag ist im Grid ausgewählt:
            If IsNothing(radgrdArbeitsauftraege.SelectedItem) Then
                CdMsgBox.ShowMsg("bitte wählen Sie zunächst einen Arbeitsauftrag aus!",
                                 "prüfe Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Try
            End If
            ' If Dokument is Nothing, the ?. operators leave the key and keywords blank in the
            ' question, but the cancellation can still be confirmed.
            Dim oArbAuf As ViewModels.ArbeitsauftragViewModel = CType(radgrdArbeitsauftraege.SelectedItem, ViewModels.ArbeitsauftragViewModel)

            'Statusänderung in der Dokumentenverwaltung durchführen:
            If CdMsgBox.ShowMsg("Wollen Sie den Status des Arbeitsauftrags:" & vbCrLf _
                                & oArbAuf.Dokument?.AuftragKey & "(" & oArbAuf.Dokument?.Schlagworte & ")" & vbCrLf _
                                & "auf storniert ändern?",
                                "Storno Arbeitsaufträge... ", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                ' A failed status change is reported, and the steps below are skipped.
                If Not AppSettings.DokuMan.DokumentDatenAktualisieren(oArbAuf.DokumentGUID, "storniert") Then
                    CdMsgBox.ShowMsg("Statusänderung für Auftrag: " & oArbAuf.AuftragKey & " fehlgeschlagen!", "Statusänderung...",
                                     AppSettings.DokuMan.LastError, "Details:", Windows.MessageBoxButton.OK, MessageBoxImage.Error)
                    ' Exit Try also skips Refresh, so the view stays as it was after a failed
                    ' status change.
                    Exit Try
                End If
                ' Without a loaded Dokument, both the status update of the view model and the
                ' appointment check are skipped; Refresh still runs.
                If Not IsNothing(oArbAuf.Dokument) Then
                    oArbAuf.Dokument.BearbStatus = "storniert"
                    Dim lstBereitsEingeplanteTermine As List(Of ArbAufTermin)
                    ' Appointments are matched by the order's ArbeitsauftragGUID,
                    ' taken from the AppData.Termine list.
                    lstBereitsEingeplanteTermine = AppData.Termine.FindAll(Function(v) v.ArbeitsauftragGUID = oArbAuf.ArbeitsauftragGUID)
                    ' Deletion is only offered when at least one appointment exists, and the
                    ' wording names a work order or a visit report depending on IstArbeitsauftrag.
                    If lstBereitsEingeplanteTermine.Count > 0 Then
                        If CdMsgBox.ShowMsg("Für diesen " & If(oArbAuf.IstArbeitsauftrag, "Arbeitsauftrag ", "Besuchsbericht ") & "wurden bereits Termine (Planungen) vorgenommen." & vbCrLf _
                                            & "Sollen diese gelöscht werden?",
                                            "Storno Arbeitsaufträge... ", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                            For Each oTermin As Common.VB.Data.Entities.ArbAufTermin In lstBereitsEingeplanteTermine
                                Dim strErrTerm As String = String.Empty
                                ' A new repository is created for each appointment; each delete is
                                ' keyed by that appointment's RecordNr.
                                Dim oTerminRepo As ArbAufTerminRepository = New ArbAufTerminRepository(AppSettings.DataAccess)
                                oTerminRepo.Delete(oTermin.RecordNr, strErrTerm)
                                ' A failed delete is reported, and the loop goes on with the next
                                ' appointment.
                                If Not String.IsNullOrEmpty(strErrTerm) Then
                                    CdMsgBox.ShowMsg(strErrTerm, "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)

                                End If
                            Next
                        End If
                    End If
                End If

                'UI - Ansicht aktualisieren:
                Refresh()

            End If


        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

#End Region

    Private Sub Evt_AppData_Einstellungen_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            ' The sender is cast to XAPMGlobalEinstellungen; any other sender makes CType throw
            ' into the Catch.
            Dim oEinst As XAPMGlobalEinstellungen = CType(sender, XAPMGlobalEinstellungen)
            'Datenbankupdate der geänderten Properties:
            If Not String.IsNullOrEmpty(e.PropertyName) Then
                ' The database update gets a one-element list, so only the property named by the
                ' event is written.
                Dim lstChangedProps As New List(Of String)
                lstChangedProps.Add(e.PropertyName)
                ' An empty or null PropertyName skips the update entirely.
                AppDataService.UpdateWinGALLENEXEinstellungen(oEinst, lstChangedProps)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Maps each selected document-type caption to its category code. For example,
    ''' {"Arbeitsaufträge", "Besuchsberichte", "Sonstige"} gives {"I03", "I19"}.
    ''' </summary>
    Private Function ConvertDokuTypToKategorieCodexID() As List(Of String)
        Try
            Dim lstCodexKatIDFiltered As New List(Of String)
            For Each oDokuFilter In Me._AuswahlDokuFilter
                Select Case oDokuFilter
                    Case "Arbeitsaufträge"
                        'DOKU_KATEGORIE_ARBEITSAUFTRAG_CODEX_ID = "I03"
                        lstCodexKatIDFiltered.Add("I03")
                    Case "Besuchsberichte"
                        'DOKU_KATEGORIE_BESUCHSBERICHT_CODEX_ID = "I19"
                        lstCodexKatIDFiltered.Add("I19")
                    ' Unknown captions are dropped; a caption listed twice yields its code twice.
                    Case Else
                        Continue For
                End Select
            Next
            Return lstCodexKatIDFiltered
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
            ' On an exception the error is shown and an empty list is returned.
            Return New List(Of String)
        End Try
    End Function


    Private Sub Evt_chkFunktionsleiste_CheckedChanged(sender As Object, e As RoutedEventArgs)
        Try
            ' IsChecked is a nullable Boolean, so only True opens the bar; False and Nothing both
            ' collapse it.
            If chkFunktionsleiste.IsChecked = True Then
                'Letzte bekannte Breite übernehmen:
                Dim iFleistenWidth As GridLength = New GridLength(530)
                Dim dblSaveWidth As Double = AppData.Einstellungen.MainWindowFunktionsleistenBreite
                ' Saved widths below 5 are ignored; a stored 3 therefore reopens the bar at 530.
                If dblSaveWidth >= 5.0 Then
                    iFleistenWidth = New GridLength(dblSaveWidth)
                End If
                colFunktionsleiste.Width = iFleistenWidth
            Else
                'Breite-Weite speichern und anschließend zuklappen:
                AppData.Einstellungen.MainWindowFunktionsleistenBreite = CInt(colFunktionsleiste.Width.Value)
                ' A width of 0 collapses the column while the stored width is kept for the next
                ' opening.
                colFunktionsleiste.Width = New GridLength(0)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    Private Sub Evt_chkMitarbeiterSelection_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is CheckBox Then
                ' The check box's Tag must hold the employee GUID; a Nothing Tag makes ToString
                ' throw into the Catch.
                Dim strMitarbSelGUID As String = CType(sender, CheckBox).Tag.ToString
                ' The grid's ItemsSource must be a List(Of MitarbeiterSelection); the entry is
                ' found by comparing the Tag with Mitarbeiter.MitarbeiterGUID.
                Dim oMitarbSelection As MitarbeiterSelection = CType(radgrdMitarbeiterZuordnung.ItemsSource, List(Of MitarbeiterSelection)).Find(Function(m) m.Mitarbeiter.MitarbeiterGUID = strMitarbSelGUID)
                If Not IsNothing(oMitarbSelection) Then
                    ' Only the IsChanged flag is set here; if no entry matches the GUID, nothing
                    ' is marked.
                    oMitarbSelection.IsChanged = True
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
End Class
