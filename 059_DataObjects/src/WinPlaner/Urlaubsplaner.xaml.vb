' Code-behind for a window that plans employees' vacation for one calendar year in a Telerik
' timeline schedule view, with a year-overview timeline and a side panel for booking. Data comes
' from lazily cached lists of project rows, wage values and employees; Refresh clears and re-reads
' these lists, then hands them to a ViewModelUrlPlaner and to SetDataJahresübersicht. The context
' menu does one of three things: it opens the side panel for adding, opens it for moving, or
' deletes a whole connected vacation block after checking for booked wage values. The OK button
' validates the period, runs CheckKonflikte and inserts the absence rows. Action and GUIDList
' carry state from Move to the OK handler, and _bolContentRendered keeps control events from
' refreshing before the first load in ContentRendered.
Imports CommonPlanBZP.Classes.GlobalData
Imports Telerik.Windows.Controls.ScheduleView
Imports CommonPlanBZP.DataObjects
Imports Telerik.Windows.Controls
Imports WinPlaner.ViewModels
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media

Namespace WinPlaner
Public Class Urlaubsplaner

#Region "Properties"

    ''' <summary>
    ''' Stored in the Action property as an Integer. The add menu sets Add, Delete sets Delete, Move
    ''' sets Move and InitControls resets it to None. Only Move is tested, by the OK handler, to
    ''' decide whether the old block is removed and the full grid restored.
    ''' </summary>
    Private Enum UserAction As Integer
        None = 0
        Add = 1
        Delete = 2
        Move = 3
    End Enum


    ''' <summary>
    ''' Max. Anzahl Urlaubstage pro Warnung und Planung
    ''' </summary>
    Private Const _MaxUrlTage As Integer = 42
    ''' <summary>
    ''' Max. Anzahl angezeigter Urlaubskonflikte im Meldungsfenster
    ''' </summary>
    Private Const _MaxListKonflikte As Integer = 5

    ''' <summary>
    ''' Anzahl angezeigter Tage in Jahresansicht (56 Tage)
    ''' </summary>
    Private Const _VisibleDaysDefault As Integer = 8 * 7
    ''' <summary>
    ''' Anzahl angezeigter Tage in Jahresübersicht (Verbundansicht mit Jahresübersicht)
    ''' </summary>
    Private Const _VisibleDaysJahresübersicht As Integer = 3 * 7

    Public Const _FilterMitarbeiterStatusAngestellter As Integer = 4

    ''' <summary>
    ''' Set once in ContentRendered after InitControls. Handlers for the year, employee, team and
    ''' project-visibility controls test it, so no Refresh runs while the controls are still being
    ''' filled.
    ''' </summary>
    Private _bolContentRendered As Boolean = False

    ''' <summary>
    ''' Bars for the year-overview timeline, rebuilt on each SetDataJahresübersicht call with one
    ''' entry per vacation row of a known employee.
    ''' </summary>
    Private _JahresübersichtItems As List(Of Item)

    Private _ListMitarbeiter As List(Of DataObjects.DataObjectMitarbeiter)
    ''' <summary>
    ''' Loaded once from the database with both flags True and then kept until set again. While the
    ''' selected year is the current year, each read recomputes every employee's booked vacation
    ''' from ListProjektDaten and updates UrlaubSaldo. It also writes changed UrlaubGenommen values
    ''' back, so reading this property can cause a database write.
    ''' </summary>
    Public Property ListMitarbeiter As List(Of DataObjects.DataObjectMitarbeiter)
        Get
            If IsNothing(_ListMitarbeiter) Then
                _ListMitarbeiter = PlanData.ProjektData.GetDataMitarbeiter(True, True)
            End If

            ' Reading ListProjektDaten here loads it if needed. When it was loaded for one
            ' employee, _ListProjektDatenNummer limits the recomputation to that employee, so the
            ' others keep their values instead of being counted against rows that were never
            ' loaded.
            If Not IsNothing(ListProjektDaten) Then
                Dim strNummern As List(Of String) = New List(Of String)
                ' Recounting and writing back happen only when the selected year is the current
                ' year; for any other year the stored values stay untouched.
                If CInt(radcboKalenderjahr.SelectedItem) = DatePart(DateInterval.Year, Date.Today) Then
                    For Each objMitarbeiter As DataObjects.DataObjectMitarbeiter In _ListMitarbeiter
                        If _ListProjektDatenNummer <> String.Empty AndAlso objMitarbeiter.Nummer <> _ListProjektDatenNummer Then Continue For
                        Dim strName1 As String = objMitarbeiter.Name1
                        Dim dblUrlaubGebuchtAkt As Double = 0.0
                        ' GetUrlaubGebuchtAkt counts one day per vacation row of this employee in
                        ' ListProjektDaten.
                        dblUrlaubGebuchtAkt = GetUrlaubGebuchtAkt(objMitarbeiter.Nummer)
                        If objMitarbeiter.UrlaubGenommen <> dblUrlaubGebuchtAkt Then
                            ' Each entry is the employee number, a semicolon and the value with
                            ' two decimals in the current culture. Example: 12 vacation rows
                            ' against a stored value of 10 adds the number followed by 12.00, or
                            ' 12,00 under a German culture.
                            strNummern.Add(objMitarbeiter.Nummer & ";" & dblUrlaubGebuchtAkt.ToString("0.00"))
                            objMitarbeiter.UrlaubGenommen = dblUrlaubGebuchtAkt
                        End If
                        objMitarbeiter.UrlaubGebuchtAktJahr = dblUrlaubGebuchtAkt
                        ' Example: 3 days left from the previous year plus 30 days entitlement
                        ' minus 12 booked days gives a balance of 21.
                        objMitarbeiter.UrlaubSaldo = objMitarbeiter.UrlaubRestVorjahr + objMitarbeiter.UrlaubGesamt - objMitarbeiter.UrlaubGebuchtAktJahr
                    Next
                    ' One batch update for all changed employees; nothing is written when every
                    ' stored value already matched.
                    If strNummern.Count > 0 Then
                        ' --- Update Urlaub
                        PlanData.ProjektData.SetDataUrlaubGenommen(strNummern)
                    End If

                End If

            End If

            Return _ListMitarbeiter
        End Get
        Set(ByVal value As List(Of DataObjects.DataObjectMitarbeiter))
            _ListMitarbeiter = value
        End Set
    End Property

    Private _ListProjektDaten As List(Of DataObjects.DataObjectProjektdaten)
    Private _ListProjektDatenNummer As String = String.Empty
    ''' <summary>
    ''' Lazily loads the calendar rows of the selected year, either for the employee picked in
    ''' radcboMitarbeiter or, with none picked, for all employees. The list stays cached until
    ''' Refresh sets it to Nothing. A refresh with pbolLoadData False therefore keeps the rows
    ''' loaded for the earlier selection.
    ''' </summary>
    Public Property ListProjektDaten As List(Of DataObjects.DataObjectProjektdaten)
        Get
            If IsNothing(_ListProjektDaten) Then
                Dim strMessage As String = String.Empty
                Dim strNummer As String
                If Not IsNothing(radcboMitarbeiter.SelectedItem) Then
                    strNummer = CType(radcboMitarbeiter.SelectedItem, DataObjects.DataObjectMitarbeiter).Nummer
                    _ListProjektDaten = PlanData.ProjektData.GetDataUrlKalender(strNummer, CInt(radcboKalenderjahr.SelectedItem), "")
                    ' Records which employee the cached rows belong to; ListMitarbeiter uses it to
                    ' recompute only that employee.
                    _ListProjektDatenNummer = strNummer
                Else
                    _ListProjektDaten = PlanData.ProjektData.GetDataUrlKalender(String.Empty, CInt(radcboKalenderjahr.SelectedItem), "")
                    _ListProjektDatenNummer = String.Empty
                End If

                If strMessage <> String.Empty Then
                    Common.VB.Dialogs.CdMsgBox.ShowMsg(strMessage, "Fehler beim Einlesen der Projektdaten...", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                End If
            End If
            Return _ListProjektDaten
        End Get
        Set(ByVal value As List(Of DataObjects.DataObjectProjektdaten))
            _ListProjektDaten = value
        End Set
    End Property

    Private _ListLohnwerte As List(Of DataObjects.DataObjectLohnwertErfassung)
    ''' <summary>
    ''' Lazily loads all wage value entries from the first to the last day of the selected year.
    ''' CheckKonflikte searches this list, so only entries inside that year can block a booking. An
    ''' error text returned through strMessage is shown, and the returned list is cached as it is.
    ''' </summary>
    Public Property ListLohnwerte As List(Of DataObjects.DataObjectLohnwertErfassung)
        Get
            If IsNothing(_ListLohnwerte) Then
                Dim strMessage As String = String.Empty
                _ListLohnwerte = PlanData.ProjektData.GetDataLohnwerteZeitraum(New Date(CInt(radcboKalenderjahr.SelectedItem), 1, 1), New Date(CInt(radcboKalenderjahr.SelectedItem), 12, 31), strMessage)
                If strMessage <> String.Empty Then
                    Common.VB.Dialogs.CdMsgBox.ShowMsg(strMessage, "Fehler beim Einlesen der Lohnwerte...", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                End If
            End If
            Return _ListLohnwerte
        End Get
        Set(ByVal value As List(Of DataObjects.DataObjectLohnwertErfassung))
            _ListLohnwerte = value
        End Set
    End Property

    Private _Action As Integer
    Public Property Action As Integer
        Get
            Return _Action
        End Get
        Set(ByVal value As Integer)
            _Action = value
        End Set
    End Property

    Private _GUIDList As List(Of String)
    ''' <summary>
    ''' GUIDs of the vacation block chosen for moving. Move fills it; the OK handler deletes those
    ''' rows and their wage values after inserting the new period and then empties it. Cancel
    ''' empties it too.
    ''' </summary>
    Public Property GUIDList As List(Of String)
        Get
            Return _GUIDList
        End Get
        Set(value As List(Of String))
            _GUIDList = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The scheduler stays collapsed until ContentRendered has loaded data and made it visible, so
    ''' it is not shown before the first Refresh.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.radschedUrlPlaner.Visibility = Visibility.Collapsed
    End Sub

#Region "Events"

    ''' <summary>
    ''' Runs the first load. InitControls must come first because Refresh reads the year, team and
    ''' employee selections it fills. The flag is set before Refresh so later control events may
    ''' refresh.
    ''' </summary>
    Private Sub Event_Urlaubsplaner_ContentRendered(ByVal sender As Object, ByVal e As EventArgs) _
        Handles Me.ContentRendered
        Try
            InitControls()
            _bolContentRendered = True
            Refresh(Date.Today)
            Me.radschedUrlPlaner.Visibility = Visibility.Visible
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads all cached data and keeps the date currently shown.
    ''' </summary>
    Private Sub Event_radmnuitmRefresh_Click(ByVal Sender As Object, ByVal e As Telerik.Windows.RadRoutedEventArgs)
        Try
            Refresh(radschedUrlPlaner.CurrentDate)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Telerik raises this before showing its own dialogs. Editing dialogs are cancelled, because
    ''' adding and moving go through the side panel. Confirmation dialogs are cancelled with
    ''' DefaultDialogResult True, so the operation goes on as if confirmed; for a delete this leads
    ''' to AppointmentDeleting, where Delete asks its own question.
    ''' </summary>
    Private Sub Event_radschedUrlPlaner_ShowDialog(ByVal sender As Object, ByVal e As Telerik.Windows.Controls.ShowDialogEventArgs) _
         Handles radschedUrlPlaner.ShowDialog
        Try
            Dim objAppointment As Appointment = CType(CType(sender, RadScheduleView).SelectedAppointment, Appointment)

            If TypeOf e.DialogViewModel Is Telerik.Windows.Controls.AppointmentDialogViewModel Then
                ' Entweder unterdrücken ...
                e.Cancel = True

            ElseIf TypeOf e.DialogViewModel Is Telerik.Windows.Controls.SchedulerDialogViewModel Then
                ' Der "Hinzufügen/Bearbeiten-Dialog" wird beim Hinzufügen und beim Bearbeiten angezeigt
                e.DefaultDialogResult = True
                e.Cancel = True
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Deleting from the scheduler, for example with the Delete key, is routed to Delete, which
    ''' removes the whole connected vacation block and refreshes. The event is cancelled afterwards
    ''' so the scheduler does not remove the appointment itself; the view changes through that
    ''' refresh.
    ''' </summary>
    Private Sub Event_radschedBZP_AppointmentDeleting(ByVal sender As Object, ByVal e As Telerik.Windows.Controls.AppointmentDeletingEventArgs) _
        Handles radschedUrlPlaner.AppointmentDeleting
        Try
            Dim objAppointment As Appointment = CType(e.Appointment, Appointment)
            If Not IsNothing(objAppointment) Then
                Delete(objAppointment)
            End If
            ' Standardverhalten deaktivieren ...
            e.Cancel = True
            e.Handled = True
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the timeline inside the selected year and keeps the year overview's visible window in
    ''' step with it.
    ''' </summary>
    Private Sub Event_radschedUrlPlaner_VisibleRangeChanged(sender As Object, e As EventArgs) _
        Handles radschedUrlPlaner.VisibleRangeChanged
        Try
            If IsNothing(radcboKalenderjahr.SelectedItem) Then Exit Sub

            Dim datKalenderjahrBeginn As Date = New Date(CInt(radcboKalenderjahr.SelectedItem), 1, 1)
            Dim datKalenderjahrEnd As Date = New Date(CInt(radcboKalenderjahr.SelectedItem), 12, 31)

            Dim objVisibleRange As ScheduleView.IDateSpan = radschedUrlPlaner.VisibleRange
            ' If the view starts before the first of January, it is moved to start on that day. If
            ' it ends after the 31st of December, CurrentDate is set VisibleDays minus 1 days
            ' before that day. With 56 visible days the view then starts 55 days earlier and ends
            ' exactly on the year's last day.
            If objVisibleRange.Start < datKalenderjahrBeginn Then
                ' Beginn der Ansicht liegt vor dem 01.Januar => auf den Jahresanfang setzen
                radschedUrlPlaner.CurrentDate = datKalenderjahrBeginn

            ElseIf objVisibleRange.End > datKalenderjahrEnd Then
                ' Ende der Ansicht ist in das nächste Kalenderjahr geroutet worden
                radschedUrlPlaner.CurrentDate = DateAdd(DateInterval.Day, -(radschedViewTimeLineUrlPlaner.VisibleDays - 1), datKalenderjahrEnd)

            End If

            ' The overview shows 21 days from CurrentDate, a narrower window than the 56 days of
            ' the timeline.
            With radtliJahresübersicht
                .VisiblePeriodStart = radschedUrlPlaner.CurrentDate
                .VisiblePeriodEnd = DateAdd(DateInterval.Day, _VisibleDaysJahresübersicht, radschedUrlPlaner.CurrentDate)
            End With

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Switching to the current year opens at today; any other year opens at its first day. Refresh
    ''' reloads project and wage data for the new year because pbolLoadData defaults to True.
    ''' </summary>
    Private Sub Event_radcboKalenderjahr_SelectionChanged(sender As Object, e As Windows.Controls.SelectionChangedEventArgs)
        Try
            If _bolContentRendered = True AndAlso Not IsNothing(radcboKalenderjahr.SelectedItem) Then
                If DatePart(DateInterval.Year, Date.Today) = CInt(radcboKalenderjahr.SelectedItem) Then
                    ' --- Aktuelles Jahr => Einstieg immer mit dem heutigen Tag 
                    Refresh(Date.Today)
                Else
                    ' --- Kein aktuelles Jahr => Einstieg immer mit dem Jahresanfang
                    Refresh(New Date(CInt(radcboKalenderjahr.SelectedItem), 1, 1))
                End If
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' One handler for all three context menu entries: adding and moving open the side panel,
    ''' deleting goes straight to Delete.
    ''' </summary>
    Private Sub Event_radmnuPrjÜbersicht_Click(ByVal sender As Object, ByVal e As Telerik.Windows.RadRoutedEventArgs) _
        Handles radmnuPrjÜbersichtLöschen.Click,
                radmnuPrjÜbersichtHinzufügen.Click,
                radmnuPrjÜbersichtVerschieben.Click
        Try
            Dim objAppointment As ScheduleView.IOccurrence = radschedUrlPlaner.SelectedAppointment
            If Not IsNothing(objAppointment) Then
                Dim strUniqueID As String = CType(objAppointment, Appointment).UniqueId
            End If

            Select Case True
                Case sender Is radmnuPrjÜbersichtHinzufügen
                    Action = UserAction.Add
                    Dim datDatumVon As Date
                    Dim datDatumBis As Date
                    ' The selected slot's End is exclusive, so one day is subtracted. Example: a
                    ' slot selected from Monday through Wednesday ends at midnight starting
                    ' Thursday and gives Wednesday as the last vacation day. Without a slot both
                    ' dates default to today.
                    If Not IsNothing(radschedUrlPlaner.SelectedSlot) Then
                        datDatumVon = CType(radschedUrlPlaner.SelectedSlot, ScheduleView.DateSpan).Start
                        datDatumBis = DateAdd(DateInterval.Day, -1, CType(radschedUrlPlaner.SelectedSlot, ScheduleView.DateSpan).End)
                    Else
                        datDatumVon = Date.Today
                        datDatumBis = Date.Today
                    End If


                    dtpDatumVon.SelectedDate = datDatumVon
                    dtpDatumBis.SelectedDate = datDatumBis
                    ' Opens the side panel and disables the scheduler and menu until OK or Cancel
                    ' closes the panel again.
                    SetGridWidthEditMode()
                    ' --- Vorauswahl loeschen
                    CType(radgrdMitarbeiter.ItemsSource, List(Of DataObjects.DataObjectMitarbeiter)).ForEach(Sub(fc As DataObjects.DataObjectMitarbeiter)
                                                                                                                fc.Checked = False
                                                                                                            End Sub)
                    ' When the slot belongs to an employee row, that employee is pre-checked and
                    ' scrolled into view. The resource name is compared with the employee number,
                    ' and index counts the rows passed so the grid position is known.
                    If Not IsNothing(radschedUrlPlaner.SelectedSlot) Then
                        Dim objSlot As ScheduleView.Slot = radschedUrlPlaner.SelectedSlot
                        If objSlot.Resources.Count > 0 Then
                            Dim strNummer As String = CType(objSlot.Resources(0), UrlPlanerResource).ResourceName
                            Dim index As Integer = 0
                            For Each objMitarbeiter As DataObjects.DataObjectMitarbeiter In CType(radgrdMitarbeiter.ItemsSource, List(Of DataObjects.DataObjectMitarbeiter))
                                If objMitarbeiter.Nummer = strNummer Then
                                    objMitarbeiter.Checked = True
                                    ' Rebind makes the grid show the changed Checked value before
                                    ' scrolling to the row.
                                    radgrdMitarbeiter.Rebind()
                                    radgrdMitarbeiter.BringIndexIntoView(index)
                                    radgrdMitarbeiter.ScrollIndexIntoView(index)
                                    Exit For
                                Else
                                    index += 1
                                End If
                            Next
                        End If
                    End If
                Case sender Is radmnuPrjÜbersichtLöschen
                    If Not IsNothing(objAppointment) Then
                        Delete(objAppointment)
                    End If
                Case sender Is radmnuPrjÜbersichtVerschieben
                    If Not IsNothing(objAppointment) Then
                        SetGridWidthEditMode()
                        Move(objAppointment)
                    End If
            End Select
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the menu entries for the current selection. With no appointment selected, only
    ''' adding is possible. On a row with project number 99999999, which the menu treats as booked
    ''' vacation, adding is disabled; on any other project row, deleting and moving are disabled. A
    ''' selected appointment with no matching cached row leaves all three enabled.
    ''' </summary>
    Private Sub Event_radcnmUrlPlaner_Opening(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) _
        Handles radctmUrlPlaner.Opening
        Try
            Dim bolAppSel As Boolean = False
            Dim bolEnabledDelete As Boolean = True
            Dim bolEnabledAdd As Boolean = True
            Dim bolEnabledMove As Boolean = True
            If Not IsNothing(radschedUrlPlaner.SelectedAppointment) Then
                bolAppSel = True
                Dim objAppointment As ScheduleView.IOccurrence = radschedUrlPlaner.SelectedAppointment
                Dim objDataObjectProjektdaten As DataObjects.DataObjectProjektdaten = ListProjektDaten.Find(Function(f) f.GUID = CType(radschedUrlPlaner.SelectedAppointment, ScheduleView.Appointment).UniqueId)
                If Not IsNothing(objDataObjectProjektdaten) Then
                    Select Case objDataObjectProjektdaten.PrjNr
                        Case Is <> "99999999"
                            ' ist keine (gebuchte) Urlaubszeile => Löschen und Verschieben sperren
                            bolEnabledDelete = False
                            bolEnabledMove = False
                        Case Else
                            ' sind gebuchte Urlaubszeilen => Hinzufügen sperren
                            bolEnabledAdd = False
                    End Select
                End If
            Else
                ' keine Markierte Zeile => Löschen und Verschieben sperren
                bolEnabledDelete = False
                bolEnabledMove = False
            End If
            ' --- Menueeinträge setzen
            radmnuPrjÜbersichtLöschen.IsEnabled = bolEnabledDelete
            radmnuPrjÜbersichtHinzufügen.IsEnabled = bolEnabledAdd
            radmnuPrjÜbersichtVerschieben.IsEnabled = bolEnabledMove

            If bolAppSel Then
                Dim objAppointment As ScheduleView.Appointment = radschedUrlPlaner.SelectedAppointment
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Handles both panel buttons. OK checks the period, the employee choice and conflicts in that
    ''' order; at the first failure it stops and leaves the panel open. Otherwise it books the
    ''' absence for each checked employee and refreshes. Both buttons then close the panel, and
    ''' after a move the grid gets the full employee list back.
    ''' </summary>
    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs)
        Try
            If sender Is radbtnOK Then
                If dtpDatumVon.SelectedDate > dtpDatumBis.SelectedDate Then
                    Common.VB.Dialogs.CdMsgBox.ShowMsg("ungültiger Zeitraum (Von-Bis)", "prüfe Zeitraum...", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.None)
                    dtpDatumVon.Focus()
                    Exit Sub
                End If
                ' DateDiff counts the days between the two dates, so the longest period allowed
                ' covers 43 calendar days: from day 1 to day 43 gives a difference of 42, which
                ' still passes.
                If DateDiff(DateInterval.Day, dtpDatumVon.SelectedDate.Value, dtpDatumBis.SelectedDate.Value) > _MaxUrlTage Then
                    Common.VB.Dialogs.CdMsgBox.ShowMsg("max. Zeitraum (Von-Bis) = " & _MaxUrlTage.ToString & " Tage.", "prüfe Zeitraum...", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.None)
                    dtpDatumVon.Focus()
                    Exit Sub
                End If

                ' Only employees checked in the grid are booked; after Move the grid holds just
                ' the moved employee.
                Dim listMitarbeiter As List(Of DataObjects.DataObjectMitarbeiter) = CType(radgrdMitarbeiter.ItemsSource, List(Of DataObjects.DataObjectMitarbeiter)).FindAll(Function(fc) fc.Checked)
                If listMitarbeiter.Count = 0 Then
                    ' --- kein MA vorausgewaehlt
                    Common.VB.Dialogs.CdMsgBox.ShowMsg("Sie müssen min. ein Mitarbeiter auswählen.", "prüfe Mitarbeiterauswahl...", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.None)
                    Exit Sub
                End If
                Dim strKonflikte As String = String.Empty
                ' True means wage values already exist in the period, and the booking is refused.
                ' Otherwise a non-empty text lists days already planned on projects, and the user
                ' decides whether to go on. When moving, rows of the old block that fall inside
                ' the new period appear in this list too.
                If CheckKonflikte(listMitarbeiter, dtpDatumVon.SelectedDate.Value, dtpDatumBis.SelectedDate.Value, strKonflikte) Then
                    Common.VB.Dialogs.CdMsgBox.ShowMsg("Urlaub kann nicht gebucht werden: " & vbNewLine & strKonflikte, "prüfe bereits verbuchte Zeiten...", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.None)
                    ' --- bereits Zeiten in den Lohnwerten vorhanden
                    Exit Sub
                Else
                    If strKonflikte.Length > 0 Then
                        If Common.VB.Dialogs.CdMsgBox.ShowMsg(strKonflikte & vbNewLine & "Sollen diese überschreiben werden?", "Prüfe bereits vorhandene Projektzuordnungen...", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.None) = Windows.MessageBoxResult.No Then
                            ' --- bereits Zeiten vorhanden und User will nicht ueberschreiben
                            Exit Sub
                        End If
                    End If
                End If

                ' Finds the standard project whose index is the vacation plan mode. It is passed
                ' to InsertFehlzeitMitarbeiter for every checked employee, together with the
                ' period and the pre-allocation checkbox value.
                Dim objProjektStd As DataObjects.DataObjectProjektStandard =
                    AppSettings.ProjektListStandard.Find(Function(fc) fc.StdPrjIndex = CInt(AppSettings.AppPlanMode.PLM_URLAUB))


                For Each objMitarbeiter As DataObjects.DataObjectMitarbeiter In listMitarbeiter
                    PlanData.ProjektData.InsertFehlzeitMitarbeiter(objProjektStd, dtpDatumVon.SelectedDate.Value, dtpDatumBis.SelectedDate.Value, objMitarbeiter.Nummer, "", chkVorbelegung.IsChecked.Value)
                    ' --- Bei Aenderung Urlaub eine ggf. vorhandene Urlaubserfassung loeschen
                    If Action = UserAction.Move Then
                        ' Only after the new period is inserted are the moved block's old rows
                        ' deleted, together with their wage values for project 99999999, one day
                        ' at a time. The lookup uses the cached ListProjektDaten, which still
                        ' holds the old rows because Refresh runs only after the loop. GUIDList is
                        ' emptied afterwards, so this part runs once per OK.
                        If GUIDList.Count > 0 Then
                            PlanData.ProjektData.DeletePrjDatenByGUIDs(GUIDList)
                            For n As Integer = 0 To GUIDList.Count - 1
                                Dim objPrjDatenPrv As DataObjects.DataObjectProjektdaten = ListProjektDaten.Find(Function(f) f.GUID = GUIDList(n))
                                PlanData.ProjektData.DeleteLohnwerteMitarbeiterProjektDatumSelektiv(objPrjDatenPrv.Nummer, "99999999", False,
                                                                                               objPrjDatenPrv.Datum.Value, objPrjDatenPrv.Datum.Value)
                            Next
                            GUIDList = New List(Of String)
                        End If


                    End If

                Next

                ' Refresh reloads the data, so the new rows appear and ListMitarbeiter recomputes
                ' booked days.
                Refresh(radschedUrlPlaner.CurrentDate)
            ElseIf sender Is radbtnCancel Then
                GUIDList = New List(Of String)
            End If
            ' Move had replaced the grid's source with a one-employee list; reading
            ' ListMitarbeiter here puts back the full list and recomputes its values.
            If Action = UserAction.Move Then
                radgrdMitarbeiter.ItemsSource = ListMitarbeiter
            End If
            SetGridWidthEditMode(False)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the number of working days in the chosen period: each day from Von to Bis counts
    ''' unless it is a Saturday, a Sunday or a holiday. Example: Friday to the next Monday counts 2
    ''' days, or 1 if that Monday is a holiday. If either date is empty, the comparison yields no
    ''' value, the If fails and 0 is shown.
    ''' </summary>
    Private Sub Event_dtpDatumVonBis_SelectionChanged(sender As Object, e As Windows.Controls.SelectionChangedEventArgs) _
        Handles dtpDatumVon.SelectedDateChanged, dtpDatumBis.SelectedDateChanged

        Dim intAnzTage As Integer = 0
        Try

            radnumAnzUrlTage.Value = 0

            If dtpDatumVon.SelectedDate <= dtpDatumBis.SelectedDate Then
                Dim datTag As Date = dtpDatumVon.SelectedDate.Value
                While datTag <= dtpDatumBis.SelectedDate
                    ' Weekday counts from Sunday by default, which matches the FirstDayOfWeek
                    ' values compared here.
                    Select Case DateAndTime.Weekday(datTag)
                        Case FirstDayOfWeek.Saturday, FirstDayOfWeek.Sunday
                            ' --- Wochenendtag => nicht berechnen
                        Case Else
                            ' Holidays come from GlobalData.Feiertage; a matching date is skipped
                            ' like a weekend day.
                            If IsNothing(CommonPlanBZP.Classes.GlobalData.Feiertage.Find(Function(fc) fc.Datum = datTag)) Then
                                intAnzTage += 1
                            End If
                    End Select
                    datTag = DateAdd(DateInterval.Day, 1, datTag)
                End While
            End If
            radnumAnzUrlTage.Value = intAnzTage
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Leaving either picker pulls the end date up to the start date when it would lie before it.
    ''' Example: leaving Von at a later date moves Bis along with it.
    ''' </summary>
    Private Sub Event_dtpDatumVonBis_LostFocus(sender As Object, e As RoutedEventArgs)

        If sender Is dtpDatumVon Then
            If dtpDatumVon.SelectedDate > dtpDatumBis.SelectedDate Then
                dtpDatumBis.SelectedDate = dtpDatumVon.SelectedDate
            End If
        ElseIf sender Is dtpDatumBis Then
            If dtpDatumBis.SelectedDate < dtpDatumVon.SelectedDate Then
                dtpDatumBis.SelectedDate = dtpDatumVon.SelectedDate
            End If
        End If
    End Sub

    ''' <summary>
    ''' Showing or hiding project rows needs no reload: the cached lists go to a new view model with
    ''' the new flag.
    ''' </summary>
    Private Sub Event_chkPrjDataVisible_Checked(sender As Object, e As RoutedEventArgs) _
    Handles chkPrjDataVisible.Checked, chkPrjDataVisible.Unchecked
        Try
            If _bolContentRendered Then
                Refresh(radschedUrlPlaner.CurrentDate, pbolLoadData:=False)
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The employee and team filters exclude each other. Choosing an employee clears the team so
    ''' Refresh filters by the employee, and the cached data is kept.
    ''' </summary>
    Private Sub Event_radcboMitarbeiter_DropDownClosed(sender As Object, e As EventArgs) Handles radcboMitarbeiter.DropDownClosed
        Try
            If _bolContentRendered Then
                If Not IsNothing(radcboKolonne.SelectedItem) Then
                    radcboKolonne.SelectedItem = Nothing
                End If
                Refresh(radschedUrlPlaner.CurrentDate, pbolLoadData:=False)
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radschedKalender_AppointmentDeleting(sender As Object, e As AppointmentDeletingEventArgs)
    End Sub

    ''' <summary>
    ''' Choosing a team clears the employee, since Refresh checks the employee selection first and
    ''' would otherwise ignore the team.
    ''' </summary>
    Private Sub Event_radcboKolonne_DropDownClosed(sender As Object, e As EventArgs) Handles radcboKolonne.DropDownClosed
        Try
            If _bolContentRendered Then
                If Not IsNothing(radcboMitarbeiter.SelectedItem) Then
                    radcboMitarbeiter.SelectedItem = Nothing
                End If
                Refresh(radschedUrlPlaner.CurrentDate, pbolLoadData:=False)
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuitmExit_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Me.Close()
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Prueft ob in der gewuenschten Periode bereits gebuchte Zeiten vorhanden sind
    ''' </summary>
    ''' <param name="mList">Liste der zu pruefenden Mitarbeiter</param>
    ''' <param name="pdatVon">Startdatum</param>
    ''' <param name="pdatBis">Endedatum</param>
    ''' <param name="pstrKonflikte">Rückgabezeichenfolge mit den aufgetretenen Konflikt(en)</param>
    ''' <returns>True, wenn Konflikte in der Lohnwert-Erfassung bestehen</returns>
    ''' <remarks>
    ''' Termin-Konflikte bestehen, wenn
    ''' (1) bereits eine Lohnwert-Erfassung besteht oder
    ''' (2) mindestens eine der zu buchenden Standard-Projekte bereits belegt ist
    ''' </remarks>
    Private Function CheckKonflikte(ByVal mList As List(Of DataObjects.DataObjectMitarbeiter), ByVal pdatVon As Date, ByVal pdatBis As Date,
                                    ByRef pstrKonflikte As String) As Boolean
        ' Checks every day from pdatVon to pdatBis for every employee against the cached wage
        ' values of the selected year. Each hit adds a line with name, date and project to
        ' pstrKonflikte. Example: two employees over five days make ten lookups.
        Try
            ' --- Lohnwert-Konflikte 
            ' Lohnwertdaten für eine Erfassung scheiden aus
            Dim intCount As Integer = 0
            For Each objMitarbeiter As DataObjects.DataObjectMitarbeiter In mList
                ' --- Zeittag ....
                Dim datDatumAkt As Date = pdatVon
                While datDatumAkt <= pdatBis
                    ' Matches on the employee's record number rather than the employee number, and
                    ' on the exact date.
                    Dim objKonflikt As DataObjects.DataObjectLohnwertErfassung = ListLohnwerte.Find(Function(f) f.MitarbeiterRecNr = objMitarbeiter.RecordNr And f.Datum = datDatumAkt)
                    If Not IsNothing(objKonflikt) Then
                        ' eine Meldung ausgeben
                        intCount += 1
                        pstrKonflikte &= objMitarbeiter.Name1 & ": Buchung in den Lohnwerten am: " & datDatumAkt.ToString("dd.MM.yyyy") & " auf Projekt: " & objKonflikt.PrjNr & vbNewLine
                    End If
                    datDatumAkt = DateAdd(DateInterval.Day, 1, datDatumAkt)
                End While
            Next
            ' Wage value conflicts end the check with True. Otherwise the function returns False,
            ' whether or not project conflicts were listed. After an exception it returns True,
            ' once the error has been shown.
            If intCount > 0 Then
                ' --- wenn Konflikte in der Lohwert-Erfassung aufgetreten sind, weitere Pruefungen hier abbrechen
                Return True
            End If
            ' --- Projekt-Konflikte
            Dim lstProjektdaten As List(Of DataObjects.DataObjectProjektdaten) = PlanData.ProjektData.GetDataProjektDaten(mList, pdatVon, pdatBis)
            ' Project rows come from the database for these employees and the period. The counter
            ' is shared across employees: the first five rows found are listed, and the sixth
            ' appends und weitere... and leaves the loop for that employee. Each employee's
            ' Projektbezüge is reset and filled with the names of the projects found.
            If lstProjektdaten.Count > 0 Then
                For Each objMitarbeiter As DataObjects.DataObjectMitarbeiter In mList
                    ' --- wird als temporäre List benötigt
                    objMitarbeiter.Projektbezüge = New List(Of String)
                    Dim lstData As List(Of DataObjects.DataObjectProjektdaten) = lstProjektdaten.FindAll(Function(fc) fc.Nummer = objMitarbeiter.Nummer)
                    If lstData.Count > 0 Then
                        ' --- bei Mehrfachbelegungen nach dem Datum der Belegung ordnen
                        lstData = lstData.OrderBy(Function(fc) fc.Datum).ToList
                    End If
                    For Each objData As DataObjects.DataObjectProjektdaten In lstData
                        If objData.Datum >= pdatVon AndAlso objData.Datum <= pdatBis Then
                            intCount += 1
                            If intCount > _MaxListKonflikte Then
                                pstrKonflikte &= "und weitere..."
                                Exit For
                            End If
                            ' The heading line is written only before the first entry, as the text
                            ' is still empty up to then.
                            If pstrKonflikte.Length = 0 Then
                                pstrKonflikte &= "für folgende Mitarbeiter wurden bereits Buchungen in der Tagesplanung vorgenommen:" & vbNewLine
                            End If
                            pstrKonflikte &= "Mitarbeiter: " & objMitarbeiter.Name1 & " (" & objData.Datum.Value.ToString("dd.MM.yy") & ")"
                            ' Rows with project number 99999999 are named by the Bezeichnung of
                            ' the standard project found through StdPrjIndex; other rows show
                            ' their project number.
                            If objData.PrjNr = "99999999" Then
                                Dim objStdPrj As DataObjects.DataObjectProjektStandard = AppSettings.ProjektListStandard.Find(Function(fc) fc.StdPrjIndex = objData.StdPrjIndex)
                                If Not IsNothing(objStdPrj) Then
                                    pstrKonflikte &= " " & objStdPrj.Bezeichnung
                                    objMitarbeiter.Projektbezüge.Add(objStdPrj.Bezeichnung)
                                End If
                            Else
                                pstrKonflikte &= " Projekt: " & objData.PrjNr
                                objMitarbeiter.Projektbezüge.Add(objData.PrjNr)
                            End If
                            pstrKonflikte &= vbNewLine
                            CheckKonflikte = False
                        End If
                    Next
                Next
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Erzeugt eine Liste der Annotationen
    ''' </summary>
    Private Function CreateAnnotationsSource() As List(Of Item)
        ' Builds the grey marks for the year overview. Holidays get 24 hours. Saturdays, holiday or
        ' not, get 48 hours, covering the weekend, and the loop then jumps two days. PeriodStart and
        ' PeriodEnd must already be set, as SetDataJahresübersicht does before calling this.
        Try
            Dim listAnnotations As New List(Of Item)()

            ' --- Annotationen für Feiertage und Wochenenden
            Dim startDate As Date = radtliJahresübersicht.PeriodStart
            Dim endDate As Date = radtliJahresübersicht.PeriodEnd
            While startDate <= endDate
                Dim objFT As CommonPlanBZP.DataObjects.DataObjectFeiertag = Nothing

                ' Holidays here come from AppSettings.Feiertage; when that list is Nothing, only
                ' weekends get marks.
                If Not IsNothing(AppSettings.Feiertage) Then
                    objFT = AppSettings.Feiertage.Find(Function(fc) fc.Datum = startDate)
                End If

                If Not IsNothing(objFT) Then
                    ' --- Feiertag
                    listAnnotations.Add(New Item() With {.DatumVon = CDate(startDate), .Dauer = New TimeSpan(If(Weekday(startDate) = FirstDayOfWeek.Saturday, 48, 24), 0, 0), .ZIndex = 100})
                    startDate = DateAdd(DateInterval.Day, If(Weekday(startDate) = FirstDayOfWeek.Saturday, 2, 1), startDate)
                Else
                    If Weekday(startDate) = FirstDayOfWeek.Saturday Then
                        ' -- Wochenende
                        listAnnotations.Add(New Item() With {.DatumVon = CDate(startDate), .Dauer = New TimeSpan(48, 0, 0), .ZIndex = 100})
                        startDate = DateAdd(DateInterval.Day, 2, startDate)
                    Else
                        startDate = DateAdd(DateInterval.Day, 1, startDate)
                    End If
                End If
            End While
            Return listAnnotations
        Catch ex As Exception
            ' After the message the function returns Nothing, so the overview gets no annotations.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    ''' <summary>
    ''' Removes a whole connected vacation block around the chosen appointment. From the clicked row
    ''' it walks back and then forward over working days, jumping weekends, while a row with the
    ''' same employee and standard project index exists; a missing day ends the block. Wage values
    ''' in the block stop the deletion. Otherwise, after the user confirms, the rows and the wage
    ''' values for project 99999999 in the period are deleted, then Refresh runs.
    ''' </summary>
    Private Sub Delete(ByVal pApp As Appointment)
        Try
            Action = UserAction.Delete
            Dim objDataObjectProjektdaten As DataObjects.DataObjectProjektdaten = ListProjektDaten.Find(Function(f) f.GUID = pApp.UniqueId)
            ' An appointment without a matching cached row is ignored, and only rows with project
            ' number 99999999 may be deleted.
            If IsNothing(objDataObjectProjektdaten) Then Exit Sub
            If objDataObjectProjektdaten.PrjNr <> "99999999" Then
                MessageBox.Show("Löschen ist nur bei Urlaubsbuchungen zulässig.", "prüfe Vorgang...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' --- Zusammenhaengende Urlaubstage ermitteln
            Dim lstGuids As List(Of String) = New List(Of String)
            lstGuids.Add(objDataObjectProjektdaten.GUID)
            Dim datDatumStart As Date = objDataObjectProjektdaten.Datum.Value
            Dim P_Nummer As String = objDataObjectProjektdaten.Nummer
            Dim P_StdPrjIndex As Integer = objDataObjectProjektdaten.StdPrjIndex
            Dim datVon As Date = datDatumStart
            Dim datDatum As Date = datDatumStart
            Dim objProjektdaten As DataObjects.DataObjectProjektdaten
            ' Backward step: Monday and Sunday jump to the previous Friday, and any other day goes
            ' one day back. Example: starting on a Wednesday with rows on Tuesday, Monday and the
            ' Friday before, the walk collects all three and datVon becomes that Friday.
            While True
                Select Case DateAndTime.Weekday(datDatum)
                    Case FirstDayOfWeek.Monday
                        datDatum = DateAdd(DateInterval.Day, -3, datDatum)
                    Case FirstDayOfWeek.Sunday
                        datDatum = DateAdd(DateInterval.Day, -2, datDatum)
                    Case Else
                        datDatum = DateAdd(DateInterval.Day, -1, datDatum)
                End Select
                objProjektdaten = ListProjektDaten.Find(Function(f) CDate(f.Datum) = datDatum And f.Nummer = P_Nummer And f.StdPrjIndex = P_StdPrjIndex)
                If IsNothing(objProjektdaten) Then
                    ' kein weitere Urlaubstage davor
                    Exit While
                End If
                ' --- Urlaubstag auch loeschen
                lstGuids.Add(objProjektdaten.GUID)
                ' --- Urlaub beginnt an dieser Stelle
                datVon = datDatum
            End While
            Dim datBis As Date = datDatumStart
            datDatum = datDatumStart
            ' Forward step: Friday, Saturday and Sunday jump to the next Monday, and other days
            ' move one day on. Example: with no row on the Thursday after a Wednesday start, the
            ' walk stops at once and datBis stays Wednesday.
            While True
                Select Case DateAndTime.Weekday(datDatum)
                    Case FirstDayOfWeek.Friday
                        datDatum = DateAdd(DateInterval.Day, 3, datDatum)
                    Case FirstDayOfWeek.Saturday
                        datDatum = DateAdd(DateInterval.Day, 2, datDatum)
                    Case FirstDayOfWeek.Sunday
                        datDatum = DateAdd(DateInterval.Day, 1, datDatum)
                    Case Else
                        datDatum = DateAdd(DateInterval.Day, 1, datDatum)
                End Select
                objProjektdaten = ListProjektDaten.Find(Function(f) CDate(f.Datum) = datDatum And f.Nummer = P_Nummer And f.StdPrjIndex = P_StdPrjIndex)
                If IsNothing(objProjektdaten) Then
                    ' kein weitere Urlaubstage danach
                    Exit While
                End If
                ' --- Urlaubstag auch loeschen
                lstGuids.Add(objProjektdaten.GUID)
                ' --- Urlaub endet an dieser Stelle
                datBis = datDatum
            End While

            ' --- MA-Abrechnungsstatus muss ggf. geprueft werden
            Dim strMsg As String = String.Empty
            ' CheckKonflikte is reused for this employee and the block's period. Only its return
            ' value counts here, so the block's own vacation rows, listed as project conflicts in
            ' strMsg, do not stop the deletion.
            Dim listAngestellter As List(Of DataObjects.DataObjectMitarbeiter) = AppSettings.Mitarbeiter.FindAll(Function(fc) fc.Nummer = objDataObjectProjektdaten.Nummer)
            If CheckKonflikte(listAngestellter, datVon, datBis, strMsg) Then
                ' --- es sind Nachkalkulationswerte vorhanden
                MessageBox.Show("Der Urlaub von Mitarbeiter: " & listAngestellter(0).Name1 & " kann nicht gelöscht werden da innerhab dieses Zeitraums Stunden in der Nachkalkulation verbucht wurden.", "prüfe verbuchte Zeiten aus Nachkalkulation...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            Dim strZeitraumLoeschen As String = "Urlaub "
            If datVon = datBis Then
                strZeitraumLoeschen &= "am: " & datVon.ToString("dd.MM.yy")
            Else
                strZeitraumLoeschen &= "vom: " & datVon.ToString("dd.MM.yy") & " bis " & datBis.ToString("dd.MM.yy")
            End If
            strZeitraumLoeschen &= " löschen?"

            ' CurrentDate is kept so the view returns to the same place after Refresh.
            If MessageBox.Show(strZeitraumLoeschen, "Sicherheitsabfrage...", MessageBoxButton.YesNo, MessageBoxImage.Question) = Windows.MessageBoxResult.Yes Then
                Dim datCurrentDate As Date = radschedUrlPlaner.CurrentDate

                PlanData.ProjektData.DeletePrjDatenByGUIDs(lstGuids)
                ' --- Nachkalkulation ...
                PlanData.ProjektData.DeleteLohnwerteMitarbeiterProjektDatumSelektiv(objDataObjectProjektdaten.Nummer, "99999999", False, datVon, datBis)

                Refresh(datCurrentDate)
            End If

            objDataObjectProjektdaten = Nothing

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' ermittelt den bereits für den übergebenen MA im akt. gebuchten Urlaub (akt. Jahr)
    ''' </summary>
    ''' <param name="pstrNummer">Mitarbeiternummer(AL-Kürzel)</param>
    ''' <returns>double</returns>
    Private Function GetUrlaubGebuchtAkt(ByVal pstrNummer As String) As Double
        ' Each vacation row counts as one day, so the result is a whole number even though the
        ' type is Double. The rows cover only the selected year. After an error the message is
        ' shown and 0 is returned.
        Try
            Return ListProjektDaten.FindAll(Function(f) f.Nummer = pstrNummer And f.StdPrjIndex = CInt(AppSettings.AppPlanMode.PLM_URLAUB)).Count
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Fills the filters and the grid before the first Refresh. The year combo must be filled
    ''' first, because reading ListMitarbeiter loads project rows for the selected year.
    ''' </summary>
    Private Sub InitControls()
        Try
            With radcboKalenderjahr
                .Items.Clear()
                ' Offers two past years, the current year and the next one; index 2 selects the
                ' current year. Example: for current year Y the items are Y-2, Y-1, Y and Y+1.
                For intKalenderjahr As Integer = -2 To 1
                    .Items.Add(DateAndTime.DatePart(DateInterval.Year, Date.Today) + intKalenderjahr)
                Next
                .SelectedIndex = 2
            End With
            With radcboMitarbeiter
                .ItemsSource = ListMitarbeiter
                .EmptyText = " alle Mitarbeiter "
                .SelectedItem = Nothing
            End With
            ' --- Kolonnen
            With radcboKolonne
                .ItemsSource = AppSettings.Kolonnen
                .EmptyText = " alle Kolonnen "
                .SelectedItem = Nothing
            End With
            ' The setting decides whether pre-allocation can be chosen: 0 enables and checks the
            ' box, 1 disables and clears it, and any other value leaves it as it is. Its value is
            ' passed to InsertFehlzeitMitarbeiter when booking.
            Select Case My.Settings.VorbelegungAktuell
                Case 0
                    chkVorbelegung.IsEnabled = True
                    chkVorbelegung.IsChecked = True
                Case 1
                    chkVorbelegung.IsEnabled = False
                    chkVorbelegung.IsChecked = False
            End Select


            ' --- Vorauswahl loeschen
            ListMitarbeiter.ForEach(Sub(fc As DataObjects.DataObjectMitarbeiter)
                                        fc.Checked = False
                                    End Sub)
            ' --- Urlaubsübersicht
            radgrdMitarbeiter.ItemsSource = ListMitarbeiter

            ' The timeline shows 56 days; VisibleRangeChanged uses this count to keep the view
            ' inside the year.
            radschedViewTimeLineUrlPlaner.VisibleDays = _VisibleDaysDefault


            SetGridWidthEditMode(False)

            Action = UserAction.None

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares moving a vacation block. It collects the GUIDs of the connected rows with the same
    ''' backward and forward walk as Delete, but stores them in GUIDList instead of deleting. The
    ''' date pickers get the block's first and last day, and the grid is narrowed to a one-item list
    ''' with the block's employee checked. The OK handler then inserts the edited period and deletes
    ''' the rows in GUIDList.
    ''' </summary>
    Private Sub Move(ByVal pApp As Appointment)
        Try
            Action = UserAction.Move
            ' GUIDList is replaced before any early exit, so a move that stops early leaves no
            ' GUIDs from an earlier move to be deleted.
            GUIDList = New List(Of String)
            Dim objDataObjectProjektdaten As DataObjects.DataObjectProjektdaten = ListProjektDaten.Find(Function(f) f.GUID = pApp.UniqueId)
            If IsNothing(objDataObjectProjektdaten) Then Exit Sub
            If objDataObjectProjektdaten.PrjNr <> "99999999" Then
                MessageBox.Show("Verschieben ist nur bei Urlaubsbuchungen zulässig.", "prüfe Vorgang...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' --- Zusammenhaengende Urlaubstage ermitteln
            GUIDList.Add(objDataObjectProjektdaten.GUID)
            Dim datDatumStart As Date = objDataObjectProjektdaten.Datum.Value
            Dim P_Nummer As String = objDataObjectProjektdaten.Nummer
            Dim P_StdPrjIndex As Integer = objDataObjectProjektdaten.StdPrjIndex
            Dim datVon As Date = datDatumStart
            Dim datDatum As Date = datDatumStart
            Dim objProjektdaten As DataObjects.DataObjectProjektdaten
            While True
                Select Case DateAndTime.Weekday(datDatum)
                    Case FirstDayOfWeek.Monday
                        datDatum = DateAdd(DateInterval.Day, -3, datDatum)
                    Case FirstDayOfWeek.Sunday
                        datDatum = DateAdd(DateInterval.Day, -2, datDatum)
                    Case Else
                        datDatum = DateAdd(DateInterval.Day, -1, datDatum)
                End Select
                objProjektdaten = ListProjektDaten.Find(Function(f) CDate(f.Datum) = datDatum And f.Nummer = P_Nummer And f.StdPrjIndex = P_StdPrjIndex)
                If IsNothing(objProjektdaten) Then
                    ' kein weitere Urlaubstage davor
                    Exit While
                End If
                ' --- Urlaubstag auch merken
                GUIDList.Add(objProjektdaten.GUID)
                ' --- Urlaub beginnt an dieser Stelle
                datVon = datDatum
            End While


            Dim datNeuBis As Date = datDatumStart
            datDatum = datDatumStart
            While True
                Select Case DateAndTime.Weekday(datDatum)
                    Case FirstDayOfWeek.Friday
                        datDatum = DateAdd(DateInterval.Day, 3, datDatum)
                    Case FirstDayOfWeek.Saturday
                        datDatum = DateAdd(DateInterval.Day, 2, datDatum)
                    Case FirstDayOfWeek.Sunday
                        datDatum = DateAdd(DateInterval.Day, 1, datDatum)
                    Case Else
                        datDatum = DateAdd(DateInterval.Day, 1, datDatum)
                End Select
                objProjektdaten = ListProjektDaten.Find(Function(f) CDate(f.Datum) = datDatum And f.Nummer = P_Nummer And f.StdPrjIndex = P_StdPrjIndex)
                If IsNothing(objProjektdaten) Then
                    ' kein weitere Urlaubstage danach
                    Exit While
                End If
                ' --- Urlaubstag auch merken
                GUIDList.Add(objProjektdaten.GUID)
                ' --- Urlaub endet dort 
                datNeuBis = datDatum
            End While

            ' --- wegen CheckKonflikte
            dtpDatumVon.SelectedDate = datVon
            dtpDatumBis.SelectedDate = datNeuBis

            ' --- Vorauswahl loeschen
            CType(radgrdMitarbeiter.ItemsSource, List(Of DataObjects.DataObjectMitarbeiter)).ForEach(Sub(fc As DataObjects.DataObjectMitarbeiter)
                                                                                                         fc.Checked = False
                                                                                                     End Sub)
            ' --- Urlaubsübersicht
            Dim _obj As DataObjects.DataObjectMitarbeiter = CType(radgrdMitarbeiter.ItemsSource, List(Of DataObjects.DataObjectMitarbeiter)).Find(Function(f) f.Nummer = objDataObjectProjektdaten.Nummer)
            ' If the employee is not in the grid's list, the grid keeps its full list with no one
            ' checked, and OK will ask for a selection.
            If Not IsNothing(_obj) Then
                Dim objMitarbeiter As New List(Of DataObjects.DataObjectMitarbeiter)
                _obj.Checked = True
                objMitarbeiter.Add(_obj)
                radgrdMitarbeiter.ItemsSource = objMitarbeiter
            End If

            objDataObjectProjektdaten = Nothing
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the scheduler's view model. With pbolLoadData True, the cached project rows and
    ''' wage values are set to Nothing so the next reads reload them; with False the cached lists
    ''' are reused. The employees shown are the selected employee, else the members of the selected
    ''' team, else everyone. CurrentDate is then set and the year overview rebuilt.
    ''' </summary>
    Private Sub Refresh(pdatSelected As Date, Optional pbolLoadData As Boolean = True)
        Try
            Me.Cursor = Cursors.Wait
            ' --- Bei Refresh Daten nachladen 
            If pbolLoadData Then
                ListProjektDaten = Nothing
                ListLohnwerte = Nothing
            End If

            If Not IsNothing(radcboMitarbeiter.SelectedItem) Then
                ' --- Mitarbeiter ausgewählt
                Dim objListMitarbeiter As New List(Of DataObjects.DataObjectMitarbeiter)
                objListMitarbeiter.Add(CType(radcboMitarbeiter.SelectedItem, DataObjects.DataObjectMitarbeiter))
                radschedUrlPlaner.DataContext = New ViewModelUrlPlaner(CInt(radcboKalenderjahr.SelectedItem),
                                                                       objListMitarbeiter,
                                                                       ListProjektDaten,
                                                                       chkPrjDataVisible.IsChecked.Value)

            ElseIf Not IsNothing(radcboKolonne.SelectedItem) Then
                ' --- Kolonne ausgewählt
                Dim KOMitarbeiter As New List(Of DataObjects.DataObjectMitarbeiter)
                ' --- Kolonnenmitarbeiter ermitteln
                For Each objMitarbeiter As DataObjects.DataObjectMitarbeiter In ListMitarbeiter
                    ' An employee counts as a team member only when the first entry of KO_Indices
                    ' is the team's index. A team with no members gives a message but still gets
                    ' an empty view.
                    If objMitarbeiter.KO_Indices.Count > 0 Then
                        If objMitarbeiter.KO_Indices(0) = CType(radcboKolonne.SelectedItem, DataObjects.DataObjectKolonne).KO_Index Then
                            KOMitarbeiter.Add(objMitarbeiter)
                        End If
                    End If
                Next
                If KOMitarbeiter.Count = 0 Then
                    MessageBox.Show("Der Kolonne: " & CType(radcboKolonne.SelectedItem, DataObjects.DataObjectKolonne).Bezeichnung & " wurden keine Mitarbeiter zugerordnet.", "Kolonnenansicht...", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
                radschedUrlPlaner.DataContext = New ViewModelUrlPlaner(CInt(radcboKalenderjahr.SelectedItem),
                                                                       KOMitarbeiter,
                                                                       ListProjektDaten,
                                                                       chkPrjDataVisible.IsChecked.Value)
            Else
                ' --- alle Mitarbeiter
                radschedUrlPlaner.DataContext = New ViewModelUrlPlaner(CInt(radcboKalenderjahr.SelectedItem),
                                                                       ListMitarbeiter,
                                                                       ListProjektDaten,
                                                                       chkPrjDataVisible.IsChecked.Value)
            End If
            ' Set after the new DataContext so the view opens at the requested date;
            ' VisibleRangeChanged then keeps it inside the year.
            radschedUrlPlaner.CurrentDate = pdatSelected

            ' SetDataJahresübersicht reads the _ListProjektDaten field directly, so it relies on
            ' the property having been read above to load it.
            SetDataJahresübersicht()
            Me.Cursor = Nothing
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Setzt die Jahresübersicht für den Urlaub 
    ''' </summary>
    Public Sub SetDataJahresübersicht()
        ' Builds one overview bar per vacation row of the selected year and sets the overview's
        ' period to that year, with 21 days visible from the scheduler's CurrentDate.
        Dim datJahrBeginn As Date
        Dim datJahrEnde As Date
        Try
            Me.Cursor = Cursors.Wait
            datJahrBeginn = New Date(CInt(radcboKalenderjahr.SelectedItem), 1, 1)
            datJahrEnde = New Date(CInt(radcboKalenderjahr.SelectedItem), 12, 31)

            _JahresübersichtItems = New List(Of Item)()
            Dim lstPrjDatenUrlaub As List(Of DataObjects.DataObjectProjektdaten) = Nothing
            ' Sorted by employee number so the name lookup below runs once per employee instead of
            ' once per row. Rows whose employee is not in ListMitarbeiter get an empty name and
            ' are skipped.
            lstPrjDatenUrlaub = _ListProjektDaten.FindAll(Function(fc) fc.StdPrjIndex = CInt(AppSettings.AppPlanMode.PLM_URLAUB)).OrderBy(Function(fc) fc.Nummer).ToList
            Dim strMitarbeiterNummer As String = String.Empty
            Dim objMitarbeiter As DataObjects.DataObjectMitarbeiter = Nothing
            Dim strBezeichnung As String = String.Empty
            For Each objPrjDatenUrlaub As DataObjects.DataObjectProjektdaten In lstPrjDatenUrlaub
                If objPrjDatenUrlaub.Nummer <> strMitarbeiterNummer Then
                    strMitarbeiterNummer = objPrjDatenUrlaub.Nummer
                    objMitarbeiter = ListMitarbeiter.Find(Function(f) f.Nummer = objPrjDatenUrlaub.Nummer)
                    If Not IsNothing(objMitarbeiter) Then
                        strBezeichnung = objMitarbeiter.Name1
                    Else
                        strBezeichnung = String.Empty
                    End If
                End If
                If strBezeichnung <> String.Empty Then
                    ' Each bar lasts 1439 minutes, one minute short of a full day, so it ends
                    ' within its own day.
                    _JahresübersichtItems.Add(New Item() With {.Beschriftung = strBezeichnung,
                                                               .DatumVon = CDate(objPrjDatenUrlaub.Datum),
                                                               .Dauer = TimeSpan.FromMinutes(1439),
                                                               .Gruppe = Nothing,
                                                               .Hintergrund = New SolidColorBrush(Colors.LightYellow),
                                                               .Rahmen = New SolidColorBrush(Colors.Navy),
                                                               .ToolTipText = strBezeichnung
                                                           })
                End If
            Next

            ' PeriodStart and PeriodEnd are set before AnnotationsSource, because
            ' CreateAnnotationsSource reads them.
            With radtliJahresübersicht
                .PeriodStart = datJahrBeginn
                .PeriodEnd = datJahrEnde
                .VisiblePeriodStart = radschedUrlPlaner.CurrentDate
                .VisiblePeriodEnd = DateAdd(DateInterval.Day, _VisibleDaysJahresübersicht, radschedUrlPlaner.CurrentDate)
                .ItemsSource = _JahresübersichtItems
                ' --- Annotations (Feiertage und Wochenenden)
                .AnnotationsSource = CreateAnnotationsSource()
            End With

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' The cursor is reset here even when an error was shown.
            Me.Cursor = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' With True it opens the 400-pixel edit column and locks the menu and the dimmed scheduler
    ''' while editing. With False it hides the column and unlocks both, as InitControls and the
    ''' panel buttons do.
    ''' </summary>
    Private Sub SetGridWidthEditMode(Optional pbolOpen As Boolean = True)
        Try
            If pbolOpen Then
                grdcolEdit.Width = New GridLength(400)
                Me.radmnuUrlPlaner.IsEnabled = False
                Me.radschedUrlPlaner.IsEnabled = False
                Me.radschedUrlPlaner.Opacity = 0.5
            Else
                grdcolEdit.Width = New GridLength(0)
                Me.radmnuUrlPlaner.IsEnabled = True
                Me.radschedUrlPlaner.IsEnabled = True
                Me.radschedUrlPlaner.Opacity = 1
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

End Class
End Namespace
