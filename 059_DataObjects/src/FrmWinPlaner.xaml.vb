' Partial code of the main window that fills the configuration page, validates and saves the
' postal code, sizes the project tile grid, loads print definitions and wires drag and drop
' between the grids. Selecting the configuration item in the navigation bar copies user settings
' (My.Settings) and company settings into the controls, then attaches the handlers that later
' write changes back, such as saving the postal code on focus loss. The print list is read on a
' background task and handed to DruckListenAktualisieren on the UI thread, which feeds the same
' list to two views. GetColumnsOpt and GetRowsWinPlaner together turn the available width and a
' project count into a column count, tile width and row count.
Imports System.Windows
Imports System.Windows.Input
Imports CommonPlanBZP.DataObjects
Imports Telerik.Windows.Controls
Imports Common.VB.Classes
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects.Projekte
Imports Telerik.Windows.DragDrop
Imports Telerik.Windows.Data
Imports Telerik.Windows.DragDrop.Behaviors
Imports System.Threading
Imports PlanData
Imports PlanData.Portierung
Imports Common.VB.Localisation
Imports Microsoft.Office.Interop
Imports Codex.OpenWeatherMap.Data
Imports CommonPlanBZP.DataObjects.Fahrzeuge
Imports CommonPlanBZP.DataObjects.Maschinen
Imports CommonPlanBZP.DataReportTypes

