' Drives a window that loads a set of time bookings, validates each one against employee,
' wage-type, project and working-time-group master data, and shows the results as sorted view
' models in a grid. Loading happens once the window has rendered. Evt_Zeitwerte_Loaded first hides
' the navigation bar. Evt_Zeitwerte_ContentRendered then fills the grid, sets IsContentRendered
' and shows the bar with the times panel selected. Both selection handlers do nothing until
' IsContentRendered is True. Other handlers keep the begin, end, duration and billed-hours fields
' in step, walk focus through them, search employees by name and start an external report of the
' import protocol.
Imports System.Collections.ObjectModel
Imports System.Linq
Imports Common.Windows
Imports System.IO
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView

Imports ViewModels.ZeitwertViewModel

Imports Common.VB
Imports Common.VB.Attributes
Imports Common.VB.Classes.DateTimeFunctions
Imports Common.VB.Dialogs
Imports Common.VB.Interfaces
Imports Common.VB.Data.Entities

Partial Public Class Zeitwerte
    Inherits System.Windows.Window
    Implements IViewStateManagerClient

    ''' <summary>
    ''' Sets the window language from the current culture's IETF tag so WPF bindings format dates
    ''' and numbers the way the user's system does.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)
    End Sub

    ''' <summary>
    ''' Shows or hides the borWait overlay and sets its message text. Evt_Zeitwerte_ContentRendered
    ''' calls it before its long synchronous loading and again to hide it.
    ''' </summary>
    Public Sub InfoPanel(pstrInfoText As String, Optional pbolActivate As Boolean = True)
        With borWait
            .Visibility = If(pbolActivate, Visibility.Visible, Visibility.Collapsed)
            txbInfoText.Text = pstrInfoText
            ' A synchronous Invoke at Background priority returns only after the dispatcher has
            ' handled its higher-priority queued work, including layout and render. This lets the
            ' message appear before the calling method blocks the UI thread.
            .Dispatcher.Invoke(Sub() RefreshInfoText(), System.Windows.Threading.DispatcherPriority.Background)
        End With
    End Sub

    Private Sub RefreshInfoText()
        borWait.UpdateLayout()
    End Sub

    ''' <summary>
    ''' Recalculates the time fields from whichever one was just left. Begin and end give duration
    ''' and billed hours. Duration gives end and billed hours. Billed hours give end and duration.
    ''' Each branch acts only when every field it reads has a value, and any exception is shown in a
    ''' message box.
    ''' </summary>
    Private Sub Evt_raddtpBeginnEndeDauer_LostFocus(sender As Object, e As RoutedEventArgs)
        Try

            Dim dblTimeSpanHr As Double

            If sender Is radmskBeginn Or sender Is radmskEnde Then
                If radmskBeginn.Value.HasValue And radmskEnde.Value.HasValue Then
                    Dim dtmBeginn As Date = radmskBeginn.Value
                    Dim dtmEnde As Date = radmskEnde.Value

                    ' DateDiff counts whole minutes between the full dates, so a span across
                    ' midnight counts too. For example, 08:00 to 16:30 gives 510.
                    dblTimeSpanHr = DateDiff(DateInterval.Minute, dtmBeginn, dtmEnde)

                    ' A zero or negative span leaves duration and billed hours unchanged. A
                    ' positive one such as 510 minutes becomes 8.5 hours, which is written to both
                    ' fields.
                    If dblTimeSpanHr > 0 Then
                        dblTimeSpanHr = Math.Round(dblTimeSpanHr / 60, 2)
                        Dim dtmVerbraucht As Date = ConvertHoursToHHMMDate(dblTimeSpanHr)
                        radmskStdHHMM.Value = dtmVerbraucht
                        radnumVerrechnet.Value = dblTimeSpanHr
                    End If
                End If
            Else
                ' Only the hour and minute of radmskStdHHMM are read as the duration. The new end
                ' keeps the calendar date already in radmskEnde.
                If sender Is radmskStdHHMM Then

                    If radmskStdHHMM.Value.HasValue And radmskBeginn.Value.HasValue And radmskEnde.Value.HasValue Then
                        Dim intDauerHr As Integer, intDauerMin As Integer, intDauerGesamtMin As Integer
                        intDauerHr = DatePart(DateInterval.Hour, radmskStdHHMM.Value.Value)
                        intDauerMin = DatePart(DateInterval.Minute, radmskStdHHMM.Value.Value)
                        intDauerGesamtMin = intDauerHr * 60 + intDauerMin  ' DauerMin
                        Dim intEndeGesamtMin As Integer
                        ' The end is counted in minutes from midnight of the begin time. For
                        ' example, begin 08:15 (495) plus duration 02:30 (150) gives 645 minutes,
                        ' and billed hours become 2.5.
                        intEndeGesamtMin = DatePart(DateInterval.Hour, radmskBeginn.Value.Value) * 60 + DatePart(DateInterval.Minute, radmskBeginn.Value.Value) + intDauerGesamtMin
                        ' The / operator yields a Double, so 645 minutes is passed as 10.75 hours,
                        ' not truncated to 10.
                        Dim dtmEndeHHMM As Date = ConvertHoursToHHMMDate(intEndeGesamtMin / 60)
                        Dim dtmEndeSum As New Date(DatePart(DateInterval.Year, radmskEnde.Value.Value), DatePart(DateInterval.Month, radmskEnde.Value.Value), DatePart(DateInterval.Day, radmskEnde.Value.Value),
                                                   DatePart(DateInterval.Hour, dtmEndeHHMM), DatePart(DateInterval.Minute, dtmEndeHHMM), 0)
                        radmskEnde.Value = dtmEndeSum
                        radnumVerrechnet.Value = Math.Round(intDauerGesamtMin / 60, 2)
                    End If
                Else
                    ' The billed hours are turned into minutes with CInt, which rounds to the
                    ' nearest whole minute. For example, begin 08:00 (480) plus 1.25 hours gives
                    ' 555, so the end becomes 9.25 hours on radmskEnde's date.
                    If sender Is radnumVerrechnet Then
                        If radnumVerrechnet.Value.HasValue And radmskBeginn.Value.HasValue And radmskEnde.Value.HasValue Then
                            Dim intBeginnGesamtMin As Integer
                            intBeginnGesamtMin = DatePart(DateInterval.Hour, radmskBeginn.Value.Value) * 60 + DatePart(DateInterval.Minute, radmskBeginn.Value.Value)

                            Dim intEndeGesamtMin As Integer
                            intEndeGesamtMin = intBeginnGesamtMin + CInt(radnumVerrechnet.Value.Value * 60)
                            Dim dtmEndeHHMM As Date = ConvertHoursToHHMMDate(intEndeGesamtMin / 60)
                            Dim dtmEndeSum As New Date(DatePart(DateInterval.Year, radmskEnde.Value.Value), DatePart(DateInterval.Month, radmskEnde.Value.Value), DatePart(DateInterval.Day, radmskEnde.Value.Value),
                                                   DatePart(DateInterval.Hour, dtmEndeHHMM), DatePart(DateInterval.Minute, dtmEndeHHMM), 0)
                            radmskEnde.Value = dtmEndeSum

                            ' The duration is taken back from the two minute counts, so it equals
                            ' the rounded minutes of the billed hours. In the example, 555 minus
                            ' 480 gives 75 minutes, shown as 1.25 hours.
                            Dim intDauerGesamtMin As Integer = intEndeGesamtMin - intBeginnGesamtMin
                            Dim dtmDauerSum As Date = ConvertHoursToHHMMDate(intDauerGesamtMin / 60)
                            radmskStdHHMM.Value = dtmDauerSum
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the project column's visibility tied to grouping. Placing a group on that column makes
    ''' it visible, and removing the group hides it again. Groupings on other columns have no
    ''' effect.
    ''' </summary>
    Private Sub Evt_radgrdZeitwerte_Grouping(sender As Object, e As GridViewGroupingEventArgs) Handles radgrdZeitwerte.Grouping
        Try
            Dim cgd As ColumnGroupDescriptor = e.GroupDescriptor
            If cgd.Column.Name = radgrdcolProjekt.Name Then
                If e.Action = GroupingEventAction.Place Then
                    radgrdcolProjekt.IsVisible = True
                ElseIf e.Action = GroupingEventAction.Remove Then
                    radgrdcolProjekt.IsVisible = False
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Re-runs the assignment routine for whichever navigation panel is open when the booking
    ''' grid's selection changes. Changes during the initial load are ignored until
    ''' IsContentRendered is set.
    ''' </summary>
    Private Sub Evt_radgrdZeitwerte_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.SelectionChangeEventArgs) Handles radgrdZeitwerte.SelectionChanged
        Try
            If Not IsContentRendered Then Exit Sub
            Cursor = System.Windows.Input.Cursors.Wait

            If Not IsNothing(CType(radgrdZeitwerte.SelectedItems, ObservableCollection(Of Object))) Then

                If radobiMitarbeiter.IsSelected Then
                    SetMitarbeiterZuordnung()
                ElseIf radobiZeiten.IsSelected Then
                    SetZeitenZuordnung()
                ElseIf radobiLohnarten.IsSelected Then
                    SetLohnartenZuordnung()
                ElseIf radobiProjekt.IsSelected Then
                    SetProjektZuordnung()
                ElseIf radobiTätigkeit.IsSelected Then
                    SetTätigkeitZuordnung()
                End If

            End If

            Cursor = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' On Tab or Enter, moves focus along the chain begin, end, duration, billed hours, OK button.
    ''' Leaving a field raises its LostFocus, which the recalculation handler above reacts to.
    ''' </summary>
    Private Sub Evt_radmskBeginnEnde_KeyUp(sender As Object, e As KeyEventArgs)
        Try
            If e.Key = Key.Tab Or e.Key = Key.Enter Then
                If sender Is radmskBeginn Then
                    radmskEnde.Focus()
                ElseIf sender Is radmskEnde Then
                    radmskStdHHMM.Focus()
                ElseIf sender Is radmskStdHHMM Then
                    radnumVerrechnet.Focus()
                ElseIf sender Is radnumVerrechnet Then
                    radbtnOKZeiten.Focus()
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the panel picked in the outlook bar. The employee, times, wage-type and project grids
    ''' all receive MitarbeiterAuswahlListe the first time they are shown, and each choice then
    ''' calls its matching Set*Zuordnung routine.
    ''' </summary>
    Private Sub Evt_radoutNavigation_SelectionChanged(sender As Object, e As RadSelectionChangedEventArgs)
        Try

            If Not IsContentRendered Then Exit Sub

            If TypeOf sender Is RadOutlookBar Then

                ' With Select Case True, the first case whose comparison is True runs. An item
                ' that matches no case does nothing.
                Select Case True
                    Case (CType(sender, RadOutlookBar).SelectedItem Is radobiMitarbeiter)
                        If IsNothing(radgrdMitarbeiter.ItemsSource) Then
                            radgrdMitarbeiter.ItemsSource = MitarbeiterAuswahlListe
                        End If
                        SetMitarbeiterZuordnung()
                    Case (CType(sender, RadOutlookBar).SelectedItem Is radobiZeiten)
                        If IsNothing(radgrdZeiten.ItemsSource) Then
                            radgrdZeiten.ItemsSource = MitarbeiterAuswahlListe
                        End If
                        SetZeitenZuordnung()
                    Case (CType(sender, RadOutlookBar).SelectedItem Is radobiLohnarten)
                        If IsNothing(radgrdLohnarten.ItemsSource) Then
                            radgrdLohnarten.ItemsSource = MitarbeiterAuswahlListe
                        End If
                        SetLohnartenZuordnung()
                    Case (CType(sender, RadOutlookBar).SelectedItem Is radobiProjekt)
                        If IsNothing(radgrdProjekt.ItemsSource) Then
                            radgrdProjekt.ItemsSource = MitarbeiterAuswahlListe
                        End If
                        SetProjektZuordnung()
                    ' The activity panel gets no ItemsSource here, only its assignment routine.
                    Case (CType(sender, RadOutlookBar).SelectedItem Is radobiTätigkeit)
                        SetTätigkeitZuordnung()
                End Select

            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Selects employees whose Name1 contains the search text. Trimmed empty text clears the
    ''' selection, and one or two characters change nothing. If the grid's ItemsSource is still
    ''' Nothing, the cast yields Nothing, FindAll throws, and the Catch reports the error.
    ''' </summary>
    Private Sub Evt_txtSuchbegriff_TextChanged(sender As Object, e As TextChangedEventArgs)
        Try
            If txtSuchbegriff.Text.Trim.Length = 0 Then
                CType(radgrdMitarbeiter.SelectedItems, ObservableCollection(Of Object)).Clear()
            Else

                If txtSuchbegriff.Text.Trim.Length >= 3 Then
                    radgrdMitarbeiter.SelectedItem = Nothing
                    ' Both sides are upper-cased, so the match ignores case. For example, "mül"
                    ' finds "Müller".
                    Dim lstMitarbeiterFound As List(Of ViewModels.MitarbeiterAuswahlViewModel) =
                        CType(radgrdMitarbeiter.ItemsSource, List(Of ViewModels.MitarbeiterAuswahlViewModel)).
                            FindAll(Function(f) f.Model.Name1.ToUpper.Contains(txtSuchbegriff.Text.Trim.ToUpper))
                    If Not IsNothing(lstMitarbeiterFound) AndAlso lstMitarbeiterFound.Count > 0 Then

                        For Each ma In lstMitarbeiterFound
                            CType(radgrdMitarbeiter.SelectedItems, ObservableCollection(Of Object)).Add(ma)
                        Next
                        ' Scrolls to the first entry in SelectedItems so that at least one match
                        ' is visible.
                        radgrdMitarbeiter.ScrollIntoView(CType(radgrdMitarbeiter.SelectedItems, ObservableCollection(Of Object))(0))

                    End If

                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the master data, validates every booking, builds and sorts the view models, binds them
    ''' to the grid, and only then enables the navigation bar. The Finally resets the cursor and
    ''' hides the overlay even after a failure.
    ''' </summary>
    Private Sub Evt_Zeitwerte_ContentRendered(sender As Object, e As System.EventArgs) Handles Me.ContentRendered
        Try
            Me.Cursor = Input.Cursors.Wait

            InfoPanel("Bitte etwas Geduld, Daten aus der ZeitApp werden geladen..." & vbCrLf & "(" & ItemsSource.Count.ToString & " Buchungen)")
            AppSettings.MitarbeiterStamm = SynchroData.GetDataMitarbeiterStammdaten()

            AppSettings.LohnartenStamm = SynchroData.GetDataLohnarten(0)

            AppSettings.ProjekteStamm = SynchroData.GetDataProjekte()

            AppSettings.ArbeitszeitGruppen = SynchroData.GetDataArbeitszeitGruppen()

            ' Builds a key for each project as the repair flag letter plus the project number. For
            ' example, a repair booking on project 4711 gives "R4711". This keeps repair and
            ' normal projects with the same number apart.
            Dim lstPrjSchluessel As List(Of String) =
                ItemsSource.Select(Function(z) If(z.Reparatur, "R", "P") & z.PrjNr).Distinct.ToList

            ' Narrows the project master list to the projects that the bookings actually
            ' reference. These are passed to validation and the lookups below.
            Dim lstBuWerteZeitInfo As List(Of DataObjects.Projekt) =
                (From row In AppSettings.ProjekteStamm Where lstPrjSchluessel.Contains(If(row.Reparatur, "R", "P") & row.PrjNr)).ToList

            ' The validation cache is emptied before the loop, so each run validates against the
            ' current set of bookings only.
            ZeitwertValidierung.NachkaBuchungenChacheLeeren()
            For Each BuchungsfileZeile In ItemsSource
                ZeitwertValidierung.ZeitwertValidieren(BuchungsfileZeile, ItemsSource, lstBuWerteZeitInfo, AppSettings.LohnartenStamm, AppSettings.MitarbeiterStamm)
            Next

            '24.09.2019, aufgrund der Validierungsergebnisse -> ZeitwerteViewModel erzeugen:
            Dim lstZeitwerteViewModels As New List(Of ViewModels.ZeitwertViewModel)

            For Each BuchungsfileZeile In ItemsSource
                ' This lookup matches on PrjNr and the repair flag, so an R and a P project with
                ' the same number are kept apart.
                Dim Projekt As DataObjects.Projekt = lstBuWerteZeitInfo.Find(Function(f) f.PrjNr = BuchungsfileZeile.PrjNr AndAlso f.Reparatur = BuchungsfileZeile.Reparatur)
                ' A missing project, employee or wage type is replaced by a stub that carries only
                ' the booking's number. The view model therefore always receives these three
                ' objects.
                If IsNothing(Projekt) Then
                    Projekt = New DataObjects.Projekt With {.PrjNr = BuchungsfileZeile.PrjNr,
                                                         .Reparatur = BuchungsfileZeile.Reparatur}
                End If

                Dim Mitarbeiter As Mitarbeiter = AppSettings.MitarbeiterStamm.Find(Function(f) f.Nummer = BuchungsfileZeile.MitarbeiterNr)
                If IsNothing(Mitarbeiter) Then Mitarbeiter = New Mitarbeiter With {.Nummer = BuchungsfileZeile.MitarbeiterNr}

                Dim Lohnart As DataObjects.Lohnart = AppSettings.LohnartenStamm.Find(Function(f) f.Nummer = BuchungsfileZeile.LohnartNr)
                If IsNothing(Lohnart) Then Lohnart = New DataObjects.Lohnart With {.Nummer = BuchungsfileZeile.LohnartNr}

                ' No stub is made here; the working-time group stays Nothing when no group has the
                ' employee's working-time group.
                Dim AzGruppe As ArbeitszeitGruppe = AppSettings.ArbeitszeitGruppen.Find(Function(f) f.ArbeitszeitGruppenGuid = Mitarbeiter.ArbeitszeitGruppenGuid)

                ' Each view model combines the booking with its resolved project, employee, wage
                ' type, working-time group and the current user's name.
                Dim ZeitwertVM As New ViewModels.ZeitwertViewModel(
                    BuchungsfileZeile,
                    Projekt,
                    Mitarbeiter,
                    Lohnart,
                    AzGruppe,
                    AppSettings.Benutzer.Name)

                lstZeitwerteViewModels.Add(ZeitwertVM)
            Next

            ' The grid's initial order is project heading, then date, employee name, begin and
            ' end.
            lstZeitwerteViewModels =
                lstZeitwerteViewModels _
                .OrderBy(Function(z) z.ProjektÜberschrift) _
                .ThenBy(Function(z) z.Datum) _
                .ThenBy(Function(z) z.MitarbeiterName) _
                .ThenBy(Function(z) z.Beginn) _
                .ThenBy(Function(z) z.Ende) _
                .ToList

            lstZeitwerteViewModels.ForEach(Sub(z) VM.Zeitwerte.Add(z))

            radgrdZeitwerte.ItemsSource = VM.Zeitwerte

            ' The mark-all box is checked only when every view model has Import set.
            ' Enumerable.All returns True for an empty list.
            chkMarkierung.IsChecked = VM.Zeitwerte.All(Function(z) z.Import)

            ' The dirty flag is cleared after filling, so the initial load does not count as a
            ' user change.
            VM.IsDirty = False
            InfoPanel(String.Empty, False)

            ' Evt_radoutNavigation_SelectionChanged returns early while IsContentRendered is
            ' False. The flag is therefore set before radobiZeiten is selected, so the times grid
            ' is filled and assigned.
            IsContentRendered = True
            With radoutNavigation
                .IsEnabled = True
                .Visibility = Visibility.Visible
                .SelectedItem = radobiZeiten

            End With

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Cursor = Nothing
            InfoPanel(String.Empty, False)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the given view models as a protocol XML file into the report temp folder and starts
    ''' the external report program on that file. It stops with a message when the program's file is
    ''' not found.
    ''' </summary>
    Private Sub ImportprotokollDrucken(pImportZeitwerte As List(Of ViewModels.ZeitwertViewModel))
        Try

            If Not File.Exists(Common.VB.Classes.Reporting.WinReportHelper.WinReportFilePath) Then
                MessageBox.Show("Das Druckprogramm (WinReport.exe) liegt nicht im Ordner: " & vbCrLf & IO.Path.GetDirectoryName(Common.VB.Classes.Reporting.WinReportHelper.WinReportFilePath) & " vor.", String.Empty, MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            Dim strReportPath As String = Common.VB.Classes.Reporting.WinReportHelper.TempPath
            If Not Directory.Exists(strReportPath) Then
                Directory.CreateDirectory(strReportPath)
            End If

            ' The file name is the current time formatted as yyMMddHHmmss, so two calls within the
            ' same second use the same file.
            Dim strXmlFilePath As String = String.Concat(strReportPath, "\", DateTime.Now.ToString("yyMMddHHmmss"), ".xml")
            XML.WriteXMLFile_Protokoll(strXmlFilePath, pImportZeitwerte)

            If File.Exists(strXmlFilePath) Then

                Const strReportModulKey As String = "5001"
                ' The argument string names the module, company number, mode, window title and XML
                ' path. The quoted values keep a path with spaces in one argument.
                Common.VB.Classes.Reporting.WinReportHelper.StartWinReport(
                        "Modul=""" & strReportModulKey & """" &
                        " FirmenNr=" & AppSettings.DataAccess.FirmenNr.ToString &
                        " Modus=""" & "P" & """" &
                        " WinTitle=""" & "Importprotokoll" & """" &
                        " XML=""" & strXmlFilePath & """",
                        False)

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the navigation bar and clears its selection while loading.
    ''' Evt_Zeitwerte_ContentRendered shows it again and selects the times panel once the data is
    ''' ready.
    ''' </summary>
    Private Sub Evt_Zeitwerte_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        With radoutNavigation
            .Visibility = Visibility.Collapsed
            .SelectedItem = Nothing
        End With
    End Sub
End Class
