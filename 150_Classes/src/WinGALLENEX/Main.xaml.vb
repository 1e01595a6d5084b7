' Code-behind for a planning window that ties a grid of work orders to an appointment planner and
' to a second scheduler of employees. Dragging selected orders from the grid onto the planner goes
' through DragDropDataConverter, which raises UpdateAfterDragDrop with the drop date for new
' orders or RefreshAfterDragDrop with an ArbAufTermin for a moved one. The handlers then create
' appointments, set the order documents to "geplant" and refresh the views. When the employee
' assignment grid loads, it combines NaKa wage values with planner project data for the selected
' appointment into one selection list. Built-in scheduler dialogs and edits are cancelled, and the
' window does that work itself. AddRemoveEventHandler attaches and detaches the drag-drop and
' control handlers in matching pairs.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Xml.Serialization
Imports Common.VB.Architecture
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports Common.VB.Enumerables
Imports Common.VB.Interfaces
Imports Common.VB.Security
Imports Common.VB.Utils
Imports CommonPlanBZP.Classes
Imports Dokumentenmanagement.API
Imports Microsoft.Win32
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.DragDrop
Imports WinGALLENEX.Classes
Imports WinGALLENEX.Enums
Imports WinGALLENEX.ViewModels
Imports WinGALLENEX.Views

Namespace WinGALLENEX
Partial Public Class Main
    Inherits System.Windows.Window
    Implements IViewStateManagerClient


