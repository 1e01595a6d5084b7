' Drag-and-drop and scheduling event handling for the main window: as each row of the machine,
' vehicle and project-type grids loads, Telerik RadDragAndDropManager handlers are attached to it,
' so rows can be dragged but not dropped onto. The drag-query handlers put the row's data item
' into the drag payload, store it in _DropFahrzeugMaschine or _DropProjektArt and set
' AppSettings.DropEventFromDataGrid; the drag-info handlers then build the cue text. Schedule-view
' handlers record the resource name and past-dated appointment before an edit and attach the
' AppointmentEdited handler at most once through the _EventHandlerIsActive flag. A one-shot
' LayoutUpdated handler scrolls the overview to a project resource, and a helper compares a
' phase's staff against its post-calculated staff list.
Imports System.Data.SqlClient
Imports System.Windows
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.DragDrop

Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls.Charting
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows

Imports Microsoft.Win32
Imports Telerik.Windows.Documents
Imports CommonPlanBZP.DataObjects
Imports Microsoft.VisualBasic.FileIO


Imports System.Web

Partial Public Class Main
    Inherits System.Windows.Window

#Region "Events"

    ''' <summary>
    ''' Builds the drag cue for a machine-grid row; the cue is assigned even when the row item is
    ''' not a FahrzeugMaschine, in which case it shows no text.
    ''' </summary>
    Private Sub Event_radgrdMaschinen_OnDragInfo(sender As Object, args As Telerik.Windows.Controls.DragDrop.DragDropEventArgs)
        Try
            If TypeOf args.Options.Source Is GridViewRow Then
                Dim visualCue = RadDragAndDropManager.GenerateVisualCue()

                ' Select Case on a Boolean acts as an If here: only the True branch fills in the
                ' cue text from the item's Bezeichnung.
                Select Case TypeOf args.Options.Source.DataContext Is DataObjects.FahrzeugMaschine   'Maschine
                    Case True
                        Dim drag_Data As DataObjects.FahrzeugMaschine = args.Options.Source.DataContext
                        visualCue.Content = "Gerätezuordnung " & drag_Data.Bezeichnung & "..."
                End Select


                args.Options.DragCue = visualCue

            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdMaschinen_OnDragInfo()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same cue logic as the machine grid, differing only in the label text, because both grids
    ''' bind FahrzeugMaschine items.
    ''' </summary>
    Private Sub Event_radgrdFahrzeuge_OnDragInfo(sender As Object, args As Telerik.Windows.Controls.DragDrop.DragDropEventArgs)
        Try
            If TypeOf args.Options.Source Is GridViewRow Then
                Dim visualCue = RadDragAndDropManager.GenerateVisualCue()

                Select Case TypeOf args.Options.Source.DataContext Is DataObjects.FahrzeugMaschine   'Maschine
                    Case True
                        Dim drag_Data As DataObjects.FahrzeugMaschine = args.Options.Source.DataContext
                        visualCue.Content = "Fahrzeugzuordnung " & drag_Data.Bezeichnung & "..."
                End Select


                args.Options.DragCue = visualCue

            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdFahrzeuge_OnDragInfo()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Drag cue for project-type rows, labelled with the ProjektArt's Bezeichnung.
    ''' </summary>
    Private Sub Event_radgrdProjektArten_OnDragInfo(sender As Object, args As Telerik.Windows.Controls.DragDrop.DragDropEventArgs)
        Try
            If TypeOf args.Options.Source Is GridViewRow Then
                Dim visualCue = RadDragAndDropManager.GenerateVisualCue()

                Select Case TypeOf args.Options.Source.DataContext Is DataObjects.ProjektArt  'Projektart
                    Case True
                        Dim drag_Data As DataObjects.ProjektArt = args.Options.Source.DataContext
                        visualCue.Content = "Projektart " & drag_Data.Bezeichnung & "..."
                End Select

                args.Options.DragCue = visualCue

            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdProjektArten_OnDragInfo()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Drop-info handlers for all three grids react only to DropComplete and take no further action
    ''' in this class.
    ''' </summary>
    Private Sub Event_radgrdMaschinen_OnDropInfo(sender As Object, args As Telerik.Windows.Controls.DragDrop.DragDropEventArgs)
        Try
            If args.Options.Status = DragStatus.DropComplete Then

            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdMaschinen_OnDropInfo()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radgrdFahrzeuge_OnDropInfo(sender As Object, args As Telerik.Windows.Controls.DragDrop.DragDropEventArgs)
        Try
            If args.Options.Status = DragStatus.DropComplete Then

            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdFahrzeuge_OnDropInfo()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


    Private Sub Event_radgrdProjektArten_OnDropInfo(sender As Object, args As Telerik.Windows.Controls.DragDrop.DragDropEventArgs)
        Try
            If args.Options.Status = DragStatus.DropComplete Then

            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdProjektArten_OnDropInfo()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Drag query for machine rows: answering True lets the drag start, and during
    ''' QueryContinueDrag the dragged item is handed over as payload and kept for later drop
    ''' handling.
    ''' </summary>
    Private Sub Event_radgrdMaschinen_OnDragQuery(sender As Object, args As Telerik.Windows.Controls.DragDrop.DragDropQueryEventArgs)
        Try
            If TypeOf args.Options.Source Is GridViewRow Then
                args.QueryResult = True
                If args.Options.Status = DragStatus.QueryContinueDrag Then
                    If Not IsNothing(args.Source) Then
                        ' args.Source is the element raising the event, so the payload is its
                        ' DataContext, whereas the stored field takes the DataContext of
                        ' Options.Source, the dragged row.
                        args.Options.Payload = CType(args.Source, FrameworkElement).DataContext
                        ' Machine and vehicle drags both write this same field, so it holds
                        ' whichever FahrzeugMaschine was dragged last.
                        _DropFahrzeugMaschine = args.Options.Source.DataContext
                        ' Flags that the current drag began in a data grid, letting code outside
                        ' this class tell grid drops from other drags.
                        AppSettings.DropEventFromDataGrid = True
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdMaschinen_OnDragQuery()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Identical to the machine drag query; only the grid it is attached to differs.
    ''' </summary>
    Private Sub Event_radgrdFahrzeuge_OnDragQuery(sender As Object, args As Telerik.Windows.Controls.DragDrop.DragDropQueryEventArgs)
        Try
            If TypeOf args.Options.Source Is GridViewRow Then
                args.QueryResult = True
                If args.Options.Status = DragStatus.QueryContinueDrag Then
                    If Not IsNothing(args.Source) Then
                        args.Options.Payload = CType(args.Source, FrameworkElement).DataContext
                        _DropFahrzeugMaschine = args.Options.Source.DataContext
                        AppSettings.DropEventFromDataGrid = True
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdFahrzeuge_OnDragQuery()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Project-type variant: the dragged item goes to _DropProjektArt instead of
    ''' _DropFahrzeugMaschine.
    ''' </summary>
    Private Sub Event_radgrdProjektarten_OnDragQuery(sender As Object, args As Telerik.Windows.Controls.DragDrop.DragDropQueryEventArgs)
        Try
            If TypeOf args.Options.Source Is GridViewRow Then
                args.QueryResult = True
                If args.Options.Status = DragStatus.QueryContinueDrag Then
                    If Not IsNothing(args.Source) Then
                        args.Options.Payload = CType(args.Source, FrameworkElement).DataContext
                        _DropProjektArt = args.Options.Source.DataContext
                        AppSettings.DropEventFromDataGrid = True
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdProjektarten_OnDragQuery()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Drop query: the drop is allowed only when the target under the pointer is itself a
    ''' GridViewRow; any other destination sets QueryResult to False and the drop is refused.
    ''' </summary>
    Private Sub Event_radgrdMaschinen_OnDropQuery(sender As Object, args As Telerik.Windows.Controls.DragDrop.DragDropQueryEventArgs)
        Try
            If TypeOf args.Options.Source Is Telerik.Windows.Controls.GridView.GridViewRow Then
                args.QueryResult = TypeOf args.Options.Destination Is Telerik.Windows.Controls.GridView.GridViewRow
                Dim dat = TryCast(args.Options.Destination, GridViewRow)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdMaschinen_OnDropQuery()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Same destination rule as the machine grid's drop query.
    ''' </summary>
    Private Sub Event_radgrdFahrzeuge_OnDropQuery(sender As Object, args As Telerik.Windows.Controls.DragDrop.DragDropQueryEventArgs)
        Try
            If TypeOf args.Options.Source Is Telerik.Windows.Controls.GridView.GridViewRow Then
                args.QueryResult = TypeOf args.Options.Destination Is Telerik.Windows.Controls.GridView.GridViewRow
                Dim dat = TryCast(args.Options.Destination, GridViewRow)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdFahrzeuge_OnDropQuery()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same destination rule for project-type rows.
    ''' </summary>
    Private Sub Event_radgrdProjektArten_OnDropQuery(sender As Object, args As Telerik.Windows.Controls.DragDrop.DragDropQueryEventArgs)
        Try
            If TypeOf args.Options.Source Is Telerik.Windows.Controls.GridView.GridViewRow Then
                args.QueryResult = TypeOf args.Options.Destination Is Telerik.Windows.Controls.GridView.GridViewRow
                Dim dat = TryCast(args.Options.Destination, GridViewRow)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdProjektArten_OnDropQuery()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs for every row container the three grids load, so handlers are registered per row rather
    ''' than per grid; the sender decides which grid's set is attached.
    ''' </summary>
    Private Sub Event_radgrdMaschinenFahrzeugeProjektarten_RowLoaded(sender As Object, e As RowLoadedEventArgs) Handles radgrdMaschinen.RowLoaded, radgrdFahrzeuge.RowLoaded, radgrdProjektArten.RowLoaded
        Try
            If TypeOf e.Row Is Telerik.Windows.Controls.GridView.GridViewRow Then
                ' Rows can act as a drag source but not as a drop target, so dragging between rows
                ' of these grids is never accepted there.
                RadDragAndDropManager.SetAllowDrag(TryCast(e.Row, DependencyObject), True)
                RadDragAndDropManager.SetAllowDrop(TryCast(e.Row, DependencyObject), False)
                ' Reference comparison against the grid fields picks the handler set; a sender
                ' matching none of the three leaves the row with drag enabled but no handlers.
                If sender Is radgrdMaschinen Then
                    RadDragAndDropManager.AddDragQueryHandler(TryCast(e.Row, DependencyObject), AddressOf Event_radgrdMaschinen_OnDragQuery)   'Wenn DragDrop rotes Kreuz zeigen soll, weil kein gültiges Ziel erreicht ist
                    RadDragAndDropManager.AddDragInfoHandler(TryCast(e.Row, DependencyObject), AddressOf Event_radgrdMaschinen_OnDragInfo)
                    RadDragAndDropManager.AddDropQueryHandler(TryCast(e.Row, DependencyObject), AddressOf Event_radgrdMaschinen_OnDropQuery)
                    RadDragAndDropManager.AddDropInfoHandler(TryCast(e.Row, DependencyObject), AddressOf Event_radgrdMaschinen_OnDropInfo)

                ElseIf sender Is radgrdFahrzeuge Then
                    RadDragAndDropManager.AddDragQueryHandler(TryCast(e.Row, DependencyObject), AddressOf Event_radgrdFahrzeuge_OnDragQuery)   'Wenn DragDrop rotes Kreuz zeigen soll, weil kein gültiges Ziel erreicht ist
                    RadDragAndDropManager.AddDragInfoHandler(TryCast(e.Row, DependencyObject), AddressOf Event_radgrdFahrzeuge_OnDragInfo)
                    RadDragAndDropManager.AddDropQueryHandler(TryCast(e.Row, DependencyObject), AddressOf Event_radgrdFahrzeuge_OnDropQuery)  'Prüfung on Drop erlaubt ist
                    RadDragAndDropManager.AddDropInfoHandler(TryCast(e.Row, DependencyObject), AddressOf Event_radgrdFahrzeuge_OnDropInfo)
                ElseIf sender Is radgrdProjektArten Then
                    RadDragAndDropManager.AddDragQueryHandler(TryCast(e.Row, DependencyObject), AddressOf Event_radgrdProjektarten_OnDragQuery)   'Wenn DragDrop rotes Kreuz zeigen soll, weil kein gültiges Ziel erreicht ist
                    RadDragAndDropManager.AddDragInfoHandler(TryCast(e.Row, DependencyObject), AddressOf Event_radgrdProjektArten_OnDragInfo)
                    RadDragAndDropManager.AddDropQueryHandler(TryCast(e.Row, DependencyObject), AddressOf Event_radgrdProjektArten_OnDropQuery)
                    RadDragAndDropManager.AddDropInfoHandler(TryCast(e.Row, DependencyObject), AddressOf Event_radgrdProjektArten_OnDropInfo)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radgrdMaschinenFahrzeuge_RowLoaded()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the toolbar checkbox in step with the panel; the pinned state, not the visibility
    ''' value carried in the event, decides the checkbox.
    ''' </summary>
    Private Sub Event_radpanFunktionsleiste_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles radpanFunktionsleiste.IsVisibleChanged
        Try
            If radpanFunktionsleiste.IsPinned = True Then
                chkFunktionsleiste.IsChecked = True
            Else
                chkFunktionsleiste.IsChecked = False
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radpanFunktionsleiste_IsVisibleChanged()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' LayoutUpdated fires after every layout pass, so this handler is meant to run once after
    ''' being attached elsewhere and scrolls the schedule to the project held in
    ''' _strPrjNrBringIntoView.
    ''' </summary>
    Private Sub Event_radSchedProjektÜbersicht_LayoutUpdated(sender As Object, e As EventArgs)
        Try
            ' Detaching first ensures that the scroll below, which itself triggers layout, does
            ' not re-enter this handler endlessly.
            RemoveHandler radSchedProjektÜbersicht.LayoutUpdated, AddressOf Event_radSchedProjektÜbersicht_LayoutUpdated

            ' A zero-length slot at the start of the visible range carries no time change, so the
            ' scroll moves only to the resource row.
            Dim newSlot As New Slot(radSchedProjektÜbersicht.VisibleRange.Start, radSchedProjektÜbersicht.VisibleRange.Start)
            ' The resource is matched by name _strPrjNrBringIntoView and by the resource type
            ' "Projekt".
            newSlot.Resources.Add(New Resource(_strPrjNrBringIntoView, "Projekt"))
            radSchedProjektÜbersicht.ScrollIntoView(newSlot, True)

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radSchedProjektÜbersicht_LayoutUpdated()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub


    ''' <summary>
    ''' Raised by CustomDragDropBehavior after a drop; the RaiseMyEvent flag is checked and cleared
    ''' before any work so each raised signal is processed once.
    ''' </summary>
    Public Sub Event_AfterAppointmentEdited(app As Telerik.Windows.Controls.ScheduleView.Appointment) Handles CustomDragDropBehavior.StartAppointmentEditingAfterDrop
        Try
            If Global.CustomDragDropBehavior.RaiseMyEvent = True Then
                Global.CustomDragDropBehavior.RaiseMyEvent = False

                ' The resource name is recorded only for appointments with exactly one resource;
                ' otherwise _strResNameBeforeEdit keeps its earlier value.
                If app.Resources.Count = 1 Then
                    Dim res As Telerik.Windows.Controls.IResource = app.Resources(0)
                    _strResNameBeforeEdit = res.ResourceName
                End If
                AfterAppointmentEdited(app)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_AfterAppointmentEdited()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Captures state before an edit so AppointmentEdited can compare afterwards.
    ''' </summary>
    Private Sub Event_radSchedProjektÜbersicht_AppointmentEditing(sender As Object, e As AppointmentEditingEventArgs) Handles radSchedProjektÜbersicht.AppointmentEditing
        Try
            ' Appointments whose Url contains "[G]" cannot be edited; cancelling here stops the
            ' edit before any state is recorded. A non-Appointment item makes DirectCast throw and
            ' ends in the message box.
            If DirectCast(e.Appointment, Telerik.Windows.Controls.ScheduleView.Appointment).Url.Contains("[G]") = True Then
                e.Cancel = True
                Exit Sub
            End If

            _appBeforeEditing = Nothing
            ' Only appointments starting before today are remembered, e.g. one starting yesterday
            ' is kept while one starting today leaves _appBeforeEditing as Nothing.
            If e.Appointment.Start < DateTime.Today Then
                _appBeforeEditing = e.Appointment
            Else
                _appBeforeEditing = Nothing
            End If

            ' Attaches the AppointmentEdited handler on the first edit; later calls do nothing
            ' while the flag is set.
            EnableEventHandler()
            If e.Appointment.Resources.Count = 1 Then
                Dim res As Telerik.Windows.Controls.IResource = DirectCast(e.Appointment, Telerik.Windows.Controls.ScheduleView.Appointment).Resources(0)
                _strResNameBeforeEdit = res.ResourceName
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radSchedProjektÜbersicht_AppointmentEditing()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The _EventHandlerIsActive flag prevents attaching the same handler twice, which would make
    ''' AppointmentEdited run twice per edit.
    ''' </summary>
    Private Sub EnableEventHandler()
        If _EventHandlerIsActive = False Then
            AddHandler radSchedProjektÜbersicht.AppointmentEdited, AddressOf Event_radSchedProjektÜbersicht_AppointmentEdited
            _EventHandlerIsActive = True
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of EnableEventHandler; clearing the flag allows a later edit to attach the
    ''' handler again.
    ''' </summary>
    Private Sub DisableEventHandler()
        If _EventHandlerIsActive = True Then
            RemoveHandler radSchedProjektÜbersicht.AppointmentEdited, AddressOf Event_radSchedProjektÜbersicht_AppointmentEdited
            _EventHandlerIsActive = False
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Returns True when the phase identified by pstrBZPGUID has an assigned staff member missing
    ''' from its post-calculated staff list (MitarbeiterNachkalk, separated by ';').
    ''' </summary>
    Private Function CheckWechselBesetzungBauphase(pstrBZPGUID As String) As Boolean
        Try
            ' The phase is looked up by URL in the cached AppSettings.ProjektÜbersichtBauphasen
            ' list; when none matches, the result is False.
            Dim prjBauphase As CommonPlanBZP.DataObjects.Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(x) x.URL = pstrBZPGUID)
            If Not IsNothing(prjBauphase) Then
                ' String.Split always yields at least one element, so the check below passes
                ' whenever a phase is found, even for an empty list.
                Dim arrMitarbeiter As String() = prjBauphase.MitarbeiterNachkalk.Split(";"c)
                If arrMitarbeiter.Length > 0 Then   'Bauphase hat nachkalkulierte Mitarbeiter
                    'Mitarbeiter laden
                    Dim listMitarbeiter As List(Of String) = BZPData.ProjektData.GetResourcesMitarbeiterFromBZPGUID(prjBauphase.URL)
                    ' Example: MitarbeiterNachkalk "12;15" with resources 12, 9999, 20 returns
                    ' True at 20; with resources 12 and 15 the loop ends and False is returned.
                    For Each strMitarbeiter As String In listMitarbeiter
                        ' Entries equal to "9999" are never compared and cannot cause a True
                        ' result.
                        If strMitarbeiter = "9999" Then
                            Continue For
                        End If
                        If Array.IndexOf(arrMitarbeiter, strMitarbeiter) < 0 Then
                            Return True
                        End If
                    Next
                End If
            End If
            Return False
        Catch ex As Exception
            ' After the message box the function reaches its end without Return, so it yields the
            ' Boolean default False.
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.CheckWechselBesetzungBauphase()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

End Class
