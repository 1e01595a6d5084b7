' Menu, toolbar and checkbox handlers of the main window: they move the selected planning date,
' edit, import and delete projects, show or hide view parts, and reload data. Most share state
' through AppSettings (SelectedDate, Projekte, ProjektList). After a data change they mostly
' reload ProjektList with GetDataProjektAuswahl, sort it by project number descending and give the
' grid only entries whose Arbeitsauftrag is False, then redraw the active planning tab through
' UpdateLayoutPlanung. Handlers with a Try block catch exceptions and show them with
' CdMsgBox.ShowErr, so an error does not leave the event handler.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Input
Imports Common.VB.ExtensionMethods
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.Enums
Imports CommonPlanBZP.Views
Imports Telerik.Windows.Controls
Imports CheckBox = System.Windows.Controls.CheckBox

Partial Public Class Main
    Inherits Window


    ''' <summary>
    ''' Klick auf Button "Heute"
    ''' </summary>
    Private Sub Event_radmnuitmHeute_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmHeute.Click
        Try
            Dim feiertagName As String = String.Empty

            ' The holiday check only blocks when the setting disallows work on holidays;
            ' feiertagName goes into IsFeiertag so the message can show the holiday's name, and
            ' leaving here keeps the current SelectedDate.
            If Not My.Settings.ArbeitFeiertagZulassen AndAlso PlanBZPData.IsFeiertag(Date.Today, feiertagName) Then
                Common.VB.Dialogs.CdMsgBox.ShowMsg("Bei dem ausgewählten Tag handelt es sich um einen Feiertag (" & feiertagName & ")." & vbCrLf & "Die Bearbeitung an Feiertagen ist lt. Einstellung in der Konfiguration nicht erlaubt. Sie können dies bei Bedarf in der Konfiguration im Menüpunkt [Tagesplanung] ändern.", "Arbeiten an Feiertagen...", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.None)

                Exit Sub
            End If
            SelectedDateChanged(Date.Today)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Kommt derzeit aus dem Klick auf Button "Refresh"
    ''' </summary>
    Private Sub UpdateLayoutPlanung()
        Try
            ' Only the view on the selected planning tab is rebuilt; if neither the detail nor the
            ' comfort tab is selected, nothing happens.
            If radtabPlanung.SelectedItem Is radtabitmPlanungDetail Then
                SetProjektDataIntoView(Nothing, False)
            ElseIf radtabPlanung.SelectedItem Is radtabitmPlanungKomfort Then
                ProjektAnsicht.SetProjektDataIntoView(Nothing, False)
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Klick auf Button "Tag-minus" oder "Tag-plus"
    ''' </summary>
    Private Sub Event_radmnuitmTag_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' The step is -1 for the minus button and +1 for any other sender; IIf returns Object,
            ' so CInt turns it back into a number.
            Dim iIstTaganzahlAenden As Integer = CInt(IIf(sender Is radmnuitmTagMinus, -1, 1))
            ' The step starts from the currently selected date, not from today.
            Dim dteNew As Date = DateAdd(DateInterval.Day, iIstTaganzahlAenden, AppSettings.SelectedDate)

            ' With the default first weekday, Weekday gives 1 for Sunday and 7 for Saturday, so
            ' this loop keeps stepping in the same direction past weekend days. Example: Friday
            ' plus one gives Saturday; if SamstagArbeitstag is set the loop stops there, otherwise
            ' it goes on to Sunday and then Monday. Sunday is always skipped.
            Do While Weekday(dteNew) = 7 Or Weekday(dteNew) = 1

                If Weekday(dteNew) = 7 And My.Settings.SamstagArbeitstag = True Then
                    Exit Do
                End If

                dteNew = DateAdd(DateInterval.Day, iIstTaganzahlAenden, dteNew)
            Loop

            ' Skips holidays in the same direction unless working on holidays is allowed. Example:
            ' stepping forward from Wednesday onto a Thursday holiday moves on to Friday.
            Do
                Dim selectedDate As Date = dteNew, feiertagName As String = ""

                If Not PlanBZPData.IsFeiertag(selectedDate, feiertagName) OrElse My.Settings.ArbeitFeiertagZulassen Then
                    Exit Do
                End If
                dteNew = DateAdd(DateInterval.Day, iIstTaganzahlAenden, dteNew)
            Loop
            SelectedDateChanged(dteNew)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


#Region "Evente für die Projektliste"

    ''' <summary>
    ''' Klick auf Button "Projekt bearbeiten"
    ''' </summary>
    Private Sub Event_radmnuitmProjekt_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmProjektBearbeiten.Click
        Try
            ProjektBearbeiten()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Public, so the grid's double-click handler can call it as well as the menu item.
    ''' </summary>
    Public Sub ProjektBearbeiten()

        Try
            Dim objProjekt As DataObjects.DataObjectProjekt

            ' Without a selected project, only a hint is shown and no dialog opens.
            If IsNothing(radgrdProjekte.SelectedItem) Then
                MessageBox.Show(Me, "Bitte wählen Sie aus der Projektauswahl-Liste (Funktionsleiste) ein Projekt aus.", "Projekt bearbeiten...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                Exit Sub
            End If
            objProjekt = CType(radgrdProjekte.SelectedItem, DataObjects.DataObjectProjekt)

            Dim bz As New CommonPlanBZP.DataObjects.DataObjectProjektPlanBZP
            ' bz is filled from the selected project; the binding flags limit MapFrom to public
            ' instance members declared on the type itself, not inherited ones.
            bz.MapFrom(objProjekt, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)

            ' Only employees with Status 2 are offered in the dialog, keyed by Nummer with Name1
            ' as the value.
            Dim mitarbeiter As List(Of KeyValuePair(Of String, String)) = (From m In AppSettings.Mitarbeiter Where m.Status = 2 Select New KeyValuePair(Of String, String)(m.Nummer, m.Name1)).ToList()

            Dim allMitarbeiter As New Dictionary(Of String, String)
            allMitarbeiter.AddRange(mitarbeiter)

            ' The data below is reloaded only when the dialog reports changes; otherwise nothing
            ' is touched.
            If ProjektBearbeitenWnd.ShowDlg(bz, allMitarbeiter, AppSettings.Einstellungen.Firma.InAktivWochen, False, Nothing, Nothing, Nothing).HasChanges Then

                ' Date.MinValue is passed as the date when the day-planning project list is
                ' reloaded.
                Dim listProjekte As List(Of DataObjects.DataObjectProjekt) = PlanData.ProjektData.GetDataProjekteTagesplanung(Date.MinValue, False, False)
                ' Lohnwerte laden
                Dim errMsg_ = ""
                ' Wage values are loaded into the same list; an error only fills errMsg_, and
                ' after the message the list is still used.
                PlanData.ProjektData.GetDataLohnwerte(listProjekte, errMsg_, Nothing, Nothing)

                If Not String.IsNullOrEmpty(errMsg_) Then
                    Dim msg As String = "Fehler beim Laden der Lohnwerte."
                    Common.VB.Dialogs.CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg_, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                End If


                ' The project data is replaced first, then the detail view is rebuilt, then the
                ' selection list is reloaded. An unchecked chkAlleProjekte passes True and a
                ' checked one passes False.
                AppSettings.Projekte = listProjekte
                SetProjektDataIntoView(Nothing, False)
                Dim errMsg = ""
                AppSettings.ProjektList = PlanData.ProjektData.GetDataProjektAuswahl(errMsg, chkAlleProjekte.IsChecked <> True, AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen)
                AppSettings.ProjektList.Sort(AddressOf DataObjects.DataObjectProjekt.SortProjekteByPrjNrDesc)
                ' ProjektList keeps work orders (Arbeitsauftrag True); only the grid's source
                ' leaves them out.
                radgrdProjekte.ItemsSource = AppSettings.ProjektList.FindAll(Function(f) f.Arbeitsauftrag = False)
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


    Private Sub Event_radmnuitmProjektImport_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmVelvelorImportProjekt.Click, radmnuitmVelvelorImportReparatur.Click
        Try
            Dim newProjekt As String
            Dim selProjekt As DataObjects.DataObjectProjekt
            Dim isReparatur As Boolean

            ' Any sender other than the project import item means a repair import.
            isReparatur = sender IsNot radmnuitmVelvelorImportProjekt ' Reparatur über den Import gedoppelt.
            newProjekt = VelveLorImport.ImportProjekt(isReparatur)

            ' An empty or Nothing result means nothing was imported, so no reload follows.
            If Not String.IsNullOrEmpty(newProjekt) Then
                ' The reload fills ProjektList again so the new project can be found in it;
                ' weather data is not updated here.
                RefreshAll(False)


                ' If no entry matches the returned number, the grid selection stays as it was.
                selProjekt = AppSettings.ProjektList.Find(Function(f) f.PrjNr = newProjekt)

                If Not IsNothing(selProjekt) Then
                    radgrdProjekte.SelectedItem = selProjekt
                    radgrdProjekte.ScrollIntoView(selProjekt)
                End If
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Klick auf Button "Projekt löschen"
    ''' </summary>
    Private Sub Event_radmnuitmProjektLöschen_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmProjektLöschen.Click
        Try
            ' The dialog is modal; its HasChanges and option buttons are read after it closes.
            Dim dialog As New ProjektLöschen
            dialog.ShowDialog()
            If dialog.HasChanges Then
                ' Only rows marked IsSelected in the dialog's grid are deleted.
                For Each projekt As DataObjects.DataObjectProjekt In dialog.radgrdProjekte.ItemsSource
                    If projekt.IsSelected Then
                        If dialog.radLöschenTagesplanung.IsChecked = True Then
                            ' The day-planning delete passes the selected date, while the complete
                            ' delete below passes Nothing.
                            Dim ok As Boolean = PlanData.ProjektData.DeleteProjekt(projekt.PrjNr, projekt.Reparatur, AppSettings.SelectedDate)
                            ' A failed delete leaves the whole handler, so any remaining selected
                            ' projects and the reload steps below are skipped.
                            If Not ok Then Return
                            If Not IsNothing(projekt.ItemsSource) Then
                                ' The first position that has a BZPGUID and is of type Mitarbeiter
                                ' gives the GUID that is deleted through BZPInterface.
                                Dim bzpProjekteigenschaften As DataObjects.DataObjectProjektPosition = projekt.ItemsSource.Find(Function(fc) fc.BZPGUID <> String.Empty And fc.Typ = Settings.PositionTyp.Mitarbeiter)
                                If Not IsNothing(bzpProjekteigenschaften) Then
                                    BZPInterface.BZPGUID_Delete(bzpProjekteigenschaften.BZPGUID)
                                End If
                            End If
                        ElseIf dialog.radLöschenKomplett.IsChecked = True Then
                            ' The result of the complete delete is not checked; the loop goes on
                            ' with the next project.
                            Call PlanData.ProjektData.DeleteProjekt(projekt.PrjNr, projekt.Reparatur, Nothing)
                        End If
                    End If
                Next

                ' The selection list is reloaded only after a complete delete; after a
                ' day-planning delete it is left as it is.
                If dialog.radLöschenKomplett.IsChecked = True Then
                    Dim errMsg = ""
                    AppSettings.ProjektList = PlanData.ProjektData.GetDataProjektAuswahl(errMsg, chkAlleProjekte.IsChecked <> True, AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen)
                    AppSettings.ProjektList.Sort(AddressOf DataObjects.DataObjectProjekt.SortProjekteByPrjNrDesc)
                    radgrdProjekte.ItemsSource = AppSettings.ProjektList.FindAll(Function(f) f.Arbeitsauftrag = False)
                End If

                ' Both delete modes rebuild the day planning and then redraw the active planning
                ' tab.
                SetDataTagesplanung()
                UpdateLayoutPlanung()
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region


