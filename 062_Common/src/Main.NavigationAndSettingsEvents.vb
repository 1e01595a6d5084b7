' Handles the main window's workload calculation button, navigation actions, settings page and
' project overview schedule view. Most handlers read or change the shared AppSettings state: the
' in-memory Bauphase list of the project overview, the company settings and the company address.
' Selecting the configuration item in the outlook bar fills the settings page from that state and
' then attaches the handlers for federal state, holiday year and postal code. In the schedule
' view, the built-in appointment dialogs are replaced by a chain of checks, and editing then goes
' to BauphaseEdit. Every handler catches its own exceptions and reports them in a message box.
Imports Microsoft.Win32
Imports Common.VB.Data.Entities
Imports CommonPlanBZP.DataObjects
Imports CommonPlanBZP.Classes
Imports System.Windows.Automation.Peers
Imports System.Drawing.Printing
Imports System.Printing
Imports Telerik.Windows.Documents.Model
Imports Telerik.Windows.Documents.Spreadsheet.FormatProviders.OpenXml.Xlsx
Imports Telerik.Windows.Documents.Spreadsheet.Model
Imports Telerik.Windows.Documents.Fixed.Model
Imports Telerik.Windows.Documents.Fixed.FormatProviders.Pdf
Imports Telerik.Windows.Documents.Spreadsheet.Expressions.Functions
Imports Common.VB.Dialogs
Imports System.Data.Common
Imports System.ServiceModel
Imports System.IO.IsolatedStorage
Imports CommonPlanBZP.Windows
Imports Dokumentenmanagement.API
Imports Telerik.Windows.Controls
Imports Common.VB.Data
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media
Imports System.Windows
Imports System.Windows.Input
Imports Telerik.Windows.Media
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Documents.FormatProviders.OpenXml.Word
Imports Telerik.Windows.Documents.Model.Styles
Imports Common.VB
Imports Common.VB.UserControls
Imports Telerik.Windows.Controls.ScheduleView
Imports System.Web
Imports CommonWin
Imports Telerik.Windows.Documents.Flow.Model
Imports BZPData

