' Hosts a planning view in which a Telerik project grid feeds a Telerik schedule view of
' construction phases (Bauphase) that are assigned to columns (Kolonne). Every phase is kept in
' the shared list ProjektÜbersichtBauphasen and is matched to its appointment by URL. Before an
' edit, a dialog or a delete can go ahead, the phase is checked against wage values already
' recorded in the post-calculation and against KO_Index. After each accepted change, the same
' sequence runs: Main.ReCalc, then BZPData.ProjektData.SetDataProjekt, then a fresh
' ViewModelKolonnenÜbersicht as DataContext, then Main.AuslastungUpdatePro for the visible range.
' Dragging a grid row stores the project in the shared DropProjekt, and a pipe-delimited message
' raised by DragDropDataConverter.UpdateAfterDragDrop is handled in UpdateAfterDropEvent. Editing
' takes two steps: AppointmentEditing validates the phase and then subscribes a one-shot
' AppointmentEdited handler, which calls AfterAppointmentEdited.
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.DragDrop
Imports Telerik.Windows.Controls.GridView
Imports Common.VB.Dialogs.CdMsgBox

Partial Public Class Kolonnenplanung

    ''' <summary>
    ''' Shared backing field, so every instance of this control sees the same schedule view through
    ''' radschedKPlan; it is assigned only through that property's setter.
    ''' </summary>
    Private Shared _radschedKPlan As RadScheduleView

    Sub New()
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Shared across all instances; OnDragInitialize sets it when a ProjektAuswahl row is dragged,
    ''' and SaveDataKolonne resets it to Nothing once the phase has been added.
    ''' </summary>
    Private Shared _DropProjekt As DataObjects.ProjektAuswahl
    Public Shared Property DropProjekt As DataObjects.ProjektAuswahl
        Set(value As DataObjects.ProjektAuswahl)
            _DropProjekt = value
        End Set
        Get
            Return _DropProjekt
        End Get

    End Property


    ''' <summary>
    ''' schaut nach ob für die im Zeitraum befindlichen Mitarbeiter bereits Lohnwerte aus der Nachkalkulation vorhanden sind.
    ''' </summary>
    Private Sub Event_radschedKolonnenÜbersicht_AppointmentEditing(sender As Object, e As AppointmentEditingEventArgs) Handles radschedKolonnenÜbersicht.AppointmentEditing
        Try

            ' The appointment is mapped back to its phase by URL; when no phase matches, x is
            ' Nothing, both checks are skipped and only the Edited subscription below takes place.
            Dim x As CommonPlanBZP.DataObjects.Bauphase = ProjektÜbersichtBauphasen.Find(Function(fc) (fc.URL = CType(e.Appointment, Appointment).Url))
            'Wenn der Beginn vor Heute liegt
            If CType(e.Appointment, Appointment).Start < Date.Today Then
                ' This check runs only for appointments that start before today: a positive result
                ' from the post-calculation check over the phase's stored Beginn–Ende, with today
                ' as the reference date, blocks the edit.
                If Not IsNothing(x) Then
                    Dim datStartNK As Date = Date.Today
                    Dim datEndNK As Date = DateBauphaseEnde(x.Beginn, x.Dauer, x.SamstagArbeit)
                    Dim intError As Integer = BZPData.ProjektData.CheckNachkalkulationMitarbeiterAusPlaner(x.PrjNr, x.Reparatur, x.Beginn, x.Ende, datStartNK, 0)
                    If intError > 0 Then
                        MessageBox.Show("Für den betroffenen Zeitraum und die zugeordneten Mitarbeiter wurden für das Projekt: " & x.PrjNr & " bereits Lohnwerte in der Nachkalkulation erfasst." & vbCrLf &
                                        "Dadurch dürfen nachträglich keine Änderungen mehr in der Bauphase vorgenommen werden.", "Prüfe Lohnwerte aus der Nachkalkulation", MessageBoxButton.OK, MessageBoxImage.Information)
                        e.Cancel = True
                        Exit Sub
                    End If
                End If
            End If

            If Not IsNothing(x) Then
                ' A KO_Index of 0 marks a phase from the standard planning, as the message states,
                ' so it may not be edited from this column view.
                If x.KO_Index = 0 Then
                    MessageBox.Show("Diese Bauphase wurde nicht über die Kolonnenplanung erstellt und kann nur über die Standardplanung verändert werden.", "Info Kolonnenplanung...", MessageBoxButton.OK, MessageBoxImage.Information)
                    e.Cancel = True
                    Exit Sub
                End If
            End If
            ' Subscribing here instead of with Handles means AfterAppointmentEdited runs only for
            ' edits that passed both checks above; the handler removes itself when it first fires.
            AddHandler radschedKolonnenÜbersicht.AppointmentEdited, AddressOf Event_radschedKolonnenÜbersicht_AppointmentEdited
        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    Public Sub Event_radschedKolonnenÜbersicht_AppointmentEdited(sender As Object, e As AppointmentEditedEventArgs)
        Try
            ' Removing the handler first makes it one-shot, so a later edit has to pass
            ' AppointmentEditing again before it is processed.
            RemoveHandler radschedKolonnenÜbersicht.AppointmentEdited, AddressOf Event_radschedKolonnenÜbersicht_AppointmentEdited
            AfterAppointmentEdited(CType(e.Appointment, Appointment))
        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub


    ''' <summary>
    ''' Normalises the edited dates, moves a weekend start to Monday on request, rejects shortening
    ''' or moving a phase over days that already have wage values, then writes Beginn and Dauer back
    ''' and refreshes the calculation, storage, view and utilisation.
    ''' </summary>
    Private Sub AfterAppointmentEdited(app As Telerik.Windows.Controls.ScheduleView.Appointment)
        Try

            Dim obj As Appointment = app
            Dim x As CommonPlanBZP.DataObjects.Bauphase = ProjektÜbersichtBauphasen.Find(Function(fc) (fc.URL = obj.Url))
            'wenn das Ende um 00:00 Uhr des nächsten Tages ist, 1 Tag abziehen
            'Bsp.: wenn als Endzeit der aktuelle Tag 00:00 Uhr festgelegt wurde...
            Dim intHour As Integer = DatePart(DateInterval.Hour, obj.End)
            ' Both branches leave End at midnight of the last working day. For example, an end of
            ' day 5 at 00:00 becomes day 4 at 00:00, and an end of day 5 at 14:00 becomes day 5 at
            ' 00:00.
            If intHour = 0 Then
                obj.End = DateAdd(DateInterval.Day, -1, obj.End)
            Else
                obj.End = New Date(obj.End.Year, obj.End.Month, obj.End.Day, 0, 0, 0)
            End If
            ' With Sunday as the first day, Weekday returns 1 for Sunday and 7 for Saturday, which
            ' are the values of FirstDayOfWeek.Sunday and FirstDayOfWeek.Saturday, so these
            ' comparisons work. Start and End are shifted together (+2 from Saturday, +1 from
            ' Sunday), so the length stays the same.
            Dim intWeekDay As Integer = Weekday(app.Start, FirstDayOfWeek.Sunday)
            If intWeekDay = FirstDayOfWeek.Saturday Then
                If MessageBox.Show("Beginn der Bauphase fällt auf einen Samstag." & vbCrLf &
                                    "Soll der Beginn auf Montag der Folgewoche verlegt werden?", "Verlegung der Bauphase...",
                                    MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    obj.Start = DateAdd(DateInterval.Day, 2, obj.Start)
                    obj.End = DateAdd(DateInterval.Day, 2, obj.End)
                End If
            ElseIf Weekday(app.Start, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Sunday Then
                If MessageBox.Show("Beginn der Bauphase fällt auf einen Sonntag." & vbCrLf &
                                    "Soll der Beginn auf Montag der Folgewoche verlegt werden?", "Verlegung der Bauphase...",
                                    MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    obj.Start = DateAdd(DateInterval.Day, 1, obj.Start)
                    obj.End = DateAdd(DateInterval.Day, 1, obj.End)
                End If
            End If

            'Differenz zwischen Beginn und Ende ermitteln
            Dim intDiff As Integer = GetDauer(obj.Start, obj.End, False)
            ' intDiff is derived from the normalised and possibly shifted dates, and below it
            ' becomes the new Dauer.
            If Not IsNothing(x) Then
                ' Finds the days the phase gives up. With an old range of day 10–20, a new End of
                ' day 17 checks days 18–20, and a new Start of day 13 checks days 10–12. Only one
                ' of these cases is checked, and a shortened end takes priority.
                Dim bolVSBeginn As Boolean = False
                Dim intError As Integer = 0
                Dim bolCheckMitarbeiter As Boolean = False
                Dim datStartNK As Date
                Dim datEndNk As Date
                'MA verkürtz ODER wird weiter nach vorn geschoben!
                If obj.End < x.Ende Then
                    datStartNK = DateAdd(DateInterval.Day, 1, obj.End)
                    datEndNk = x.Ende
                    bolCheckMitarbeiter = True
                ElseIf obj.Start > x.Beginn Then
                    datStartNK = (x.Beginn)
                    datEndNk = DateAdd(DateInterval.Day, -1, obj.Start)
                    bolCheckMitarbeiter = True
                End If
                If bolCheckMitarbeiter Then
                    Dim datRef As Date = Date.Today
                    Dim intMitarbeiter As Integer = 0
                    ' intMitarbeiter is passed in and read afterwards. A positive intError means
                    ' wage values exist in the period that was given up.
                    intError = BZPData.ProjektData.CheckNachkalkulationMitarbeiterAusPlaner(x.PrjNr, x.Reparatur, datStartNK, datEndNk, datRef, intMitarbeiter)
                    Dim strTxt As String = String.Empty
                    If intError > 0 Then
                        ' The message names a single day when only one day is given up, and a
                        ' range otherwise.
                        If datStartNK = datEndNk Then
                            strTxt = "Die Veränderung der Bauphase ist nicht zulässig da am: " & datStartNK.ToString("dd.MM.") & " Lohnwerte in der Nachkalkulation vorliegen."
                        Else
                            strTxt = "Die Veränderung der Bauphase ist nicht zulässig da im Zeitraum: " & datStartNK.ToString("dd.MM.") & "-" & datEndNk.ToString("dd.MM.") & " Lohnwerte in der Nachkalkulation vorliegen."
                        End If
                        MessageBox.Show(strTxt, "Prüfe Lohnwerte...", MessageBoxButton.OK, MessageBoxImage.Error)
                        ' x has not been changed yet, so rebuilding the view model from the list
                        ' puts the dragged appointment back where it was.
                        radschedKolonnenÜbersicht.DataContext = New ViewModelKolonnenÜbersicht(ProjektÜbersichtBauphasen, "")
                        Exit Sub
                    ElseIf intMitarbeiter > 0 Then
                        strTxt = "Für diese Bauphase wurden bereits Mitarbeiter zugeordnet." & vbCrLf &
                                    "Falls die Bauphase verschoben wird, gehen die Mitarbeiterzuordnungen (für neue Tage) verloren und werden mit Vorplanungsmitarbeitern neu besetzt." & vbCrLf &
                                    "Bereits erfasste Lohnwerte (Nachkalkulation) gehen dadurch NICHT verloren."
                        MessageBox.Show(strTxt, "Prüfe Mitarbeiterzuordnung...", MessageBoxButton.OK, MessageBoxImage.Error)
                    End If
                End If
                ' Only Beginn and Dauer are written back; ReCalc for the project follows, and then
                ' the data is stored with SetDataProjekt.
                x.Beginn = obj.Start
                Dim bolMitarbeiterNew As Boolean = False
                ' Staff is restored only when the phase got longer, for example a Dauer of 5
                ' becoming 7, and only after the data has been stored.
                If intDiff > x.Dauer Then bolMitarbeiterNew = True
                x.Dauer = intDiff
                CType(My.Application.MainWindow, Main).ReCalc(x.PrjNr, x.Reparatur)
                BZPData.ProjektData.SetDataProjekt(x.PrjNr, x.Reparatur, False)
                If bolMitarbeiterNew Then
                    BZPData.ProjektData.RestoreKolonneMitarbeiterAfterChanged(x)
                End If
                radschedKolonnenÜbersicht.DataContext = New ViewModelKolonnenÜbersicht(ProjektÜbersichtBauphasen, "")
                Dim datStart As Date = radschedKolonnenÜbersicht.VisibleRange.Start
                ' One day is taken off VisibleRange.End, so the utilisation range ends one day
                ' earlier; the same bound is used wherever AuslastungUpdatePro is called from this
                ' control.
                Dim datEnd As Date = DateAdd(DateInterval.Day, -1, radschedKolonnenÜbersicht.VisibleRange.End)
                CType(My.Application.MainWindow, Main).AuslastungUpdatePro(ProjektÜbersichtBauphasen, datStart, datEnd)
            End If
        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    ''' <summary>
    ''' Replaces the schedule view's built-in dialogs. Phases from the standard planning and phases
    ''' with wage values are blocked, and edit or view requests are passed to Main.BauphaseEdit.
    ''' </summary>
    Private Sub Event_radschedKolonnenÜbersicht_ShowDialog(sender As Object, e As ShowDialogEventArgs) Handles radschedKolonnenÜbersicht.ShowDialog
        Try

            Dim objApp As Appointment = CType(CType(sender, RadScheduleView).SelectedAppointment, Appointment)
            ' SelectedAppointment can be Nothing, for example when a new slot is clicked; in that
            ' case x stays Nothing and the checks are skipped.
            Dim x As CommonPlanBZP.DataObjects.Bauphase = If(IsNothing(objApp), Nothing, ProjektÜbersichtBauphasen.Find(Function(fc) (fc.URL = objApp.Url)))
            If Not IsNothing(x) Then
                ' Unlike in AppointmentEditing, standard-planning phases are cancelled here
                ' without any message.
                If x.KO_Index = 0 Then
                    e.Cancel = True
                    Exit Sub
                End If
                Dim datStartNK As Date = Date.Today
                Dim datEndNK As Date = DateBauphaseEnde(x.Beginn, x.Dauer, x.SamstagArbeit)
                Dim intError As Integer = BZPData.ProjektData.CheckNachkalkulationMitarbeiterAusPlaner(x.PrjNr, x.Reparatur, x.Beginn, x.Ende, datStartNK, 0)
                If intError > 0 Then
                    MessageBox.Show("Für den betroffenen Zeitraum und die zugeordneten Mitarbeiter wurden für das Projekt: " & x.PrjNr & " bereits Lohnwerte in der Nachkalkulation erfasst." & vbCrLf &
                                    "Dadurch dürfen nachträglich keine Änderungen mehr in der Bauphase vorgenommen werden.", "Prüfe Lohnwerte aus der Nachkalkulation", MessageBoxButton.OK, MessageBoxImage.Information)
                    e.Cancel = True
                    Exit Sub
                End If

            End If

            If TypeOf e.DialogViewModel Is AppointmentDialogViewModel Then
                Dim dlg As AppointmentDialogViewModel = CType(e.DialogViewModel, AppointmentDialogViewModel)
                ' Edit and view modes open the application's own phase editor, identified by URL.
                ' Every other appointment dialog mode is cancelled, so appointments cannot be
                ' created from the schedule view itself.
                If dlg.ViewMode = AppointmentViewMode.Edit Or dlg.ViewMode = AppointmentViewMode.View Then
                    e.Cancel = True
                    Dim url As String = objApp.Url
                    CType(My.Application.MainWindow, Main).BauphaseEdit(url, False)
                Else
                    e.Cancel = True
                End If
            ElseIf TypeOf e.DialogViewModel Is SchedulerDialogViewModel Then
                ' Setting a default result together with Cancel skips the control's own
                ' confirmation dialog; deletion asks its own question in AppointmentDeleting.
                e.DefaultDialogResult = True
                e.Cancel = True
            End If

        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    ''' <summary>
    ''' Blocks the delete when wage values exist, asks for confirmation with the appointment body,
    ''' and then removes the phase from the list, removes its resources and stores the project.
    ''' </summary>
    Private Sub Event_radschedKolonnenÜbersicht_AppointmentDeleting(sender As Object, e As AppointmentDeletingEventArgs) Handles radschedKolonnenÜbersicht.AppointmentDeleting
        Try

            Dim objApp As Appointment = CType(e.Appointment, Appointment)
            Dim x As CommonPlanBZP.DataObjects.Bauphase = ProjektÜbersichtBauphasen.Find(Function(fc) (fc.URL = objApp.Url))
            If Not IsNothing(x) Then
                Dim datStartNK As Date = Date.Today
                Dim datEndNK As Date = DateBauphaseEnde(x.Beginn, x.Dauer, x.SamstagArbeit)
                Dim intError As Integer = BZPData.ProjektData.CheckNachkalkulationMitarbeiterAusPlaner(x.PrjNr, x.Reparatur, x.Beginn, x.Ende, datStartNK, 0)
                If intError > 0 Then
                    MessageBox.Show("Für den betroffenen Zeitraum und die zugeordneten Mitarbeiter wurden für das Projekt: " & x.PrjNr & " bereits Lohnwerte in der Nachkalkulation erfasst." & vbCrLf &
                                    "Dadurch dürfen nachträglich keine Änderungen mehr in der Bauphase vorgenommen werden.", "Prüfe Lohnwerte aus der Nachkalkulation", MessageBoxButton.OK, MessageBoxImage.Information)
                    e.Cancel = True
                    ' Handled is set together with Cancel so that the schedule view does not go on
                    ' to remove the appointment.
                    e.Handled = True
                    Exit Sub
                End If
            End If
            If MessageBox.Show(objApp.Body & " löschen?", "Bauphase löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then
                e.Cancel = True
                e.Handled = True
            Else
                ' Removal happens in this order: the shared list first, then the resources tied to
                ' the phase URL, then SetDataProjekt, which gets True here but False after edits.
                ProjektÜbersichtBauphasen.Remove(x)
                BZPData.ProjektData.DeleteResources(x.URL, True, True, "", 0)
                BZPData.ProjektData.SetDataProjekt(x.PrjNr, x.Reparatur, True)
                radschedKolonnenÜbersicht.DataContext = New ViewModelKolonnenÜbersicht(ProjektÜbersichtBauphasen, "")
                Dim datStart As Date = radschedKolonnenÜbersicht.VisibleRange.Start
                Dim datEnd As Date = DateAdd(DateInterval.Day, -1, radschedKolonnenÜbersicht.VisibleRange.End)
                CType(My.Application.MainWindow, Main).AuslastungUpdatePro(ProjektÜbersichtBauphasen, datStart, datEnd)
            End If
        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    ''' <summary>
    ''' Keeps the main window's utilisation and its date pickers in line with the range shown in the
    ''' schedule.
    ''' </summary>
    Private Sub Event_radschedKolonnenÜbersicht_VisibleRangeChanged(sender As Object, e As EventArgs) Handles radschedKolonnenÜbersicht.VisibleRangeChanged
        Try
            ' Exits in the designer, before a main window exists and before Main has finished
            ' loading, because Main's members are used below.
            If DesignerProperties.GetIsInDesignMode(New DependencyObject()) Then
                Exit Sub
            End If
            If IsNothing(My.Application.MainWindow) Then Exit Sub
            If CType(System.Windows.Application.Current.MainWindow, Main)._bolMainLoaded = False Then Exit Sub
            Dim datStart As Date = radschedKolonnenÜbersicht.VisibleRange.Start
            Dim datEnd As Date = DateAdd(DateInterval.Day, -1, radschedKolonnenÜbersicht.VisibleRange.End)
            CType(My.Application.MainWindow, Main).AuslastungUpdatePro(ProjektÜbersichtBauphasen, datStart, datEnd)
            ' The pickers get the same start and reduced end that were passed to
            ' AuslastungUpdatePro.
            CType(My.Application.MainWindow, Main).raddtpAuslastungVon.SelectedDate = datStart
            CType(My.Application.MainWindow, Main).raddtpAuslastungBis.SelectedDate = datEnd
        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub

    Private Sub Event_btnSuchbegriffLöschen_Click(sender As Object, e As RoutedEventArgs)

        ' Clearing the text raises TextChanged, which resets the grid filter.
        txtSuchbegriff.Text = String.Empty
    End Sub

    Private Sub Event_txtSuchbegriff_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs)

        Try

            Try

                ' Every keystroke updates the one shared filter descriptor; the grid re-filters
                ' through the descriptor registered in CustomFilterDescriptor.
                CustomFilterDescriptor.FilterValue = txtSuchbegriff.Text
            Catch ex As Exception
                ShowErr(ex, "", MessageBoxButton.OK)
            End Try
            ' Focus is returned to the text box after the filter has been updated.
            txtSuchbegriff.Focus()
        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private _CustomFilterDescriptorProjekte As CustomFilterDescriptor
    ''' <summary>
    ''' Created on first access from the grid's data columns and added to its FilterDescriptors only
    ''' that once; later accesses return the same instance.
    ''' </summary>
    Public ReadOnly Property CustomFilterDescriptor As CustomFilterDescriptor
        Get
            If _CustomFilterDescriptorProjekte Is Nothing Then
                _CustomFilterDescriptorProjekte = New CustomFilterDescriptor(radgrdProjekte.Columns.OfType(Of GridViewDataColumn)())
                radgrdProjekte.FilterDescriptors.Add(_CustomFilterDescriptorProjekte)
            End If
            Return _CustomFilterDescriptorProjekte
        End Get
    End Property


    ''' <summary>
    ''' Shared accessor for the schedule view field that all instances use.
    ''' </summary>
    Public Shared Property radschedKPlan As RadScheduleView
        Get
            Return _radschedKPlan
        End Get
        Set(value As RadScheduleView)
            _radschedKPlan = value
        End Set
    End Property

    ''' <summary>
    ''' Loaded can fire more than once, for example when the control is shown again; InitControls
    ''' guards against repeated setup.
    ''' </summary>
    Private Sub Kolonnenplanung_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try

            InitControls()


        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    Private Sub InitControls()
        ' A Static local in an instance method is kept per instance, so the handlers below are
        ' attached only once for each control.
        Static bolGridDataAreLoaded As Boolean = False

        Try
            If bolGridDataAreLoaded Then Exit Sub

            ' The grid lists only projects whose Arbeitsauftrag flag is not set.
            radgrdProjekte.ItemsSource = AppSettings.ProjektAuswahl.FindAll(Function(x) Not x.Arbeitsauftrag)

            ' Drops completed elsewhere report back through this event; see UpdateAfterDropEvent.
            AddHandler DragDropDataConverter.UpdateAfterDragDrop, AddressOf UpdateAfterDropEvent
            AddHandler radschedKolonnenÜbersicht.Loaded, AddressOf Event_radschedKolonnenÜbersicht_Loaded
            AddDragDropHandler()
            bolGridDataAreLoaded = True


        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub

    Private Sub Event_radschedKolonnenÜbersicht_Loaded(sender As Object, e As RoutedEventArgs)
        Try
            ' Detaches itself on the first Loaded event and does nothing else.
            RemoveHandler radschedKolonnenÜbersicht.Loaded, AddressOf Event_radschedKolonnenÜbersicht_Loaded


        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    Private Sub UpdateAfterDropEvent(sender As Object, e As EventArgs)
        ' The message has the form mode|start|KO_Index|PrjNr|PrjSb|Reparatur, and a last field of
        ' "R" means a repair. Parsing happens before the Try, so a malformed message raises to the
        ' caller instead of reaching ShowErr.
        Dim sndMessage As String = CType(sender, String)
        Dim intMode As Integer = CInt(sndMessage.Split("|"c)(0))
        Dim datStart As Date = CDate(sndMessage.Split("|"c)(1))
        Dim intKoIndex As Integer = CInt(sndMessage.Split("|"c)(2))
        Dim strPrjNr As String = sndMessage.Split("|"c)(3)
        Dim strPrjSb As String = sndMessage.Split("|"c)(4)
        Dim strReparatur As String = sndMessage.Split("|"c)(5)
        Try


            Select Case intMode
                ' Mode 1 inserts a new phase for the column and requires at least one staff member
                ' assigned to it; the early Exit Sub also skips the utilisation update at the end.
                Case 1
                    'Drop an Kolonne
                    Dim listKO As List(Of DataObjects.KolonneMitarbeiter) = KolonnenMitarbeiter.FindAll(Function(x) x.KO_Index = intKoIndex)
                    If listKO.Count = 0 Then
                        MessageBox.Show("Der Kolonne wurden keine Mitarbeiter zugeordnet.", "Prüfe Mitarbeiterzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                    End If
                    CType(My.Application.MainWindow, Main).BauphaseInsert(Nothing, intKoIndex, datStart)
                ' Mode 2 rejects standard-planning phases (KO_Index 0) and otherwise recalculates,
                ' stores and redraws the project. Any other mode only refreshes the utilisation.
                Case 2
                    'Lösche zu Kolonne
                    If intKoIndex = 0 Then
                        MessageBox.Show("Diese Bauphase wurde nicht über die Kolonnenplanung erstellt und kann nur über die Standardplanung verändert werden.", "Info Kolonnenplanung...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                    End If
                    CType(My.Application.MainWindow, Main).ReCalc(strPrjNr, (strReparatur = "R"))
                    BZPData.ProjektData.SetDataProjekt(strPrjNr, (strReparatur = "R"), False)
                    radschedKolonnenÜbersicht.DataContext = New ViewModelKolonnenÜbersicht(ProjektÜbersichtBauphasen, "")

            End Select
            Dim datStartKo As Date = radschedKolonnenÜbersicht.VisibleRange.Start
            Dim datEndKo As Date = DateAdd(DateInterval.Day, -1, radschedKolonnenÜbersicht.VisibleRange.End)
            CType(My.Application.MainWindow, Main).AuslastungUpdatePro(ProjektÜbersichtBauphasen, datStartKo, datEndKo)

        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    ''' <summary>
    ''' fügt eine Bauphase für die Kolonne hinzu
    ''' </summary>
    Public Sub SaveDataKolonne(ByVal pdatStart As Date, pdatEnde As Date, ByVal pintDauer As Integer, ByVal pintKOIndex As Integer, ByVal pstrPrjNr As String, ByVal pstrPrjSB As String, pbolReparatur As Boolean)
        Try
            '>> 1. Mitarbeiter zur Bauphase prüfen
            Dim data As DataSet = CommonPlanBZP.Classes.PlanBZPData.GetDataProjektDatenZeitraum("", "", False, pdatStart, pdatEnde, True, True)
            Dim lstKoM As List(Of DataObjects.KolonneMitarbeiter)
            ' For KO_Index 0, lstKoM stays Nothing, so the Else branch below sets a count of 1 and
            ' the value "9999".
            If pintKOIndex = 0 Then
                'PA-Planung
                'keine KO's
            Else
                lstKoM = KolonnenMitarbeiter.FindAll(Function(fc) (fc.KO_Index = pintKOIndex))
            End If
            Dim strNummerNachkalk As String = String.Empty
            Dim intCount As Integer = 0
            Dim strMGMitarbeiter As String = String.Empty
            If Not IsNothing(lstKoM) Then

                'MA, welche in der Kolonne zugewiesen sind, werden auf evtl. Zuordnung für den Zeitraum geprüft...
                For Each itm As DataObjects.KolonneMitarbeiter In lstKoM
                    Dim bolEinsatz As Boolean = True
                    If data.Tables(0).Rows.Count > 0 Then
                        ' A member counts as busy when their Nummer matches a row in the first
                        ' table. Busy members are listed for the message and are not counted.
                        Dim dtrow() As DataRow = data.Tables(0).Select("Nummer LIKE '" & itm.Nummer & "'")
                        If dtrow.Length > 0 Then
                            strMGMitarbeiter = strMGMitarbeiter & itm.Name1 & vbCrLf
                            bolEinsatz = False
                        End If
                    End If

                    If bolEinsatz Then
                        strNummerNachkalk = strNummerNachkalk & itm.Nummer & ";"
                        intCount += 1
                    End If


                Next
                ' Removes the trailing separator, so that "101;102;" becomes "101;102" with
                ' intCount 2. If every member is busy, the string stays empty and the count is 0.
                If strNummerNachkalk.EndsWith(";") Then strNummerNachkalk = strNummerNachkalk.Substring(0, strNummerNachkalk.Length - 1)

            Else
                intCount = 1
                strNummerNachkalk = "9999"
            End If


            If strMGMitarbeiter.Length > 0 Then
                strMGMitarbeiter = "Folgende Mitarbeiter haben bereits eine Zuordnung im Planer und wurden daher nicht zugeordnet:" & vbCrLf & strMGMitarbeiter
                MessageBox.Show(strMGMitarbeiter, "prüfe Mitarbeiterzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If


            Dim x As New CommonPlanBZP.DataObjects.Bauphase
            With x
                .PrjNr = pstrPrjNr
                ' Number one higher than the project's current maximum, counted separately for
                ' repair and non-repair phases.
                .Bauphase = GetNewBauphaseNr(pstrPrjNr, pbolReparatur)
                .Bezeichnung = pstrPrjSB
                .Dauer = pintDauer
                .MitarbeiterAnzahl = intCount
                ' Effort is days times staff count, for example 5 × 3 = 15. pdatEnde is used only
                ' for the busy check above and is not stored on the phase.
                .Aufwand = .Dauer * .MitarbeiterAnzahl
                .Beginn = pdatStart
                .VorgängerBauphase = 0
                .Verzug = 0
                .MitarbeiterNachkalk = strNummerNachkalk
                .SamstagArbeit = False
                .Fremdleistung = False
                .Reparatur = pbolReparatur
                .PA_Index = 0
                ' A fresh GUID becomes the URL through which appointments and later lookups find
                ' this phase.
                .URL = System.Guid.NewGuid.ToString
                .KO_Index = pintKOIndex
            End With
            ProjektÜbersichtBauphasen.Add(x)
            CType(My.Application.MainWindow, Main).ReCalc(pstrPrjNr, pbolReparatur)
            BZPData.ProjektData.SetDataProjekt(pstrPrjNr, pbolReparatur, False)

            ' Clears the dragged project once the phase has been added to the list and stored.
            DropProjekt = Nothing

        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    ''' <summary>
    ''' Returns the highest existing phase number for the project and repair flag plus one. For
    ''' example, existing phases 1, 2 and 4 give 5, and no phases give 1.
    ''' </summary>
    Private Function GetNewBauphaseNr(pstrPrjNr As String, pbolReparatur As Boolean) As Integer

        Dim lstUFBP As List(Of CommonPlanBZP.DataObjects.Bauphase) = ProjektÜbersichtBauphasen.FindAll(Function(fc) (fc.PrjNr = pstrPrjNr) And (fc.Reparatur = pbolReparatur))
        Dim intResult As Integer = 0
        If Not IsNothing(lstUFBP) Then
            For Each itm As CommonPlanBZP.DataObjects.Bauphase In lstUFBP
                If itm.Bauphase > intResult Then intResult = itm.Bauphase
            Next
        End If
        Return intResult + 1
    End Function


    Private Sub AddDragDropHandler()
        Try


            ' The grid is the only drag source, while both the grid and the schedule view accept
            ' drops through OnDrop.
            DragDropManager.AddDragInitializeHandler(radgrdProjekte, AddressOf OnDragInitialize)
            DragDropManager.AddGiveFeedbackHandler(radgrdProjekte, AddressOf OnGiveFeedback)
            DragDropManager.AddDragDropCompletedHandler(radgrdProjekte, AddressOf OnDragCompleted)
            DragDropManager.AddDropHandler(radgrdProjekte, AddressOf OnDrop)
            DragDropManager.AddDropHandler(radschedKolonnenÜbersicht, AddressOf OnDrop)


        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub


    ''' <summary>
    ''' Packs the dragged row's DataContext under the key "DragData". For a ProjektAuswahl row it
    ''' also records the project in DropProjekt, sets DropEventFromDataGridProjekt and builds the
    ''' drag visual text from the project number and search term.
    ''' </summary>
    Private Sub OnDragInitialize(ByVal sender As Object, ByVal args As DragInitializeEventArgs)
        Try

            args.AllowedEffects = System.Windows.DragDropEffects.All
            Dim dragData As Telerik.Windows.DragDrop.Behaviors.IDragPayload = DragDropPayloadManager.GeneratePayload(Nothing)
            dragData.SetData("DragData", CType(args.OriginalSource, FrameworkElement).DataContext)

            Dim tooltipText As String = ""
            If TypeOf args.OriginalSource Is GridViewRow Then
                Dim dataRow As GridViewRow = CType(args.OriginalSource, GridViewRow)
                If TypeOf (dataRow.DataContext) Is DataObjects.ProjektAuswahl Then
                    tooltipText = "Projekt: " & CType(CType(args.OriginalSource, FrameworkElement).DataContext, DataObjects.ProjektAuswahl).PrjNr & vbCrLf & CType(CType(args.OriginalSource, FrameworkElement).DataContext, DataObjects.ProjektAuswahl).Suchbegriff
                    DropEventFromDataGridProjekt = True
                    DropProjekt = CType(CType(args.OriginalSource, FrameworkElement).DataContext, DataObjects.ProjektAuswahl)
                End If


            End If
            args.Data = dragData
            ' The drag visual uses the TemplateDragObject resource of grdKolonnenplanung. The text
            ' is empty when the source is not a project row.
            args.DragVisual = New ContentControl() With {.Content = tooltipText, .ContentTemplate = TryCast(grdKolonnenplanung.Resources("TemplateDragObject"), DataTemplate)}

            'Advanced functionalities
            args.AllowedEffects = System.Windows.DragDropEffects.All

        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub

    Private Sub OnGiveFeedback(ByVal sender As Object, ByVal args As Telerik.Windows.DragDrop.GiveFeedbackEventArgs)
        ' Marks every feedback event as handled for drags that start from the grid.
        args.Handled = True
    End Sub
    Public Sub OnDragCompleted(sender As Object, args As DragDropCompletedEventArgs)

    End Sub
    Private Sub OnDrop(ByVal sender As Object, ByVal args As Telerik.Windows.DragDrop.DragEventArgs)
        ' Marks the drop as handled on both targets. The phase is created afterwards in
        ' UpdateAfterDropEvent, which is subscribed to DragDropDataConverter.UpdateAfterDragDrop
        ' in InitControls.
        args.Handled = True
        Dim obj As Object = DragDropPayloadManager.GetDataFromObject(args.Data, "DragData")

    End Sub

    Private Sub Event_hypKolonneBearbeiten_Click(sender As Object, e As RoutedEventArgs)
        Try


            If TypeOf (sender) Is Documents.Hyperlink Then
                Dim intIndex As Integer = 0
                ' The hyperlink Tag is parsed as an index; when parsing fails, TryParse leaves
                ' intIndex at 0.
                Integer.TryParse(CStr(CType(sender, Documents.Hyperlink).Tag), intIndex)

                Dim x As New KolonneMitarbeiter
                ' Opens the column staff dialog modally, so the view stays blocked until the
                ' dialog is closed.
                x.ShowDialog()
            End If


        Catch ex As Exception
            ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub

    Private Sub Kolonnenplanung_LostFocus(sender As Object, e As RoutedEventArgs) Handles Me.LostFocus


    End Sub
End Class