#Region "Events für Menü Ansicht"


    Private Sub Event_chkÜbersichtAnzeigen_Checked(sender As Object, e As RoutedEventArgs) Handles chkÜbersichtAnzeigen.Checked, chkÜbersichtAnzeigen.Unchecked
        ' Static keeps the flag between calls, so the year overview data is loaded only the first
        ' time it is shown. If loading throws, the flag stays False and the next show tries again.
        Static übersichtDatenGeladen As Boolean = False
        Try
            Cursor = Cursors.Wait
            ' An IsChecked of Nothing takes the Else branch; hiding only sets the row height to 0
            ' and keeps the loaded data.
            If chkÜbersichtAnzeigen.IsChecked Then
                rowÜbersicht.Height = New GridLength(200)
                If Not übersichtDatenGeladen Then
                    Jahresübersicht2.SetDataJahresübersicht()
                    übersichtDatenGeladen = True
                End If
            Else
                rowÜbersicht.Height = New GridLength(0)
            End If
            Cursor = Nothing
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Ereignis feuern, um im Wochenplan die Arbeitsaufträge ein- bzw. auszublenden
    ''' </summary>
    Private Sub Event_chkArbAuftragAnzeigen_Checked(sender As Object, e As RoutedEventArgs) Handles chkArbAuftragAnzeigen.Checked, chkArbAuftragAnzeigen.Unchecked
        Try
            If TypeOf (sender) Is CheckBox Then
                ' Both week-plan controls get the same flag, and the event passes the checkbox
                ' state, not the checkbox, as its first argument.
                ucWochenplanungProjekt.DisplayArbAuftraegeWochenplan = CType(sender, CheckBox).IsChecked = True
                ucWochenplanungMitarbeiter.DisplayArbAuftraegeWochenplan = CType(sender, CheckBox).IsChecked = True
                RaiseEvent InformWochenplanArbAuftraege(CType(sender, CheckBox).IsChecked, EventArgs.Empty)
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Events Funkionsleiste"

    Private Sub Event_radgrdProjekte_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles radgrdProjekte.MouseDoubleClick
        Try
            ' Only double clicks within the leftmost 300 units of the grid open the editor; clicks
            ' further right are ignored.
            If e.GetPosition(radgrdProjekte).X <= 300 Then
                ProjektBearbeiten()
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_chkAlleProjekte_Checked(sender As Object, e As RoutedEventArgs) Handles chkAlleProjekte.Checked, chkAlleProjekte.Unchecked
        Try
            Dim errMsg = ""

            ' Checked and Unchecked both reload the list; a checked box passes False and an
            ' unchecked one passes True.
            AppSettings.ProjektList = PlanData.ProjektData.GetDataProjektAuswahl(errMsg, chkAlleProjekte.IsChecked <> True, AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen)
            AppSettings.ProjektList.Sort(AddressOf DataObjects.DataObjectProjekt.SortProjekteByPrjNrDesc)
            radgrdProjekte.ItemsSource = AppSettings.ProjektList.FindAll(Function(f) f.Arbeitsauftrag = False)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub radsldRowHeightTileView_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles radsldRowHeightTileView.ValueChanged
        If radtabPlanung.SelectedItem Is radtabitmPlanungDetail Then
            ' The slider value sets the tile row height on whichever planning tab is selected;
            ' this handler has no error handling of its own.
            radtivProjekte.RowHeight = New GridLength(CType(sender, RadSlider).Value)
        ElseIf radtabPlanung.SelectedItem Is radtabitmPlanungKomfort Then
            ProjektAnsicht.radtivProjekte.RowHeight = New GridLength(CType(sender, RadSlider).Value)
        End If
    End Sub

    Private Sub Event_chkFunktionsleiste_Checked(sender As Object, e As RoutedEventArgs) Handles chkFunktionsleiste.Checked, chkFunktionsleiste.Unchecked
        Try
            ' Keeps the handler from using the panel before the field has been assigned.
            If IsNothing(radpanFunktionsleiste) Then Exit Sub

            If CType(sender, CheckBox).IsChecked Then
                radpanFunktionsleiste.IsHidden = False
            Else
                radpanFunktionsleiste.IsHidden = True
            End If
            ' The active planning view is redrawn after the panel is shown or hidden.
            UpdateLayoutPlanung()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Events Main-Menü"

    ''' <summary>
    ''' Refresh ohne Frage, ob Wetterdaten aktualisiert werden sollen.
    ''' Z.B. bei Projektverschiebung.
    ''' </summary>
    Private Sub RefreshAll()
        ' Overload for callers that never want weather data updated.
        RefreshAll(False)
    End Sub

    Private Sub RefreshAll(pbolAktualisiereWetter As Boolean)
        Try
            Dim infoMsg = "Bitte etwas Geduld..." & vbCrLf & "Daten werden aktualisiert..."
            ' Each step adds a line to the info panel by appending to txbInfoText.Text, so earlier
            ' lines stay visible.
            InfoPanel(infoMsg, True)

            InfoPanel(txbInfoText.Text & vbCrLf & "prüfe, ob neue Daten aus der Velvelor-NK vorliegen...", True)

            ' The Velvelor sync runs first, so the invoices and projects read afterwards can
            ' include its results.
            CommonPlanBZP.Classes.FusionManager.SynchroVelvelorNachkalkulation()

            InfoPanel(txbInfoText.Text & vbCrLf & "prüfe, ob neue Rechnungen vorliegen...", True)
            AppSettings.AlleRechnungen = PlanData.ProjektData.GetDataRechausRechnungen(Nothing)
            InfoPanel(txbInfoText.Text & vbCrLf & "prüfe, ob neue Projekte vorliegen...", True)

            Dim errMsg = ""
            AppSettings.ProjektList = PlanData.ProjektData.GetDataProjektAuswahl(errMsg, chkAlleProjekte.IsChecked <> True, AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen)
            AppSettings.ProjektList.Sort(AddressOf DataObjects.DataObjectProjekt.SortProjekteByPrjNrDesc)
            radgrdProjekte.ItemsSource = AppSettings.ProjektList.FindAll(Function(f) f.Arbeitsauftrag = False)

            ' Both work-order caches are set to Nothing here; nothing in this method loads them
            ' again.
            AppSettings.Arbeitsauftraege = Nothing
            AppSettings.ArbeitsauftraegeTermine = Nothing

            InfoPanel(txbInfoText.Text & vbCrLf & "aktualisiere Planungsdaten...", True)

            SetDataTagesplanung()

            UpdateLayoutPlanung()

            ' The week view is updated only when its flag reports a switch to the week view.
            If ucWochenplanungProjekt.VisibilityChangedToWeekView Then
                ucWochenplanungProjekt.UpdateWeekView()
            End If


            ' Weather data is fetched only when the caller asks for it, and the info panel is then
            ' hidden right away.
            If pbolAktualisiereWetter Then
                InfoPanel(txbInfoText.Text & vbCrLf & "aktualisiere Wetterdaten...", True)

                Call AppSettings.Wetterbericht.GetWeatherProjekteOfDay(AppSettings.SelectedDate, True)
                InfoPanel(String.Empty, False)
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' The panel is hidden again in every case; a failure here is only logged, so the
            ' Finally block cannot throw.
            Try
                InfoPanel(String.Empty, False)
            Catch ex2 As Exception
                Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex2, False), TraceEventType.Error, "")
            End Try
        End Try
    End Sub

    Private Sub Event_radmnuitmRefresh_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmRefresh.Click
        Try
            Dim pbolWetterAktualisieren As Boolean = False
            ' Weather is refreshed only for dates from today up to, but not including, today plus
            ' ForecastDaysCount. Example: with 7 forecast days and today a Monday, dates from that
            ' Monday to Sunday qualify, while past dates and the next Monday do not.
            If AppSettings.SelectedDate.Date >= Date.Today _
            And AppSettings.SelectedDate.Date < Date.Today.AddDays(AppSettings.Wetterbericht.ForecastDaysCount) Then
                pbolWetterAktualisieren = True
            End If

            RefreshAll(pbolWetterAktualisieren)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    Private Sub Event_radmnuitmVersionInfo_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmVersionInfo.Click
        Try
            ' An open connection is handed to the version dialog and closed once the modal dialog
            ' returns.
            Dim connection As DbConnection = New SqlConnection(connectionString:=AppSettings.ConnectionString_SQLClient)
            connection.Open()
            Dim versionInfo As New Common.VB.Dialogs.VersionInfo With {.Owner = Me, .WindowStartupLocation = WindowStartupLocation.CenterScreen, .DbConnection = connection}
            versionInfo.ShowDialog()
            connection.Close()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' When a tile gets focus and holds a WinPlanerProjekt, the matching project is selected and
    ''' scrolled into view in the list and bordered in the planning view.
    ''' </summary>
    Private Sub Event_radtivitmNew_GotFocus(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf (sender) Is RadTileViewItem Then
                Dim strIstTag As String = CType(sender, RadTileViewItem).Tag
                With CType(sender, RadTileViewItem)
                    If TypeOf (.Content) Is WinPlanerProjekt Then
                        With CType(.Content, WinPlanerProjekt)
                            ' The control's Tag and Reparatur together identify the project for
                            ' both calls.
                            DragDropActions.SelectProjektAndScrollIntoView(.Tag, .Reparatur)
                            BorderlineProjekt(.Tag, .Reparatur)

                        End With
                    End If
                End With
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