Partial Public Class Main

    Private Sub Event_btnAuslastungStart_Click(sender As Object, e As RoutedEventArgs) Handles btnAuslastungOK.Click
        Try
            Dim lstBauphasen As List(Of Bauphase)
            Dim datVon, datBis As Date

            ' Only a click on btnAuslastungOK runs the range check. IsDate is False for an empty
            ' picker, so both dates must be set. Bis may equal Von, which gives a one-day range.
            ' Von on the 10th and Bis on the 9th is rejected before any data is loaded.
            If sender Is btnAuslastungOK Then
                If IsDate(raddtpAuslastungVon.SelectedDate) AndAlso IsDate(raddtpAuslastungBis.SelectedDate) AndAlso raddtpAuslastungBis.SelectedDate >= raddtpAuslastungVon.SelectedDate Then
                    datVon = raddtpAuslastungVon.SelectedDate
                    datBis = raddtpAuslastungBis.SelectedDate
                Else
                    MessageBox.Show(Me, "Bitte geben Sie einen gültigen Zeitraum ein.",
                                    "Berechnung Mitarbeiterauslastung...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Return
                End If
            End If

            ' The complete phase list for the overview is loaded fresh and handed to
            ' AuslastungUpdatePro together with the validated range. That method does the actual
            ' workload calculation.
            lstBauphasen = ProjektData.GetDataProjektÜbersicht("")

            AuslastungUpdatePro(lstBauphasen, datVon, datBis)

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radbtnAuslastungStart_Click()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#Region "Events Navigation"

    Private Sub Event_radbtnProjektAbhängigkeitenLöschen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnProjektAbhängigkeitenLöschen.Click
        Dim bolIstReparatur As Boolean
        Dim strPrjNr As String
        Dim intAnzahlAbhängigkeiten As Integer

        Try
            ' Predecessor links are only handled in the standard view, so the company-wide default
            ' of column planning blocks the function before anything is read.
            If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                MessageBox.Show("Diese Funktion ist in der Kolonnenansicht nicht möglich.", "Abhängigkeiten löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If

            ' bolIstReparatur starts as False, so it has a defined value after the lookup. Its
            ' value then decides whether repair phases or normal phases of the project are
            ' affected.
            bolIstReparatur = False
            strPrjNr = GetProjektNrFromScheduleView(bolIstReparatur)
            ' The text "Reparatur" identifies a selection that stands for the repair projects as a
            ' group rather than for one project. Clearing across all repair projects is refused.
            If strPrjNr = "Reparatur" Then
                MessageBox.Show(Me, "Es ist nicht möglich die Abhängigkiten aller Reparaturprojekte zu löschen.",
                                "Abhängigkeite löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If
            ' Nothing means no row is selected in the schedule view, so the user is told how to
            ' pick a project first.
            If IsNothing(strPrjNr) Then
                MessageBox.Show(Me, "Bitte wählen Sie ein Projekt aus." & vbCrLf &
                                "Klicken Sie hierzu innerhalb der Projektübersicht auf die Zeile mit dem Projekt (beliebiger Tag) und wiederholen Sie anschließend den Vorgang.",
                                    "Abhängigkeiten löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If

            intAnzahlAbhängigkeiten = 0
            ' The first pass only counts, so the user can see the number in the confirmation
            ' prompt. Only phases with a predecessor ID above zero are counted. For example, a
            ' project with three phases of which two have predecessors shows 2.
            For Each objBauphase As Bauphase In AppSettings.ProjektÜbersichtBauphasen
                ' In Visual Basic, And binds tighter than Or. The condition therefore reads
                ' (repair and phase is repair) or (not repair and phase is not repair), which
                ' means the phase's Reparatur flag must equal bolIstReparatur. A normal project
                ' and a repair project with the same PrjNr are kept apart this way.
                If bolIstReparatur And objBauphase.Reparatur Or Not bolIstReparatur And Not objBauphase.Reparatur Then
                    If objBauphase.PrjNr = strPrjNr Then
                        If objBauphase.VorgängerBauphase > 0 Then intAnzahlAbhängigkeiten += 1
                    End If
                End If
            Next
            If intAnzahlAbhängigkeiten > 0 Then
                If MessageBox.Show(Me, "Im Projekt: " & strPrjNr & " wurde(n) " & intAnzahlAbhängigkeiten.ToString & " Abhängigkeit(en) definiert." & vbCrLf &
                                "Sollen die Abhängigkeiten (=Beziehung zu Vorhängerbauphasen) jetzt gelöscht werden?",
                                "Abhängigkeiten löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                    ' The second pass checks PrjNr before the repair flag, which is the reverse of
                    ' the counting loop but selects the same phases. Every matching phase has its
                    ' predecessor and its delay reset to zero, including phases that had no
                    ' predecessor.
                    For Each objBauphase As Bauphase In AppSettings.ProjektÜbersichtBauphasen
                        If objBauphase.PrjNr = strPrjNr Then
                            If bolIstReparatur And objBauphase.Reparatur Or Not bolIstReparatur And Not objBauphase.Reparatur Then
                                objBauphase.VorgängerBauphase = 0
                                objBauphase.Verzug = 0
                            End If
                        End If
                    Next
                    ' The change exists only in the in-memory Bauphase objects, so the project
                    ' data is flagged as changed for whoever persists it.
                    AppSettings.PrjChanged = True
                End If
            Else
                MessageBox.Show(Me, "In diesem Projekt sind keine Abhängigkeiten (=Vorgängerbauphasen) definiert.", "Löschen von Abhängigkeiten...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radbtnProjektAbhängigkeitenLöschen_Click()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radbtnProjektSuchen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnProjektSuchen.Click
        Try
            Dim Liste As List(Of Common.VB.UserControls.FindListUserControl.FieldInfo)
            Dim lstTemp As List(Of Object)

            ' The column definitions for the search list have all columns read-only and none
            ' filterable. Only the first five are visible, and the SelectAll field is hidden and
            ' not sortable.
            Liste = New List(Of Common.VB.UserControls.FindListUserControl.FieldInfo)
            Liste.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo() With {.FieldName = "PrjNr", .Header = "Projekt-Nr.", .IsReadOnly = True,
                      .IsSortable = True, .IsFilterable = False, .IsVisible = True, .Width = 70})
            Liste.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo() With {.FieldName = "Suchbegriff", .Header = "Suchbegriff", .IsReadOnly = True,
                      .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            Liste.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo() With {.FieldName = "Kunde", .Header = "Kunde", .IsReadOnly = True,
                      .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            Liste.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo() With {.FieldName = "Telefon", .Header = "Telefon", .IsReadOnly = True,
                      .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            Liste.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo() With {.FieldName = "PrjBezeichnung", .Header = "Bezeichnung", .IsReadOnly = True,
                      .IsSortable = True, .IsFilterable = False, .IsVisible = True})
            Liste.Add(New Common.VB.UserControls.FindListUserControl.FieldInfo() With {.FieldName = "SelectAll", .Header = "", .IsReadOnly = True,
                      .IsSortable = False, .IsFilterable = False, .IsVisible = False})
            ' The source is the shared ProjektAuswahl list, and single selection is requested.
            ' This is why the result can be cast back to ProjektAuswahl and only its first entry
            ' is used.
            lstTemp = FindList.ShowFindList(AppSettings.ProjektAuswahl.OfType(Of Object)().ToList(), Liste, "Projektauswahl...", System.Windows.Controls.SelectionMode.Single, True, "", "", 0, 0, False, False, "", Nothing, False)
            ' An empty result leaves the current project open. Otherwise the chosen project number
            ' is opened through OpenProjekt.
            If lstTemp.Count > 0 Then
                OpenProjekt(CType(lstTemp(0), DataObjects.ProjektAuswahl).PrjNr, False)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radbtnProjektSuchen_Click()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region

#Region "Events Einstellungen"

    Private Sub Event_radcolAuslastung_SelectedColorChanged(sender As Object, e As EventArgs) Handles radcolAuslastung.SelectedColorChanged
        Try
            ' The colour goes to the progress bar whose radio button is checked. This way one
            ' colour picker serves all three workload thresholds. If no radio button is checked,
            ' no bar changes.
            If radFarbeAuslastung1.IsChecked Then radprgFarbeAuslastung1.Foreground = New SolidColorBrush(radcolAuslastung.SelectedColor)
            If radFarbeAuslastung2.IsChecked Then radprgFarbeAuslastung2.Foreground = New SolidColorBrush(radcolAuslastung.SelectedColor)
            If radFarbeAuslastung3.IsChecked Then radprgFarbeAuslastung3.Foreground = New SolidColorBrush(radcolAuslastung.SelectedColor)

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radcolAuslastung_SelectedColorChanged()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radoutNavigation_SelectionChanged(sender As Object, e As RoutedEventArgs) Handles radoutNavigation.SelectionChanged
        Try
            ' SelectionChanged is a routed event, so it can also arrive from selectors nested
            ' inside the outlook bar. Only events raised by the outlook bar itself are handled
            ' here. AddedItems(0) is then the newly chosen outlook item.
            If TypeOf CType(e, Telerik.Windows.Controls.RadSelectionChangedEventArgs).OriginalSource Is Telerik.Windows.Controls.RadOutlookBar Then
                If CType(CType(e, Telerik.Windows.Controls.RadSelectionChangedEventArgs).AddedItems(0), Telerik.Windows.Controls.RadOutlookBarItem).Name = "radobiKonfiguration" Then

                    'Datenkonfiguration
                    If IsNothing(radgrdFarben.ItemsSource) Then radgrdFarben.ItemsSource = AppSettings.Farben
                    chkSamstagArbeit.IsChecked = AppSettings.EinstellungenFirma.SamstagArbeit
                    chkGeräteAnzeigen.IsChecked = My.Settings.GeräteAnzeigen
                    chkFahrzeugeAnzeigen.IsChecked = My.Settings.FahrzeugeAnzeigen
                    If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                        radAnsichtStandard.IsChecked = True
                    Else
                        radAnsichtKolonne.IsChecked = True
                    End If
                    chkAnsichtKolonneMitSuchbegriff.IsChecked = AppSettings.EinstellungenFirma.AnsichtKolonnenplanungSuchbegriff
                    chkAnsichtStandardMitKolonne.IsChecked = AppSettings.EinstellungenFirma.AnsichtStandardKolonne
                    chkAnsichtStandardMitRechnung.IsChecked = AppSettings.EinstellungenFirma.AnsichtStandardRechnung

                    'Datenkonfiguration: Auslastungsfarben
                    radnumAmpel1.Value = AppSettings.EinstellungenFirma.AuslastungWert1
                    radnumAmpel2.Value = AppSettings.EinstellungenFirma.AuslastungWert2
                    radnumAmpel3.Value = AppSettings.EinstellungenFirma.AuslastungWert3
                    radprgFarbeAuslastung1.Foreground = AppSettings.ColorsAuslastung(0)
                    radprgFarbeAuslastung2.Foreground = AppSettings.ColorsAuslastung(1)
                    radprgFarbeAuslastung3.Foreground = AppSettings.ColorsAuslastung(2)
                    raddtpStichtagRückwirkend.SelectedDate = AppSettings.StichtagRückwirkend

                    'Mitarbeiterdaten
                    If AppSettings.Mitarbeiter.Count > 0 Then
                        radnumMitarbeiterAnzahl.Value = AppSettings.Mitarbeiter.Count
                        radnumMitarbeiterAnzahl.IsEnabled = False
                        txbAnzahlMitarbeiterInfo.Text = "Hinweis: Bei ihrem System wird die Anzahl der Mitarbeiter automatisch aus VelveLor übernommen." & vbNewLine &
                                                        "In der Mitarbeiterauflistung haben Sie die Möglichkeit die Farben für die Bauleiter einzustellen. " &
                                                        "Diese Einstellungen haben Einfluss auf die Darstellung im Projektkalender."
                        radgrdMitarbeiter.Visibility = Visibility.Visible
                    Else
                        radnumMitarbeiterAnzahl.Value = AppSettings.EinstellungenFirma.MitarbeiterAnzahlDefault
                        radnumMitarbeiterAnzahl.IsEnabled = True
                        txbAnzahlMitarbeiterInfo.Text = "Hinweis: Geben Sie hier die Anzahl der Mitarbeiter für die Berechnung der Auslastung ein."
                        radgrdMitarbeiter.Visibility = Visibility.Collapsed
                    End If

                    If IsNothing(radgrdMitarbeiter.ItemsSource) Then radgrdMitarbeiter.ItemsSource = AppSettings.Mitarbeiter

                    'Startjahr für Feiertage aufbauen
                    With radcboFeiertageJahr
                        ' The year list is rebuilt on each visit with 17 entries, one per year
                        ' from 2014 to 2030. The Tag of each entry holds the year as text.
                        .Items.Clear()
                        For i = 2014 To 2030
                            .Items.Add(New RadComboBoxItem() With {.Content = i.ToString, .Tag = i.ToString})
                        Next
                        ' The current year minus 2014 becomes the index, clamped to between 0 and
                        ' 16. A current year eleven past the first entry selects index 11. A year
                        ' beyond the last entry clamps to index 16, the last item.
                        .SelectedIndex = Math.Min(Math.Max(0, DatePart(DateInterval.Year, Date.Today) - 2014), .Items.Count - 1)
                    End With
                    'Bundesländer als Combobox aufbauen
                    Dim lstBundesländer As List(Of DataObjectBundesland)
                    Dim selectedBundesland As DataObjectBundesland
                    lstBundesländer = FeiertageXML.GetDataBundesländer(AppSettings.FirmenAdresse.NKZ)
                    ' A "no assignment" entry with ID 0 is put first only when the country has
                    ' more than one state. With a single state, the list holds just that state.
                    If lstBundesländer.Count > 1 Then lstBundesländer.Insert(0, New DataObjectBundesland With {.ID = 0, .Bezeichnung = "keine Zuordnung..."})
                    radcboBundesland.ItemsSource = lstBundesländer
                    ' The stored company state is looked up by ID among the loaded entries. A
                    ' stored ID that is missing from the list is treated as invalid.
                    selectedBundesland = lstBundesländer.FirstOrDefault(Function(bl) bl.ID = AppSettings.FirmenAdresse.Bundesland)
                    If IsNothing(selectedBundesland) Then
                        'Fehler im Aufruf des Bundeslandes --> zurücksetzen
                        AppSettings.FirmenAdresse.Bundesland = 0
                        radcboBundesland.SelectedValue = 0
                        Dim strErrMsg As String
                        strErrMsg = ""
                        ProjektData.UpdateFirmenAdresse(AppSettings.FirmenAdresse, strErrMsg)
                        If Not String.IsNullOrEmpty(strErrMsg) Then
                            Dim strMsg As String = "Fehler beim Zurücksetzen des Bundeslandes."
                            CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strErrMsg,
                                             "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                            ' On a failed save, the rest of the page setup is skipped after the
                            ' message. This covers the holiday list, the scaffolding values and
                            ' the handler wiring.
                            Return
                        End If
                    Else
                        radcboBundesland.SelectedValue = AppSettings.FirmenAdresse.Bundesland
                    End If

                    ' The holiday list is refreshed only after the state and the year have been
                    ' selected, so that it uses both current choices.
                    ListFeiertageBundeslandJahr()

                    radnumGerüstStichtag.Value = AppSettings.EinstellungenFirma.GerüstStichtagPrüfung
                    ' A stored value of 0 is replaced by 28 in the shared settings object before
                    ' it is shown. The input field therefore never starts at zero.
                    If AppSettings.EinstellungenFirma.GerüstVerlängern = 0 Then
                        'Eintrag "28" als default setzen
                        AppSettings.EinstellungenFirma.GerüstVerlängern = 28
                    End If
                    radnumGerüstVerlängern.Value = AppSettings.EinstellungenFirma.GerüstVerlängern

                    ' Removing the handler before adding it keeps exactly one subscription,
                    ' however often the configuration page is opened. On the first visit, the
                    ' selections set above happen before these handlers exist, so they do not
                    ' trigger them.
                    RemoveHandler radcboBundesland.SelectionChanged, AddressOf Event_radcboBundesland_SelectionChanged
                    AddHandler radcboBundesland.SelectionChanged, AddressOf Event_radcboBundesland_SelectionChanged
                    RemoveHandler radcboFeiertageJahr.SelectionChanged, AddressOf Event_radcboFeiertageJahr_SelectionChanged
                    AddHandler radcboFeiertageJahr.SelectionChanged, AddressOf Event_radcboFeiertageJahr_SelectionChanged

                    txtPLZ.Text = AppSettings.FirmenAdresse.PLZ
                    ' The postal code handlers are wired the same way, with one subscription each
                    ' for losing focus, typed text and key presses.
                    RemoveHandler txtPLZ.LostFocus, AddressOf Event_txtPLZ_LostFocus
                    AddHandler txtPLZ.LostFocus, AddressOf Event_txtPLZ_LostFocus
                    RemoveHandler txtPLZ.PreviewTextInput, AddressOf Event_txtPLZ_PreviewTextInput
                    AddHandler txtPLZ.PreviewTextInput, AddressOf Event_txtPLZ_PreviewTextInput
                    RemoveHandler txtPLZ.PreviewKeyDown, AddressOf Event_txtPLZ_PreviewKeyDown
                    AddHandler txtPLZ.PreviewKeyDown, AddressOf Event_txtPLZ_PreviewKeyDown

                End If
            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radoutNavigation_SelectionChanged()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_txtPLZ_PreviewTextInput(sender As Object, e As TextCompositionEventArgs)
        Dim intValue As Integer

        ' Typed text is rejected unless it parses as an Integer. Typing "5" is accepted and typing
        ' "a" is blocked, so only digits arrive through normal typing.
        e.Handled = Not Integer.TryParse(e.Text, intValue)
    End Sub

    Private Sub Event_txtPLZ_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        ' The space key is blocked at key level. Together with the digit filter above, this keeps
        ' blanks out of the postal code.
        e.Handled = (e.Key = Key.Space)
    End Sub

#End Region

#Region "Events Projektübersicht"

    Private Sub radSchedProjektÜbersicht_AppointmentCreated(sender As Object, e As AppointmentCreatedEventArgs) Handles radSchedProjektÜbersicht.AppointmentCreated
    End Sub

    Private Sub radSchedProjektÜbersicht_AppointmentCreating(sender As Object, e As AppointmentCreatingEventArgs) Handles radSchedProjektÜbersicht.AppointmentCreating
        Dim schedule As RadScheduleView = CType(sender, RadScheduleView)
    End Sub

    Private Sub Event_radschedBZP_AppointmentDeleting(sender As Object, e As AppointmentDeletingEventArgs) Handles radSchedProjektÜbersicht.AppointmentDeleting
        Try
            ' In Infoboard mode the schedule is read-only, so deleting is always cancelled.
            If AppSettings.Infoboard Then
                e.Cancel = True
                Exit Sub
            End If

            ' The appointment's Url holds the identifier that BauphaseGerätDelete works with.
            Dim originalAppointment As ScheduleView.Appointment = CType(e.Appointment, ScheduleView.Appointment)
            Dim blnCancel As Boolean

            ' blnCancel is reset before the call and checked afterwards. When it is True, the
            ' schedule view keeps the appointment.
            blnCancel = False
            BauphaseGerätDelete(originalAppointment.Url, True, blnCancel)
            If blnCancel Then e.Cancel = True

            e.Handled = True

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radschedBZP_AppointmentDeleting()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radSchedProjektÜbersicht_ShowDialog(sender As Object, e As ShowDialogEventArgs) Handles radSchedProjektÜbersicht.ShowDialog
        Dim datEnde As Date

        Try
            'Appointment ermitteln
            Dim originalAppointment As ScheduleView.Appointment = CType(CType(sender, RadScheduleView).SelectedAppointment, ScheduleView.Appointment)
            ' Opening a dialog is refused in Infoboard mode and when no appointment is selected,
            ' because every later check needs the appointment.
            If AppSettings.Infoboard Or IsNothing(originalAppointment) Then
                e.Cancel = True
                Exit Sub
            End If

            ' Only with this licence are appointments compared against the work-order dates by
            ' their GUID. An appointment that belongs to a work order may not be changed here.
            If AppSettings.WinGALLENEXLizenziert Then
                If Not IsNothing(AppSettings.ArbeitsauftraegeTermine.Find(Function(aat) aat.ArbAufTerminGUID = originalAppointment.Url)) Then
                    MessageBox.Show("die Korrektur von Arbeitsaufträgen ist nicht zulässig", "Prüfe Arbeitsaufträge...",
                                    MessageBoxButton.OK, MessageBoxImage.Information)
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            ' Appointments that start before today are blocked without a message.
            If originalAppointment.Start < Date.Today Then
                e.Cancel = True
                Exit Sub
            End If

            'Prüfung Lohnwerte aus der Nachkalkulation
            Dim objBauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(ph) ph.URL = originalAppointment.Url)
            If Not IsNothing(objBauphase) Then
                datEnde = DateBauphaseEnde(objBauphase.Beginn, objBauphase.Dauer, objBauphase.SamstagArbeit)
                ' A result above zero means wages for this project and period are already recorded
                ' in the post-calculation, and the phase is then locked against changes.
                If ProjektData.CheckNachkalkulationMitarbeiterAusPlaner(objBauphase.PrjNr, objBauphase.Reparatur, objBauphase.Beginn,
                                                                        objBauphase.Ende, Date.Today, 0) > 0 Then
                    MessageBox.Show("Für den betroffenen Zeitraum und die zugeordneten Mitarbeiter wurden für das Projekt: " & objBauphase.PrjNr & " bereits" &
                                    " Lohnwerte in der Nachkalkulation erfasst." & vbCrLf & "Dadurch dürfen nachträglich keine Änderungen mehr in der Bauphase vorgenommen werden.",
                                    "Prüfe Lohnwerte aus der Nachkalkulation", MessageBoxButton.OK, MessageBoxImage.Information)
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            If TypeOf e.DialogViewModel Is AppointmentDialogViewModel Then
                Dim dialogViewModel As AppointmentDialogViewModel = CType(e.DialogViewModel, AppointmentDialogViewModel)

                ' The built-in add or edit dialog is always cancelled and replaced by
                ' BauphaseEdit.
                If dialogViewModel.ViewMode = AppointmentViewMode.Add Or dialogViewModel.ViewMode = AppointmentViewMode.Edit Then
                    e.Cancel = True
                    Dim uID As String
                    uID = originalAppointment.Url
                    ' Any part of the Url from "[G]" onward is cut off, so the phase's own ID is
                    ' passed on. For example, "abc[G]xyz" becomes "abc".
                    If uID.Contains("[G]") Then uID = uID.Substring(0, uID.IndexOf("[G]"))
                    BauphaseEdit(uID, False)
                Else
                    e.Cancel = True
                End If
            ElseIf TypeOf e.DialogViewModel Is SchedulerDialogViewModel Then
                ' Confirmation dialogs of the schedule view are not shown, and their result counts
                ' as confirmed. Deletions therefore go straight to the AppointmentDeleting
                ' handler.
                e.DefaultDialogResult = True
                e.Cancel = True
            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radSchedProjektÜbersicht_ShowDialog()",
                    "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radSchedProjektÜbersichtBauleiter_VisibleRangeChanged(sender As Object, e As EventArgs)
        Try
            ' Range changes that occur while the main window is still loading are ignored. The
            ' overview filter is only recalculated once _bolMainLoaded is set.
            If Not _bolMainLoaded Then Exit Sub
            SetFilterBeobachtungszeitraumÜbersichtBauleiter()

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radSchedProjektÜbersichtBauleiter_VisibleRangeChanged()",
                            "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region

End Class