#Region "Private Properties"

    Private _AuswahlDokuFilter As List(Of String) = New List(Of String)
    Private _BearbStatusFilter As List(Of String) = New List(Of String)
    Private _RubrikFilter As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Created in the constructor and set as DataContext of ucRubrikSelection; its
    ''' SelectionConfirmed event collapses the Rubrik panel.
    ''' </summary>
    Private _RubrikSelectionVM As RubrikSelectionViewModel
    ''' <summary>
    ''' Written by the grid's Searched handler with the latest search text.
    ''' </summary>
    Private _BufferSearchString As String = String.Empty

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to these controls; assigning another
    ''' object to one of these fields moves those Handles subscriptions to the new object.
    ''' </summary>
    Friend WithEvents radexpRubrik As RadPanelBarItem
    Friend WithEvents ucRubrikSelection As RubrikSelection
    Friend WithEvents radgrdArbeitsauftraege As RadGridView
    Friend WithEvents radschedTerminPlaner As RadScheduleView
    Friend WithEvents radgrdMitarbeiterZuordnung As RadGridView
    Friend WithEvents txbInfoMitarbeiterZuordnung As TextBlock
    Friend WithEvents radbtnMitarbeiterZuordnungOK As RadButton
    Friend WithEvents radschedMitarbeiter As RadScheduleView
    Friend WithEvents chkFunktionsleiste As CheckBox
    Friend WithEvents radsldAnsicht As RadSlider


#End Region


#Region "Events"

    ''' <summary>
    ''' Selects the row under the pointer on right mouse button up, so actions that use the grid
    ''' selection apply to the clicked row. With Shift or Ctrl held, the row is added to the current
    ''' selection; otherwise it replaces the selection.
    ''' </summary>
    Private Sub Evt_radgrdArbeitsauftraege_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs) Handles radgrdArbeitsauftraege.MouseRightButtonUp

        ' ParentOfType walks up from the element that was clicked to its row; a click outside any
        ' row gives Nothing and leaves the selection unchanged.
        Dim GridRow As GridViewRow = TryCast(e.OriginalSource, FrameworkElement).ParentOfType(Of GridViewRow)()
        If GridRow IsNot Nothing Then
            Dim AZV As ArbeitsauftragViewModel = CType(GridRow.Item, ArbeitsauftragViewModel)
            If Keyboard.IsKeyDown(Key.LeftShift) Or Keyboard.IsKeyDown(Key.RightShift) Or Keyboard.IsKeyDown(Key.LeftCtrl) Or Keyboard.IsKeyDown(Key.RightCtrl) Then
                radgrdArbeitsauftraege.SelectedItems.Add(AZV)
            Else
                radgrdArbeitsauftraege.SelectedItems.Clear()
                radgrdArbeitsauftraege.SelectedItems.Add(AZV)
            End If

        End If

    End Sub

    Private Sub Evt_radgrdArbeitsauftraege_Searched(sender As Object, e As GridViewSearchedEventArgs) Handles radgrdArbeitsauftraege.Searched

        Try

            ' Only stores the text; the grid performs the filtering itself.
            _BufferSearchString = e.SearchText

        Catch ex As Exception

            CdMsgBox.ShowErr(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Each time the assignment grid loads, it rebuilds its rows for the appointment currently
    ''' selected in the planner. If no appointment is selected, the grid keeps its previous
    ''' ItemsSource.
    ''' </summary>
    Private Sub Evt_radgrdMitarbeiterZuordnung_Loaded(sender As Object, e As RoutedEventArgs) Handles radgrdMitarbeiterZuordnung.Loaded

        Try

            If TypeOf sender Is RadGridView Then

                ' Sender = radgrdMitarbeiterZuordnung

                ' Bestimmen des Termin (GALLENEX-Termin: Appointment)
                Dim mAmm As List(Of Mitarbeiter)
                Dim appSelected As Appointment = CType(radschedTerminPlaner.SelectedAppointment, Appointment)

                If Not IsNothing(appSelected) Then

                    Dim strKst As String = String.Empty
                    Dim blnIsAuftragKst As Boolean = False
                    Dim ds As DataSet = Nothing
                    Dim dsProjektDaten As DataSet = Nothing

                    ' Bestimmen des Arbeitsauftrages
                    Dim AuftragsKey As String = String.Empty
                    ' If strKst is still empty after this call, ds and dsProjektDaten stay
                    ' Nothing. In that case every active employee is listed as unassigned, without
                    ' NaKa wage values and with LockStatus True.
                    GetAuftragFromAppointment(strKst, blnIsAuftragKst, AuftragsKey)

                    ' Lohnwerte des Auftrages aus NaKa ermitteln
                    If Not String.IsNullOrEmpty(strKst) Then

                        ' Drops the time of day from the appointment start. Both queries below
                        ' then cover that single day, because the same date is passed as start and
                        ' end.
                        Dim dat As New Date(DatePart(DateInterval.Year, appSelected.Start), DatePart(DateInterval.Month, appSelected.Start), DatePart(DateInterval.Day, appSelected.Start))
                        Dim strErr As String = String.Empty

                        ' Bestimmen des der verrechneten Lohnwerte aus NaKa
                        ds = PlanBZPData.GetDataLohnwerteZeitraum(dat, dat, strErr, strKst, blnIsAuftragKst)
                        ' A reported error is shown, but the method goes on with whatever ds
                        ' holds, so the list is still built.
                        If Not String.IsNullOrEmpty(strErr) Then

                            CdMsgBox.ShowMsg(strErr, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)

                        End If

                        ' Bestimmen der zugeordneten Mitarbeiter im Auftrag aus Planer
                        strErr = String.Empty


                        dsProjektDaten = PlanBZPData.GetDataProjektDatenZeitraum(strErr, strKst, blnIsAuftragKst, dat, dat, True)
                        If Not String.IsNullOrEmpty(strErr) Then

                            CdMsgBox.ShowMsg(strErr, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)

                        End If

                    End If


                    ' bestimme alle Mitarbeiter die in der Tagesplanung aktiv sind
                    Dim MitarbeiterListe As List(Of Mitarbeiter) = AppData.Mitarbeiter.FindAll(Function(f) f.AktivInPlanBZP = True)

                    ' Sortiere nach Mitarbeiternamen
                    mAmm = MitarbeiterListe.OrderBy(Function(fc As Mitarbeiter) fc.Name1).ToList()

                    ' Erstelle Liste mit Mitarbeiter- und Auswahlinfos
                    Dim Auswahl As New List(Of MitarbeiterSelection)
                    ' One MitarbeiterSelection is built per employee who is active in PlanBZP, in
                    ' Name1 order. Every line of infoText after the first is preceded by vbCrLf.
                    For Each ma As Mitarbeiter In mAmm

                        Dim infoText As String = String.Empty

                        ' Bestimmung Arbeitsauftrag in NaKa bereits gesperrt
                        Dim blnLock As Boolean = True

                        ' beinhaltet NaKa Lohnwerte für einen Auftrag ?
                        Dim blnLohnwerteInNaKa As Boolean = False
                        ' ist der MA in der Tagesplanung einem Arbeitsauftrag zugeordnet ?
                        Dim blnIsMaZugeordnet As Boolean = False
                        ' blnLock starts True and is cleared only when NaKa holds wage rows for
                        ' this employee on that day. For example, an employee whose RecordNr
                        ' appears in ds gets LohnwerteNaKa True, LockStatus False and the info
                        ' line "Lohnwerte in NaKa!".
                        If Not IsNothing(ds) AndAlso ds.Tables(0).Rows.Count > 0 Then

                            ' Matches on RecordNr, given as a quoted string literal in the
                            ' DataTable filter expression.
                            Dim StrFilter As String = "MitarbeiterRecNr = '" & ma.RecordNr.ToString & "'"
                            If ds.Tables(0).Select(StrFilter).Count > 0 Then

                                blnLohnwerteInNaKa = True
                                blnLock = False
                                If Not String.IsNullOrEmpty(infoText) Then infoText &= vbCrLf
                                infoText &= "Lohnwerte in NaKa!"

                            End If

                        End If


                        Dim VermMont As Boolean = False
                        Dim NachMont As Boolean = False

                        If Not IsNothing(dsProjektDaten) AndAlso dsProjektDaten.Tables(0).Rows.Count > 0 Then

                            ' Planner rows are matched on Nummer, a different key from the
                            ' RecordNr used for the NaKa rows above.
                            Dim StrFilter As String = "Nummer = '" & ma.Nummer & "'"
                            Dim Rows() As DataRow = dsProjektDaten.Tables(0).Select(StrFilter)
                            If Rows.Count > 0 Then

                                ' Only Rows(0) supplies the BL, TL, VM and NM flags, so further
                                ' rows for the same Nummer add nothing to infoText.
                                blnIsMaZugeordnet = True
                                If Not String.IsNullOrEmpty(infoText) Then infoText &= vbCrLf
                                infoText &= "Zuordnung in der Tagesplanung (Planer)"

                                ' Bauleiter
                                If CBool(Rows(0).Item("BL")) Then
                                    infoText &= vbCrLf & "BAULEITER"
                                End If

                                ' Techn. Leiter
                                If CBool(Rows(0).Item("TL")) Then
                                    infoText &= vbCrLf & "TECHN. LEITER"
                                End If

                                ' Monteurstatus
                                VermMont = CBool(Rows(0).Item("VM"))
                                NachMont = CBool(Rows(0).Item("NM"))


                            End If

                        End If

                        ' IsSelected starts as the current planner assignment and IsChanged as
                        ' False, which is the unchanged starting point for later edits. VMContent
                        ' and NMContent show "VM" or "NM" when set and "-" otherwise.
                        Dim selMA As New MitarbeiterSelection With {.Mitarbeiter = ma,
                                                                    .IsSelected = blnIsMaZugeordnet,
                                                                    .IsChanged = False,
                                                                    .VM = VermMont,
                                                                    .NM = NachMont,
                                                                    .VMContent = If(VermMont = True, "VM", "-"),
                                                                    .NMContent = If(NachMont = True, "NM", "-"),
                                                                    .LohnwerteNaKa = blnLohnwerteInNaKa,
                                                                    .LockStatus = blnLock,
                                                                    .InfoText = infoText}
                        Auswahl.Add(selMA)

                    Next

                    ' treffe die Selektierten oben anstellen
                    Auswahl = Auswahl.OrderByDescending(Function(f) f.IsSelected).ThenBy(Function(f) f.Mitarbeiter.Name1).ToList

                    ' The sort above uses OrderByDescending on a Boolean, which puts True before
                    ' False, so assigned employees come first with each group ordered by Name1.
                    ' The past-date test compares with midnight today: an appointment starting
                    ' today at 07:00 stays editable, while one from yesterday at 23:00 is locked.
                    With radgrdMitarbeiterZuordnung

                        .ItemsSource = Auswahl
                        ' nur in der Vergangenheit können die Zuordnungen nicht mehr verändert werden
                        .IsEnabled = If(appSelected.Start < Date.Today, False, True)

                        ' nur in der Vergangenheit können die Zuordnungen nicht mehr verändert werden
                        ' (OK Button gesperrt)
                        radbtnMitarbeiterZuordnungOK.IsEnabled = If(appSelected.Start < Date.Today, False, True)

                        ' Infotext anzeigen wenn Termin in Vergangenheit
                        txbInfoMitarbeiterZuordnung.Visibility = If(appSelected.Start < Date.Today, Visibility.Visible, Visibility.Collapsed)

                        ' Scrolls to the first row, which is the first assigned employee if there
                        ' is one.
                        .ScrollIndexIntoView(0)

                    End With

                End If

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Context menu delete for the appointment selected in the planner. It does nothing when no
    ''' appointment is selected.
    ''' </summary>
    Private Sub Evt_radmnuElement_Delete_Click(sender As Object, e As RadRoutedEventArgs)

        Try

            If Not IsNothing(radschedTerminPlaner.SelectedAppointment) Then

                Dim app As Appointment = CType(radschedTerminPlaner.SelectedAppointment, Appointment)
                AppointmentDelete(app)

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the Rubrik submenu from AppData.Rubriken on every click, so it always reflects the
    ''' current list. The first entry, "ohne Zuordnung", passes Nothing to clear the assignment, and
    ''' each further entry passes its own rubrik and shows that rubrik's colour as background.
    ''' </summary>
    Private Sub Evt_radmnuElement_Rubrik_Click(sender As Object, e As RadRoutedEventArgs)

        Try

            If TypeOf sender Is RadMenuItem Then

                Dim menu As RadMenuItem = CType(sender, RadMenuItem)
                menu.Items.Clear()
                ' einen Eintrag ohne Zuordnung hinzufügen
                menu.Items.Add(New RadMenuItem With {.Header = "ohne Zuordnung",
                                                     .Background = Brushes.White,
                                                     .Command = New DelegateCommand(Sub(obj)

                                                                                        Cmd_MenuItemEditRubrikClickFromSchedule(Nothing)

                                                                                    End Sub)})

                For Each rubrik In AppData.Rubriken

                    menu.Items.Add(New RadMenuItem With {.Header = rubrik.Bezeichnung,
                                                         .Background = rubrik.FarbeBrush,
                                                         .Command = New DelegateCommand(Sub(obj)

                                                                                            Cmd_MenuItemEditRubrikClickFromSchedule(rubrik)

                                                                                        End Sub)})

                Next

                ' Opens the submenu right after it has been filled so the entries appear without a
                ' second click.
                menu.IsSubmenuOpen = True
                menu = Nothing

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Closing the window through the menu follows the same path as any other close.
    ''' </summary>
    Private Sub Evt_radmnuitmBeenden_Click(sender As Object, e As RadRoutedEventArgs)

        Me.Close()

    End Sub


    ''' <summary>
    ''' Keeps the employee scheduler read-only by cancelling every deletion and marking the event
    ''' handled.
    ''' </summary>
    Private Sub Evt_radschedMitarbeiter_AppointmentDeleting(sender As Object, e As AppointmentDeletingEventArgs)
        e.Cancel = True
        e.Handled = True
    End Sub


    ''' <summary>
    ''' Cancels any edit in the employee scheduler.
    ''' </summary>
    Private Sub Evt_radschedMitarbeiter_AppointmentEditing(sender As Object, e As AppointmentEditingEventArgs)
        e.Cancel = True
    End Sub


    ''' <summary>
    ''' Suppresses every dialog of the employee scheduler.
    ''' </summary>
    Private Sub Evt_radschedMitarbeiter_ShowDialog(sender As Object, e As ShowDialogEventArgs) Handles radschedMitarbeiter.ShowDialog

        Try

            e.Cancel = True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Deletion goes through AppointmentDelete, the same method the context menu uses. The
    ''' scheduler's own removal is then cancelled, so the view changes only through that method.
    ''' </summary>
    Private Sub Evt_radschedTerminPlaner_AppointmentDeleting(sender As Object, e As AppointmentDeletingEventArgs)

        Try

            Dim app As Appointment = CType(e.Appointment, Appointment)
            AppointmentDelete(app)
            e.Cancel = True
            e.Handled = True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub


    Private Sub Evt_radschedTerminPlaner_AppointmentEditing(sender As Object, e As AppointmentEditingEventArgs) Handles radschedTerminPlaner.AppointmentEditing
        e.Cancel = True
    End Sub


    ''' <summary>
    ''' Replaces scheduler dialogs. The edit dialog of an appointment opens the PDF of its work
    ''' order instead. A SchedulerDialogViewModel dialog is answered with True without being shown.
    ''' Dialogs of any other type are left as they are.
    ''' </summary>
    Private Sub Evt_radschedTerminPlaner_ShowDialog(sender As Object, e As ShowDialogEventArgs) Handles radschedTerminPlaner.ShowDialog

        Try

            If TypeOf e.DialogViewModel Is AppointmentDialogViewModel Then

                If Not IsNothing(radschedTerminPlaner.SelectedAppointment) Then

                    Dim app As Appointment = CType(radschedTerminPlaner.SelectedAppointment, Appointment)
                    ' The appointment's Url carries the value compared with TerminGUID to find the
                    ' matching Termin, whose ArbeitsauftragGUID selects the document.
                    Dim AuftragGUID As String = app.Url
                    Dim tmpTermin = AppData.Termine.Find(Function(f) f.TerminGUID = AuftragGUID)
                    If Not IsNothing(tmpTermin) Then

                        ShowArbAufPdfDokument(tmpTermin.ArbeitsauftragGUID)

                    End If

                End If

                ' Cancelled whether or not a document was found, so the built-in appointment
                ' dialog never opens.
                e.Cancel = True

            ElseIf TypeOf e.DialogViewModel Is SchedulerDialogViewModel Then

                e.DefaultDialogResult = True
                e.Cancel = True

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Keeps the employee scheduler on the same date as the planner when the planner is scrolled.
    ''' </summary>
    Private Sub Evt_radschedTerminPlaner_VisibleRangeChanged(sender As Object, e As EventArgs) Handles radschedTerminPlaner.VisibleRangeChanged

        If Not IsNothing(radschedTerminPlaner) And Not IsNothing(radschedMitarbeiter) Then

            radschedMitarbeiter.CurrentDate = radschedTerminPlaner.CurrentDate

        End If

    End Sub


    Private Sub Evt_radsldAnsicht_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))

        Try

            ' CInt rounds to the nearest even number at .5, so a slider value of 2.5 stores 2
            ' weeks and 3.5 stores 4.
            AppData.Einstellungen.TerminPlanerAnsichtWochen = CInt(radsldAnsicht.Value)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Raised after an existing appointment has been dragged to another day. The planner is
    ''' reloaded first, and a notice showing the new date in dd.MM.yyyy format is displayed for 3000
    ''' ms.
    ''' </summary>
    Private Sub Evt_RefreshAfterDropEvent(Sender As Object, e As EventArgs)

        Try

            If TypeOf Sender Is ArbAufTermin Then

                RefreshTerminPlaner()

                Dim TerminObj As ArbAufTermin = CType(Sender, ArbAufTermin)
                AlertInfo("Info Arbeitsauftrag...", "Auftrag verlegt auf: " & TerminObj.DatumZeit.ToString("dd.MM.yyyy"), 3000, AlertScreenPosition.TopCenter)

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Subscribed in the constructor to the view model's SelectionConfirmed event.
    ''' </summary>
    Private Sub Evt_RubrikSelectionVM_SelectionConfirmed(sender As Object, e As EventArgs)

        Try
            ' Invoked when the OK-Button of the RubrikSelection Window has been pressed
            ' In this case we have to collapse the Root TreeViewItem of the Rubrik Filter Items

            radexpRubrik.CollapseAll()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Raised after selected work orders have been dropped on the planner, with the target date as
    ''' Sender. The check runs over the whole selection first and then schedules each order.
    ''' </summary>
    Private Sub Evt_UpdateAfterDropEvent(Sender As Object, e As EventArgs)

        Try

            If TypeOf Sender Is Date Then

                Dim dat As Date = CType(Sender, Date)

                ' bestimmt die ausgewählten Dokumente im Grid (Drag)Drop-Source
                Dim Liste As List(Of ArbeitsauftragViewModel) = radgrdArbeitsauftraege.SelectedItems.Cast(Of ArbeitsauftragViewModel)().ToList()

                ' prüft alle gezogenen Dokumente, dass der Status = ungeplant ist
                ' sonst wird der weitere Schritt (Statussetzung) verweigert
                For Each az As ArbeitsauftragViewModel In Liste

                    ' If an order has no Dokument, the null-conditional gives Nothing, which VB
                    ' compares as an empty string, so that order is rejected too.
                    If az.Dokument?.BearbStatus <> "ungeplant" Then

                        CdMsgBox.ShowMsg("Zuordnung ist nur bei ungeplanten Aufträgen zulässig!" & vbCrLf _
                                         & "Der Bearbeitungsstatus des Auftrages: " & az.AuftragKey & " = " & az.Dokument?.BearbStatus & ".",
                                         "Statusänderung...",
                                         MessageBoxButton.OK,
                                         MessageBoxImage.Error)

                        ' One order that is not "ungeplant" cancels the whole drop before any
                        ' appointment is created for any order in the selection.
                        Exit Sub

                    End If

                Next

                ' Dokumentstatus der gezogenen Dokumente auf Geplant setzen
                For Each az As ArbeitsauftragViewModel In Liste

                    ' Termin aufnehmen und Status der gezogenen Dokumente aktualisieren
                    If TerminAdd(az, dat) = True Then

                        ' The document status is changed only after TerminAdd returns True. If the
                        ' change fails, LastError is shown, the appointment added by TerminAdd
                        ' stays in place, and the next order is processed.
                        If Not AppSettings.DokuMan.DokumentDatenAktualisieren(az.DokumentGUID, "geplant") Then

                            CdMsgBox.ShowMsg("Statusänderung für Auftrag: " & az.AuftragKey & " fehlgeschlagen!",
                                             "Statusänderung...",
                                             AppSettings.DokuMan.LastError,
                                             "Details:",
                                             MessageBoxButton.OK,
                                             MessageBoxImage.Error)

                        Else

                            If Not IsNothing(az.Dokument) Then

                                ' Also updates the in-memory document so the grid shows "geplant"
                                ' after the Refresh below without another status lookup.
                                az.Dokument.BearbStatus = "geplant"

                            End If

                            AlertInfo("Info Arbeitsauftrag...", "der Auftrag: " & az.AuftragKey & " (" & az.Dokument?.Schlagworte & ") wurde für den: " & dat.ToString("dd.MM.yy") & " terminiert.", 3000, AlertScreenPosition.TopCenter)

                        End If

                    End If

                Next

                ' refresh Grid da Daten aktualisiert
                Refresh()

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub


#End Region

#Region "Constructor"

    ''' <summary>
    ''' InitializeComponent has to run first, because ucRubrikSelection is used right after it. The
    ''' handler is attached before the view model is bound.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist erforderlich für den Designer.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _RubrikSelectionVM = New RubrikSelectionViewModel
        AddHandler _RubrikSelectionVM.SelectionConfirmed, AddressOf Evt_RubrikSelectionVM_SelectionConfirmed
        ucRubrikSelection.DataContext = _RubrikSelectionVM

    End Sub

#End Region

#Region "Handles Eventhandler"

    ''' <summary>
    ''' Attaches (True) or detaches (False) all handlers in matching pairs. RemoveHandler works here
    ''' only because each pair names the same method through AddressOf. The DragDropDataConverter
    ''' events are reached through the type name, so the window stays subscribed to them until this
    ''' is called with False. Calling it twice with True subscribes every handler twice.
    ''' </summary>
    Private Sub AddRemoveEventHandler(pbolAddEventHandler As Boolean)

        Try

            If pbolAddEventHandler Then

                ' Add DragDrop Eventhandler
                Telerik.Windows.DragDrop.DragDropManager.AddDragInitializeHandler(radgrdArbeitsauftraege, AddressOf Me.Evt_OnDragInitialize)
                Telerik.Windows.DragDrop.DragDropManager.AddGiveFeedbackHandler(radgrdArbeitsauftraege, AddressOf Me.Evt_OnGiveFeedback)
                Telerik.Windows.DragDrop.DragDropManager.AddDragDropCompletedHandler(radgrdArbeitsauftraege, AddressOf Me.Evt_OnDragCompleted)
                ' The planner is the only drop target registered here; the grid registers the
                ' start of the drag, the feedback and the completion.
                Telerik.Windows.DragDrop.DragDropManager.AddDropHandler(radschedTerminPlaner, AddressOf Me.Evt_OnDrop)
                ' Add event handler
                AddHandler DragDropDataConverter.UpdateAfterDragDrop, AddressOf Evt_UpdateAfterDropEvent
                ' RefreshAfterDragDrop handles a moved appointment and UpdateAfterDragDrop handles
                ' new orders from the grid; see the two handlers above.
                AddHandler DragDropDataConverter.RefreshAfterDragDrop, AddressOf Evt_RefreshAfterDropEvent
                ' Add event handler
                AddHandler chkFunktionsleiste.Checked, AddressOf Evt_chkFunktionsleiste_CheckedChanged
                ' Checked and Unchecked share one handler, which reacts to both states of the
                ' check box.
                AddHandler chkFunktionsleiste.Unchecked, AddressOf Evt_chkFunktionsleiste_CheckedChanged
                ' Add event handler
                AddHandler radsldAnsicht.ValueChanged, AddressOf Evt_radsldAnsicht_ValueChanged

            Else

                ' Remove DragDrop Eventhandler
                Telerik.Windows.DragDrop.DragDropManager.RemoveDragInitializeHandler(radgrdArbeitsauftraege, AddressOf Me.Evt_OnDragInitialize)
                Telerik.Windows.DragDrop.DragDropManager.RemoveGiveFeedbackHandler(radgrdArbeitsauftraege, AddressOf Me.Evt_OnGiveFeedback)
                Telerik.Windows.DragDrop.DragDropManager.RemoveDragDropCompletedHandler(radgrdArbeitsauftraege, AddressOf Me.Evt_OnDragCompleted)
                Telerik.Windows.DragDrop.DragDropManager.RemoveDropHandler(radschedTerminPlaner, AddressOf Me.Evt_OnDrop)
                ' Remove event handler
                RemoveHandler DragDropDataConverter.UpdateAfterDragDrop, AddressOf Evt_UpdateAfterDropEvent
                RemoveHandler DragDropDataConverter.RefreshAfterDragDrop, AddressOf Evt_RefreshAfterDropEvent
                ' Remove event handler
                RemoveHandler chkFunktionsleiste.Checked, AddressOf Evt_chkFunktionsleiste_CheckedChanged
                RemoveHandler chkFunktionsleiste.Unchecked, AddressOf Evt_chkFunktionsleiste_CheckedChanged
                ' Remove event handler
                RemoveHandler radsldAnsicht.ValueChanged, AddressOf Evt_radsldAnsicht_ValueChanged

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub


#End Region


End Class
End Namespace