Partial Class Main
    Inherits System.Windows.Window


    ''' <summary>
    ''' Handler für die Selektion von Einträgen des Navigationsmenüs (Outlook Bar).
    ''' Bei Auswahl der Konfiguration werden die Einstellungsdaten in die Eingabefelder übernommen.
    ''' </summary>
    ''' <param name="sender">Objekt vom Typ RadOutlookBar kapselt die Itemauflistung</param>
    ''' <param name="e">Routedevent mit enthalteem SelectionChangedEventAgrs Objekt</param>
    Private Sub Event_radoutNavigation_SelectionChanged(sender As Object, e As RoutedEventArgs) Handles radoutNavigation.SelectionChanged

        ' Any exception while filling the page is caught below and shown in an error box, and the
        ' remaining controls stay unfilled. This includes a failed cast when the event arguments
        ' are not the Telerik selection type.
        Try
            Dim strSelectedItemName As String

            ' *** Selektion (Wechsel) von OutlookBarItems
            If TypeOf DirectCast(e, RadSelectionChangedEventArgs).OriginalSource Is RadOutlookBar Then

                ' === Auslesen der Parameter-Konstanten (maßgebliche Unterscheidungsmerkmale)
                strSelectedItemName = DirectCast(DirectCast(e, RadSelectionChangedEventArgs).AddedItems(0), RadOutlookBarItem).Name

                ' ==== Bearbeitung der selektierten Items
                Select Case strSelectedItemName

                    ' Only the configuration item is handled here, and selecting any other
                    ' navigation item does nothing. The OriginalSource test above ignores
                    ' SelectionChanged events that bubble up from selectors nested inside the bar,
                    ' and only the first added item is examined.
                    Case "radobiKonfiguration"

                        ' === Auslesen der Einstellungsdaten aus Anwenderdatenverzeichnis
                        ' Projektfenstereinstellungen
                        radnumPrjFensterHeightDetail.Value = My.Settings.ProjektHeightDetail
                        radnumPrjFensterWidthDetail.Value = My.Settings.ProjektWidthDetail
                        radnumPrjFensterHeightKomfort.Value = My.Settings.ProjektHeightKomfort
                        radnumPrjFensterWidthKomfort.Value = My.Settings.ProjektWidthKomfort

                        chkTabControlTagesplanungMehrzeilig.IsChecked = My.Settings.TabControlTagesplanungMehrzeilig
                        chkNotizenAnzeigen.IsChecked = My.Settings.NotizenAnzeigen

                        ' Column headers fall back to "BL" and "TL" when the saved text is empty,
                        ' so the boxes never open blank.
                        Dim strHeader1Text As String = My.Settings.ProjektColHeader1
                        Dim strHeader2Text As String = My.Settings.ProjektColHeader2
                        If String.IsNullOrEmpty(strHeader1Text) Then strHeader1Text = "BL"
                        If String.IsNullOrEmpty(strHeader2Text) Then strHeader2Text = "TL"
                        txtPrjColHeader1.Text = strHeader1Text
                        txtPrjColHeader2.Text = strHeader2Text
                        chkPrjColHeader1.IsChecked = My.Settings.ProjektColHeader1Visible
                        chkPrjColHeader2.IsChecked = My.Settings.ProjektColHeader2Visible
                        radcpiFarbeProjektBLColor.SelectedColor = My.Settings.ProjektBLColor.Color
                        radcpiFarbeProjektTLColor.SelectedColor = My.Settings.ProjektTLColor.Color
                        ' The first header box gets focus with its text selected, so typing
                        ' replaces the current header straight away.
                        txtPrjColHeader1.Focus()
                        txtPrjColHeader1.SelectAll()

                        ' PrjColor
                        radcpiFarbeProjektBLColor.SelectedColor = My.Settings.ProjektBLColor.Color
                        radcpiFarbeProjektTLColor.SelectedColor = My.Settings.ProjektTLColor.Color
                        radcpiFarbeProjektVMNMColor.SelectedColor = My.Settings.ProjektVMNMColor.Color
                        radcpiFarbeProjektÜbersicht.SelectedColor = My.Settings.ProjektÜbersichtProjektColor.Color

                        ' Anzahl Wochen inaktiver Projekte
                        radnumProjekteAnzeigenInaktiv.Value = AppSettings.Einstellungen.Firma.InAktivWochen

                        ' Tagesplanung
                        chkTabControlTagesplanungMehrzeilig.IsChecked = My.Settings.TabControlTagesplanungMehrzeilig
                        chkSamstagArbeitstag.IsChecked = My.Settings.SamstagArbeitstag
                        chkArbeitFeiertagZulassen.IsChecked = My.Settings.ArbeitFeiertagZulassen

                        ' These upload options are read from the company settings object rather
                        ' than from the per-user My.Settings.
                        chkTagesplanungAutoUploadToSelreVex.IsChecked = AppSettings.Einstellungen.Firma.TagesplanungAutoUploadToSelreVex
                        radnumTagesplanungUploadZeitraumTage.Value = AppSettings.Einstellungen.Firma.TagesplanungUploadZeitraumTage
                        chkTagesplanungAutoUploadToOutlook.IsChecked = AppSettings.Einstellungen.Firma.TagesplanungAutoUploadToOutlook
                        ' The calendar list is filled only when Outlook is installed. Otherwise
                        ' the combo box keeps whatever it held before.
                        If Common.VB.Classes.OutlookHelper.IsOutlookInstalled Then
                            Dim olFolders As List(Of Outlook.Folder) = AppSettings.OutlookHelper.GetAllFolders(Outlook.OlItemType.olAppointmentItem)
                            ' Leading backslashes are stripped from each folder path, so
                            ' "\\Postfach\Kalender" becomes "Postfach\Kalender". That is the form
                            ' compared with the saved calendar name below.
                            Dim olFolderNames As List(Of String) = olFolders.Select(Function(f) f.FolderPath.TrimStart("\"c)).ToList()
                            If Not String.IsNullOrEmpty(AppSettings.Einstellungen.Firma.OutlookKalender) Then
                                ' A saved calendar that Outlook no longer reports is still added
                                ' to the list, so the stored choice remains selected and visible.
                                If Not olFolderNames.Contains(AppSettings.Einstellungen.Firma.OutlookKalender) Then
                                    olFolderNames.Add(AppSettings.Einstellungen.Firma.OutlookKalender)
                                End If
                            End If
                            ' Sorting happens after the saved name is added, so that name lands in
                            ' alphabetical order with the others.
                            olFolderNames = olFolderNames.OrderBy(Function(fn) fn).ToList()
                            radcboOutlookKalender.ItemsSource = olFolderNames
                            radcboOutlookKalender.SelectedItem = AppSettings.Einstellungen.Firma.OutlookKalender
                        End If

                        ' Projektplantafel
                        radcpiFarbe.SelectedColor = My.Settings.MitarbeiterplanungProjektColor.Color

                        ' Feiertagszuordnungen
                        With radcboFeiertageJahr
                            ' The year list is rebuilt on every visit; clearing first stops the
                            ' years from piling up.
                            .Items.Clear()
                            For intJahr As Integer = 2014 To 2030
                                .Items.Add(New RadComboBoxItem() With {.Content = intJahr.ToString(), .Tag = intJahr.ToString()})
                            Next
                            ' The index is the current year minus 2014, clamped to the 17 entries
                            ' for 2014 to 2030. A year before 2014 selects the first entry, and a
                            ' year after 2030 selects the last.
                            .SelectedIndex = Math.Min(Math.Max(0, CInt(DatePart(DateInterval.Year, DateTime.Today)) - 2014), .Items.Count - 1)
                        End With

                        '#### Bundesländer pro Nation
                        Dim lisBundesländer As List(Of DataObjectBundesland) = FeiertageXML.GetDataBundesländer(AppSettings.FirmenAdresse.NKZ)
                        ' The "keine Zuordnung..." placeholder with ID 0 is added only when the
                        ' nation has more than one state to choose from.
                        If lisBundesländer.Count > 1 Then
                            lisBundesländer.Insert(0, New DataObjectBundesland() With {.ID = 0, .Bezeichnung = "keine Zuordnung..."})
                        End If
                        radcboBundesland.ItemsSource = lisBundesländer

                        ' If the stored state ID is not in the list for the company's nation, it
                        ' is reset to 0 and saved at once. UpdateFirmenAdresse reports failure
                        ' through the message string rather than by throwing.
                        If IsNothing(lisBundesländer.FirstOrDefault(Function(bl As DataObjectBundesland) bl.ID = AppSettings.FirmenAdresse.Bundesland)) Then
                            AppSettings.FirmenAdresse.Bundesland = 0
                            radcboBundesland.SelectedValue = 0
                            Dim _strMessage As String = ""
                            ProjektData.UpdateFirmenAdresse(AppSettings.FirmenAdresse, _strMessage)
                            If Not String.IsNullOrEmpty(_strMessage) Then
                                Dim strText As String = "Fehler beim Zurücksetzen des Bundeslandes."
                                CdMsgBox.ShowMsg(strText, "Fehlermeldung", strText & vbNewLine & vbNewLine & _strMessage, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                                ' On a failed save the method leaves early, skipping the holiday
                                ' list and the handler wiring below.
                                Exit Sub
                            End If
                        Else
                            radcboBundesland.SelectedValue = AppSettings.FirmenAdresse.Bundesland
                        End If
                        ' Fills the holiday list for the state and year now selected in the two
                        ' combo boxes.
                        ListFeiertageBundeslandJahr()

                        ' Each handler is removed before it is added, so repeated visits to the
                        ' configuration page leave exactly one subscription per event.
                        RemoveHandler radcboBundesland.SelectionChanged, AddressOf Event_radcboBundesland_SelectionChanged
                        AddHandler radcboBundesland.SelectionChanged, AddressOf Event_radcboBundesland_SelectionChanged
                        RemoveHandler radcboFeiertageJahr.SelectionChanged, AddressOf Event_radcboFeiertageJahr_SelectionChanged
                        AddHandler radcboFeiertageJahr.SelectionChanged, AddressOf Event_radcboFeiertageJahr_SelectionChanged

                        ' The postal code is shown from the company address, and the three
                        ' handlers below then keep the input numeric and save it.
                        txtPLZ.Text = AppSettings.FirmenAdresse.PLZ
                        RemoveHandler txtPLZ.LostFocus, AddressOf Event_txtPLZ_LostFocus
                        AddHandler txtPLZ.LostFocus, AddressOf Event_txtPLZ_LostFocus
                        RemoveHandler txtPLZ.PreviewTextInput, AddressOf Event_txtPLZ_PreviewTextInput
                        AddHandler txtPLZ.PreviewTextInput, AddressOf Event_txtPLZ_PreviewTextInput
                        RemoveHandler txtPLZ.PreviewKeyDown, AddressOf Event_txtPLZ_PreviewKeyDown
                        AddHandler txtPLZ.PreviewKeyDown, AddressOf Event_txtPLZ_PreviewKeyDown

                        '#### Einstellungen OtherControls: Bildanzeige:
                        chkBildAnzNichtAnzeigen.IsChecked = Not AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen

                End Select
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Validieren der Eingabe von Postleitzahlen in die txtPLZ TextBoxen
    ''' </summary>
    ''' <param name="sender">TextBox selbst</param>
    ''' <param name="e">TextInput Event Arguments</param>
    Private Sub Event_txtPLZ_PreviewTextInput(sender As Object, e As TextCompositionEventArgs)
        ' Each incoming text chunk must parse as an Int32, otherwise it is swallowed. For example,
        ' "7" passes, while "a" or a lone "-" is blocked.
        Dim _dummy As Int32
        e.Handled = (Not Int32.TryParse(e.Text, _dummy))
    End Sub
    Private Sub Event_txtPLZ_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        ' Space is filtered at key level because a WPF TextBox does not route it through
        ' PreviewTextInput, so the numeric check above never sees it.
        e.Handled = (e.Key = Key.Space)
    End Sub

    Private Sub Event_txtPLZ_LostFocus(sender As Object, e As RoutedEventArgs)
        Try
            ' Every focus loss writes the box text into the shared company address and saves it,
            ' even if nothing changed. A failed save is reported through the returned message
            ' string.
            AppSettings.FirmenAdresse.PLZ = txtPLZ.Text
            Dim _strMessage As String = ""
            ProjektData.UpdateFirmenAdresse(AppSettings.FirmenAdresse, _strMessage)
            If Not String.IsNullOrEmpty(_strMessage) Then
                Dim strText As String = "Fehler beim Speichern der Postleitzahl."
                CdMsgBox.ShowMsg(strText, "Fehlermeldung", strText & vbNewLine & vbNewLine & _strMessage, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Returns how many project tiles of the default width fit side by side and passes back, by
    ''' reference, the tile width that spreads the leftover space evenly. For example, with a
    ''' default width of 300 and an ActualWidth of 1000 the usable width is 980. That gives 3
    ''' columns with 80 left over, so each tile becomes 326.67 wide.
    ''' </summary>
    Private Function GetColumnsOpt(ByRef pdblWidthUserControl As Double) As Integer
        Try
            Dim dblWidth As Double = borDynamicContent.ActualWidth
            ' 20 units of the container width are held back before the columns are calculated.
            dblWidth -= 20

            Dim intCols As Integer
            ' When even one default-width tile does not fit, one column at exactly the default
            ' width is used. The delta then works out to 0.
            If dblWidth < _dblDefaultWidthWinPlanerProjekt Then
                intCols = 1
                dblWidth = _dblDefaultWidthWinPlanerProjekt
            Else
                ' Integer division drops any partial column; the remainder is handed out as extra
                ' width below.
                intCols = CInt(CLng(dblWidth) \ CLng(_dblDefaultWidthWinPlanerProjekt))
            End If

            Dim dblWidthSpaltenGesamt As Double = intCols * _dblDefaultWidthWinPlanerProjekt
            Dim dblDelta = dblWidth - dblWidthSpaltenGesamt
            ' The spare width is shared equally among the columns, so the tiles together fill the
            ' usable width.
            Dim dblWidthZusatz As Double = dblDelta / intCols

            pdblWidthUserControl = Math.Round(_dblDefaultWidthWinPlanerProjekt + dblWidthZusatz, 2)

            ' On an exception the error is shown, the function returns the default 0 and the width
            ' argument keeps its old value.
            GetColumnsOpt = intCols
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the division up, so a partly filled last row still counts. For example, 7 projects in
    ''' 3 columns give 2 full rows plus a remainder of 1, which makes 3 rows. With 0 columns the
    ''' division throws, the error is shown and 0 is returned.
    ''' </summary>
    Private Function GetRowsWinPlaner(ByVal pintAnzahlProjekteWinPlaner As Integer, ByVal pintColsWinPlaner As Integer) As Integer
        Try
            Dim intRows As Integer = pintAnzahlProjekteWinPlaner \ pintColsWinPlaner
            If (pintAnzahlProjekteWinPlaner Mod pintColsWinPlaner) > 0 Then
                intRows += 1
            End If

            GetRowsWinPlaner = intRows
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Liest die Druckdefinitionen ein
    ''' Erstmalige Aktualisierung der Dokumentenliste
    ''' </summary>
    Private Sub DruckListenEinlesen()
        ' The report list is read on a pool thread. The continuation uses the synchronization
        ' context captured here, so this method has to be called from the UI thread for the
        ' controls to be updated safely.
        Try
            'Die Dokumentenliste wird im Hintergrund geladen und anschließend im UI-Thread übernommen

            Task.Factory.StartNew(Function() WinReportHelper.DruckListenLaden(AppSettings.FirmenNr, "")) _
                .ContinueWith(Sub(t)
                                  Try
                                      ' A faulted load shows the task's aggregated exception and
                                      ' leaves the lists unchanged. Otherwise the result is passed
                                      ' on for display.
                                      If t.IsFaulted Then CdMsgBox.ShowErr(t.Exception, "", MessageBoxButton.OK) Else DruckListenAktualisieren(t.Result)
                                  Catch ex As Exception
                                      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
                                  End Try
                              End Sub, TaskScheduler.FromCurrentSynchronizationContext)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub DruckListenAktualisieren(plisDruckListen As List(Of ReportFile))
        Try
            ' A missing result becomes an empty list, so both views are still initialised.
            Dim lisDruckListen As List(Of ReportFile) = If(plisDruckListen, New List(Of ReportFile))

            Dim druckListenVM = ucDruckAuswahl.VM.DruckListen
            ' The stored report selection is looked up under the control's name, so each view
            ' keeps its own selection in the user settings.
            druckListenVM.LoadSelectedReportFiles(New UserConfigSettings(My.Settings), NameOf(ucDruckAuswahl))
            druckListenVM.ReportFiles = lisDruckListen

            Dim druckListenMitarbJahresUeberVM = Me.MitarbeiterJahresübersicht.DruckListenDataContext
            druckListenMitarbJahresUeberVM.LoadSelectedReportFiles(New UserConfigSettings(My.Settings), NameOf(MitarbeiterJahresübersicht))
            ' Both views receive the same list instance.
            druckListenMitarbJahresUeberVM.ReportFiles = lisDruckListen

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' DragDrop Methode für RadGridView
    ''' </summary>
    Private Sub AddDragDropHandler()
        ' Each of the five grids gets all four handlers, so each can act as both drag source and
        ' drop target.
        Try
            DragDropManager.AddDragInitializeHandler(radgrdProjekte, AddressOf OnDragInitialize)
            DragDropManager.AddGiveFeedbackHandler(radgrdProjekte, AddressOf OnGiveFeedback)
            DragDropManager.AddDragDropCompletedHandler(radgrdProjekte, AddressOf OnDragCompleted)
            DragDropManager.AddDropHandler(radgrdProjekte, AddressOf OnDrop)

            DragDropManager.AddDragInitializeHandler(radgrdMitarbeiter, AddressOf OnDragInitialize)
            DragDropManager.AddGiveFeedbackHandler(radgrdMitarbeiter, AddressOf OnGiveFeedback)
            DragDropManager.AddDragDropCompletedHandler(radgrdMitarbeiter, AddressOf OnDragCompleted)
            DragDropManager.AddDropHandler(radgrdMitarbeiter, AddressOf OnDrop)

            DragDropManager.AddDragInitializeHandler(radgrdFahrzeuge, AddressOf OnDragInitialize)
            DragDropManager.AddGiveFeedbackHandler(radgrdFahrzeuge, AddressOf OnGiveFeedback)
            DragDropManager.AddDragDropCompletedHandler(radgrdFahrzeuge, AddressOf OnDragCompleted)
            DragDropManager.AddDropHandler(radgrdFahrzeuge, AddressOf OnDrop)

            DragDropManager.AddDragInitializeHandler(radgrdMaschinen, AddressOf OnDragInitialize)
            DragDropManager.AddGiveFeedbackHandler(radgrdMaschinen, AddressOf OnGiveFeedback)
            DragDropManager.AddDragDropCompletedHandler(radgrdMaschinen, AddressOf OnDragCompleted)
            DragDropManager.AddDropHandler(radgrdMaschinen, AddressOf OnDrop)

            DragDropManager.AddDragInitializeHandler(radgrdProjekteStandard, AddressOf OnDragInitialize)
            DragDropManager.AddGiveFeedbackHandler(radgrdProjekteStandard, AddressOf OnGiveFeedback)
            DragDropManager.AddDragDropCompletedHandler(radgrdProjekteStandard, AddressOf OnDragCompleted)
            DragDropManager.AddDropHandler(radgrdProjekteStandard, AddressOf OnDrop)

            ' The project tree view receives only a drop handler, so it acts as a drop target and
            ' never as a drag source.
            DragDropManager.AddDropHandler(radtivProjekte, AddressOf OnDrop)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a drag payload from the data object behind the element where the drag started. It is
    ''' stored under the key "DragData", which OnDropPro reads back.
    ''' </summary>
    Private Sub OnDragInitializePro(sender As Object, args As DragInitializeEventArgs)
        ' Setting the allowed effects
        args.AllowedEffects = System.Windows.DragDropEffects.All

        'Retrieve the dragged data
        Dim value As IDragPayload = DragDropPayloadManager.GeneratePayload(Nothing)
        ' The data is the DataContext of the element actually hit, such as a grid row, not of the
        ' grid that raised the event.
        Dim data = CType(args.OriginalSource, FrameworkElement).DataContext
        value.SetData("DragData", data)
        args.Data = value

        ' The drag visual shows the dragged data through the "ApplicationTemplate" resource of
        ' LayoutRoot. If that resource is not a DataTemplate, TryCast leaves the template empty.
        args.DragVisual = New DragVisual() With {
            .Content = data, .ContentTemplate = TryCast(Me.LayoutRoot.Resources("ApplicationTemplate"), DataTemplate)}

        ' Setting the drag visual offset
        args.DragVisualOffset = args.RelativeStartPoint

        ' Marking the event handled stops further drag-initialize processing for this drag.
        args.Handled = True
    End Sub

    Private Sub OnDropPro(sender As Object, args As Telerik.Windows.DragDrop.DragEventArgs)
        ' Expects the sender to be a RadGridView whose ItemsSource implements IList. The dropped
        ' "DragData" object is appended to the end of that list, and any failure is not caught
        ' here.
        Dim data = CType(args.Data, System.Windows.DataObject).GetData("DragData")
        CType(TryCast(sender, RadGridView).ItemsSource, IList).Add(data)
    End Sub

End Class
