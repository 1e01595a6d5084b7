' Code-behind for the main window that plans work orders. It builds filter lists and header texts
' for processing status, document choice and category, and rebuilds the planner view models. It
' also turns orders dragged from the order grid onto a planner day into stored appointments.
' AddRemoveEventHandler wires the grid, the planner and DragDropDataConverter: the converter's
' UpdateAfterDragDrop event leads to validation, one TerminAdd per selected order and a status
' change to "geplant", while RefreshAfterDragDrop rebuilds the planners. The Set methods write the
' shared filter fields, and RefreshBearbStatusList reads _BearbStatusFilter back to set its check
' marks.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Threading
Imports Classes
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces
Imports Common.VB.Partials
Imports Common.VB.ViewModels
Imports CommonPlanBZP.DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data
Imports VB = Microsoft.VisualBasic

Partial Public Class Main
    Inherits System.Windows.Window
    Implements IViewStateManagerClient

    ''' <summary>
    ''' Builds a fresh collection on every call, one checkable entry per known processing status, so
    ''' the list always reflects the current AppData.BearbStatus values and the current filter.
    ''' </summary>
    Private Sub RefreshBearbStatusList()
        Dim lisProps As New ObservableCollection(Of CheckableListItem(Of String))

        For Each Bearbeitungsstatus As String In AppData.BearbStatus
            ' An entry is pre-checked only when its status text appears in _BearbStatusFilter;
            ' statuses missing from the filter start unchecked.
            Dim Props As New CheckableListItem(Of String)(Bearbeitungsstatus) With {
                .IsChecked = _BearbStatusFilter.Any(Function(x) x = Bearbeitungsstatus)
            }
            lisProps.Add(Props)
        Next

        lstBearbStatus.ItemsSource = lisProps
    End Sub

    Private Sub RefreshEinstellungen()
        ' The handler is removed before the reset, so the replaced settings object no longer
        ' reaches this window. It is then attached to whatever object AppData.Einstellungen yields
        ' after being set to Nothing.
        RemoveHandler AppData.Einstellungen.PropertyChanged, AddressOf Evt_AppData_Einstellungen_PropertyChanged
        AppData.Einstellungen = Nothing
        AddHandler AppData.Einstellungen.PropertyChanged, AddressOf Evt_AppData_Einstellungen_PropertyChanged
        'Einstellungen anhand der neuen Einstellungen updaten ...
        chkFunktionsleiste.IsChecked = colFunktionsleiste.Width.Value >= 5.0
        ' Writing the slider value here can raise ValueChanged, which writes the same week count
        ' back into the settings if that handler is attached at this point.
        radsldAnsicht.Value = AppData.Einstellungen.TerminPlanerAnsichtWochen
    End Sub

    Private Sub RefreshInfoText()
        ' Runs through the Background-priority dispatcher call in SetInfoText rather than
        ' directly.
        borHideProvideAppointmentsSoure.UpdateLayout()
    End Sub

    Private Sub RefreshRubrikList()
        ' The selection view model receives plain models rather than the wrappers in
        ' AppData.Rubriken.
        Dim lisRubriken = AppData.Rubriken.Select(Function(x) x.Model).ToList
        _RubrikSelectionVM.RefreshItemsSource(lisRubriken)
        ' Re-applies the filter from the selection the view model keeps after the refresh, so
        ' _RubrikFilter and the header stay in step with the rebuilt list.
        SetRubrikFilter(_RubrikSelectionVM.SelectedRubrikenGUIDs)
    End Sub

    Private Sub RefreshTerminPlaner()
        ' A new view model is created on each refresh instead of reloading the old one, using the
        ' current year and the planner's currently visible date range.
        radschedTerminPlaner.DataContext = New ViewModels.TerminPlanerViewModel(
                                                Year(Date.Today),
                                                radschedTerminPlaner.VisibleRange.Start,
                                                radschedTerminPlaner.VisibleRange.End,
                                                True, False, True)
        ' The employee planner gets a view model only when its row is at least 5 units high, so a
        ' collapsed row skips that load. It reuses the main planner's visible range so both show
        ' the same period.
        If rowMitarbeiter.Height.Value >= 5.0 Then radschedMitarbeiter.DataContext = New ViewModels.TerminPlanerViewModel(
                                                                                            Year(Date.Today),
                                                                                            radschedTerminPlaner.VisibleRange.Start,
                                                                                            radschedTerminPlaner.VisibleRange.End,
                                                                                            False, True, False)
    End Sub

    Private Sub SetAuswahlDokuFilter(plisAuswahl As List(Of String))
        _AuswahlDokuFilter.Clear()

        For Each strItem As String In plisAuswahl
            _AuswahlDokuFilter.Add(strItem)
        Next

        ' Header text depends only on the count: 0 gives "kein", exactly 2 gives the combined
        ' wording, and any other count joins the entries, e.g. a single "Besuchsberichte" is shown
        ' as is.
        txbAuswahlArbAufBesBerichtHeader.Text = If(plisAuswahl.Count = 0, "kein",
                                                    If(plisAuswahl.Count = 2, "Arbeitsaufträge und Besuchsberichte",
                                                    String.Join(", ", plisAuswahl)))
    End Sub

    Private Sub SetBearbStatusFilter(plisBearbStatus As List(Of String))
        _BearbStatusFilter.Clear()

        For Each strItem As String In plisBearbStatus
            _BearbStatusFilter.Add(strItem)
        Next

        ' "alle" appears when the count equals the number of known statuses. With 4 known statuses
        ' and 2 chosen, e.g. "ungeplant" and "geplant", the header reads "ungeplant, geplant".
        txbBearbStatusHeader.Text = If(plisBearbStatus.Count = 0, "kein",
                                        If(plisBearbStatus.Count = AppData.BearbStatus.Count, "alle",
                                        String.Join(", ", plisBearbStatus)))
    End Sub

    Private Sub SetInfoText(Optional pstrInfoText As String = "")
        ' An empty or omitted text hides the loading overlay; any other text shows it with that
        ' text.
        If pstrInfoText = String.Empty Then
            lblLoadingInfo.Content = String.Empty
            borHideProvideAppointmentsSoure.Visibility = Visibility.Collapsed
        Else
            lblLoadingInfo.Content = pstrInfoText
            borHideProvideAppointmentsSoure.Visibility = Visibility.Visible
        End If

        ' A synchronous Invoke at Background priority lets queued layout and render work of higher
        ' priority run first, so the overlay state is drawn before the caller continues.
        borHideProvideAppointmentsSoure.Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText), DispatcherPriority.Background, Nothing)
    End Sub

    Private Sub SetRubrikFilter(plisRubrikenGUIDs As List(Of String))
        ' Copies the GUID list, so later changes to the list the view model passed in do not alter
        ' the active filter.
        _RubrikFilter = New List(Of String)(plisRubrikenGUIDs)
        txbRubrikHeader.Text = _RubrikSelectionVM.SelectedRubrikenTitle
    End Sub

    Private Sub ShowArbAufPdfDokument(pstrArbAufGUID As String)
        ' An unknown order GUID finds nothing, and then no editor is opened.
        Dim ArbAuf As ViewModels.ArbeitsauftragViewModel = AppData.Arbeitsauftraege.Find(Function(x) x.ArbeitsauftragGUID = pstrArbAufGUID)
        If Not IsNothing(ArbAuf) Then
            AppSettings.DokuMan.DokumentEditorOeffnen(ArbAuf.DokumentGUID)
        End If
    End Sub

    Private Function TerminAdd(pArbAuf As ViewModels.ArbeitsauftragViewModel, pdatTermin As Date) As Boolean
        Dim Ret As Boolean

        Try
            ' An order may have at most one appointment per calendar day. Only the date part is
            ' compared, so 08:00 and 14:00 on the same day count as a duplicate.
            If Not IsNothing(AppData.Termine.Find(Function(x) x.ArbeitsauftragGUID = pArbAuf.ArbeitsauftragGUID AndAlso x.DatumZeit.Date = pdatTermin.Date)) Then
                Dim ArbAuf As ViewModels.ArbeitsauftragViewModel = AppData.Arbeitsauftraege.Find(Function(x) x.ArbeitsauftragGUID = pArbAuf.ArbeitsauftragGUID)
                If Not IsNothing(ArbAuf) Then
                    CdMsgBox.ShowMsg("Arbeitsauftrag: " & ArbAuf.AuftragKey & " (" & ArbAuf.Dokument?.Schlagworte & ") wurde bereits am: " & pdatTermin.ToString("dd.MM.yy") & " verplant.",
                                    "prüfe Mehrfachzuordnung...",
                                    MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                End If

                Ret = False
                Exit Function
            End If

            ' With FirstDayOfWeek.Sunday, Weekday returns 1 for Sunday and 7 for Saturday.
            ' Saturday is allowed only after the user answers Yes, while Sunday is always refused.
            If VB.DateAndTime.Weekday(pdatTermin, FirstDayOfWeek.Sunday) = 7 Then
                If CdMsgBox.ShowMsg("Wollen Sie den Auftrag für Samstag den: " & pdatTermin.ToString("dd.MM.yy") & " einplanen?",
                                    "prüfe Datum...",
                                    MessageBoxButton.YesNo, MessageBoxImage.Information, MessageBoxResult.None) <> MessageBoxResult.Yes Then
                    Ret = False
                    Exit Function
                End If
            ElseIf VB.DateAndTime.Weekday(pdatTermin, FirstDayOfWeek.Sunday) = 1 Then
                CdMsgBox.ShowMsg("bei dem ausgewählten Datum handelt es sich um einen Sonntag!",
                                    "prüfe Datum...",
                                    MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                Ret = False
                Exit Function
            End If

            ' Holidays are matched by date only, and any match refuses the appointment.
            Dim Feiertag As DataObjectFeiertag = AppData.Feiertage.Find(Function(x) x.Datum.Date = pdatTermin.Date)
            If Not IsNothing(Feiertag) Then
                CdMsgBox.ShowMsg("bei dem ausgewählten Datum handelt es sich um einen Feiertag!" & vbNewLine & "(" & Feiertag.Bezeichnung _
                                 & ")",
                                 "prüfe Datum...",
                                 MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)
                Ret = False
                Exit Function
            End If

            Dim strErrMsg As String = String.Empty
            ' The appointment GUID is generated here before the insert, so the same key can be
            ' used to read the stored row back.
            Dim Termin As New ArbAufTermin With {
                .ArbeitsauftragGUID = pArbAuf.ArbeitsauftragGUID,
                .DatumZeit = pdatTermin,
                .ArbAufTerminGUID = Guid.NewGuid.ToString
            }

            Dim ArbAufTerminRep As New Repositories.ArbAufTerminRepository(AppSettings.DataAccess)

            ' Failures are reported through strErrMsg instead of an exception, so the message text
            ' is checked right after the call.
            ArbAufTerminRep.Insert(Termin, strErrMsg)

            If Not String.IsNullOrEmpty(strErrMsg) Then
                'Fehler beim Speichern anzeigen
                CdMsgBox.ShowMsg("Fehler beim Speichern des Termins in der Datenbank", "Fehlermeldung...", strErrMsg, "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            Else
                'Termin wieder einlesen und in AppData.Termine durch neuen ersetzen:
                Termin = ArbAufTerminRep.GetByArbAufTerminGUID(Termin.ArbAufTerminGUID, strErrMsg)
                If IsNothing(Termin) Or Not String.IsNullOrEmpty(strErrMsg) Then
                    'Fehler beim Wiedereinlesen anzeigen
                    CdMsgBox.ShowMsg("Fehler beim Wiedereinlesen des Termins aus der Datenbank", "Fehlermeldung...", strErrMsg, "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Else
                    ' Only the row read back from the database is added to the in-memory list, so
                    ' AppData.Termine holds stored values rather than the locally built object.
                    AppData.Termine.Add(Termin)
                End If
            End If

            'nötigenfalls das zwischengespeicherte Dokuments-Suchergebnis invalidieren ...
            DropDokuments = Nothing

            ' True means the date checks passed and the save path ran. Save or re-read errors are
            ' shown to the user here and do not change the returned value.
            Ret = True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Ret = False
        End Try

        Return Ret
    End Function

    Public Sub New()
        InitializeComponent()
        ' The category selection view model is created after InitializeComponent, because it is
        ' bound to ucRubrikSelection, which must already exist.
        _RubrikSelectionVM = New ViewModels.RubrikSelectionViewModel
        ' Confirming a category selection collapses the category expander.
        AddHandler _RubrikSelectionVM.SelectionConfirmed, Sub() radexpRubrik.CollapseAll()
        ucRubrikSelection.DataContext = _RubrikSelectionVM
    End Sub

    ''' <summary>
    ''' Joins the drag source (order grid), the drop target (planner) and DragDropDataConverter's events to this window;
    ''' False detaches what True attached.
    ''' </summary>
    Private Sub AddRemoveEventHandler(pbolAddEventHandler As Boolean)
        ' AddHandler does not check for an existing subscription, so calling this with True twice
        ' without False in between attaches each handler twice.
        If pbolAddEventHandler Then
            Telerik.Windows.DragDrop.DragDropManager.AddDragInitializeHandler(radgrdArbeitsauftraege, AddressOf Evt_OnDragInitialize)
            Telerik.Windows.DragDrop.DragDropManager.AddGiveFeedbackHandler(radgrdArbeitsauftraege, AddressOf Evt_OnGiveFeedback)
            Telerik.Windows.DragDrop.DragDropManager.AddDragDropCompletedHandler(radgrdArbeitsauftraege, AddressOf Evt_OnDragCompleted)
            Telerik.Windows.DragDrop.DragDropManager.AddDropHandler(radschedTerminPlaner, AddressOf Evt_OnDrop)
            AddHandler DragDropDataConverter.UpdateAfterDragDrop, AddressOf Evt_UpdateAfterDropEvent
            AddHandler DragDropDataConverter.RefreshAfterDragDrop, AddressOf Evt_RefreshAfterDropEvent
            AddHandler chkFunktionsleiste.Checked, AddressOf Evt_chkFunktionsleiste_CheckedChanged
            AddHandler chkFunktionsleiste.Unchecked, AddressOf Evt_chkFunktionsleiste_CheckedChanged
            AddHandler radsldAnsicht.ValueChanged, AddressOf Evt_radsldAnsicht_ValueChanged
        Else
            Telerik.Windows.DragDrop.DragDropManager.RemoveDragInitializeHandler(radgrdArbeitsauftraege, AddressOf Evt_OnDragInitialize)
            Telerik.Windows.DragDrop.DragDropManager.RemoveGiveFeedbackHandler(radgrdArbeitsauftraege, AddressOf Evt_OnGiveFeedback)
            Telerik.Windows.DragDrop.DragDropManager.RemoveDragDropCompletedHandler(radgrdArbeitsauftraege, AddressOf Evt_OnDragCompleted)
            Telerik.Windows.DragDrop.DragDropManager.RemoveDropHandler(radschedTerminPlaner, AddressOf Evt_OnDrop)
            RemoveHandler DragDropDataConverter.UpdateAfterDragDrop, AddressOf Evt_UpdateAfterDropEvent
            RemoveHandler DragDropDataConverter.RefreshAfterDragDrop, AddressOf Evt_RefreshAfterDropEvent
            RemoveHandler chkFunktionsleiste.Checked, AddressOf Evt_chkFunktionsleiste_CheckedChanged
            RemoveHandler chkFunktionsleiste.Unchecked, AddressOf Evt_chkFunktionsleiste_CheckedChanged
            RemoveHandler radsldAnsicht.ValueChanged, AddressOf Evt_radsldAnsicht_ValueChanged
        End If
    End Sub

    Private Sub Evt_radsldAnsicht_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        ' CInt rounds to the nearest whole number, with halves going to the even neighbour: 3.4
        ' gives 3 and 2.5 gives 2.
        AppData.Einstellungen.TerminPlanerAnsichtWochen = CInt(radsldAnsicht.Value)
    End Sub

    ''' <summary>An appointment moved on the planner (sender: its ArbAufTermin): redraw.</summary>
    Private Sub Evt_RefreshAfterDropEvent(sender As Object, e As EventArgs)
        Try
            RefreshTerminPlaner()
            ' The sender must be an ArbAufTermin. Any other type makes the cast throw, and the
            ' Catch below shows that error.
            AlertInfo("Info Arbeitsauftrag...", "Auftrag verlegt auf: " & CType(sender, ArbAufTermin).DatumZeit.ToString("dd.MM.yyyy"), 3000, AlertScreenPosition.TopCenter)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Orders dropped on a day (sender: the day): each selected order, all of them "ungeplant", gets an appointment
    ''' (TerminAdd) and its document the status "geplant".
    ''' </summary>
    Private Sub Evt_UpdateAfterDropEvent(sender As Object, e As EventArgs)
        Try
            ' The sender must be a Date. The time part is kept and passed to TerminAdd as the
            ' appointment's time.
            Dim datTermin As Date = CType(sender, Date)
            Dim lisArbAuf = radgrdArbeitsauftraege.SelectedItems.Cast(Of ViewModels.ArbeitsauftragViewModel)().ToList()
            ' If an order has no document, Dokument?.BearbStatus yields Nothing, which VB compares
            ' as an empty string. Such an order therefore counts as not "ungeplant" and blocks the
            ' whole drop.
            Dim oNichtUngeplant = lisArbAuf.Find(Function(a) a.Dokument?.BearbStatus <> "ungeplant")
            If Not IsNothing(oNichtUngeplant) Then
                CdMsgBox.ShowMsg("Zuordnung ist nur bei ungeplanten Aufträgen zulässig!" & vbCrLf & "Der Bearbeitungsstatus des Auftrages: " & oNichtUngeplant.AuftragKey & " = " & oNichtUngeplant.Dokument?.BearbStatus & ".",
                                 "Statusänderung...", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If
            ' Orders are handled one by one. If TerminAdd refuses one of them, for example as a
            ' duplicate or on a holiday, that order is skipped and the others are still planned.
            For Each oArbAuf In lisArbAuf
                If TerminAdd(oArbAuf, datTermin) Then
                    If Not AppSettings.DokuMan.DokumentDatenAktualisieren(oArbAuf.DokumentGUID, "geplant") Then
                        CdMsgBox.ShowMsg("Statusänderung für Auftrag: " & oArbAuf.AuftragKey & " fehlgeschlagen!", "Statusänderung...",
                                         AppSettings.DokuMan.LastError, "Details:", MessageBoxButton.OK, MessageBoxImage.Error)
                    ElseIf Not IsNothing(oArbAuf.Dokument) Then
                        ' The in-memory document is set to "geplant" only after the document
                        ' manager accepted the status change, so local state does not run ahead of
                        ' the stored state.
                        oArbAuf.Dokument.BearbStatus = "geplant"
                    End If
                End If
            Next
            ' Refresh is called once after the loop, not once per order, even if some orders
            ' failed.
            Refresh()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

End Class
