' Holds event handlers and helpers of the main planning window, covering tile highlighting,
' launching helper programs, the project context menu, copying a day plan and the configuration
' tab. Most handlers work on the shared AppSettings state: ProjektList, Projekte, SelectedDate,
' BauleiterNummer and Mitarbeiter. After planning data changes, the code reloads the affected data
' first, then calls SetDataTagesplanung, then UpdateLayoutPlanung (or SelectedDateChanged followed
' by UpdateLayoutPlanung), so the layout is drawn from fresh data. Each handler catches its own
' exceptions and shows them through CdMsgBox.ShowErr, so a failing action never leaves the event
' handler.
Imports System.Diagnostics
Imports System.IO
Imports System.Management
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Calvario.AppLicenseCheck.Contract
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls.TileView
Imports System.Windows.Markup
Imports Codex.OpenWeatherMap.Utilities
Imports Telerik.Windows.Controls.GridView
Imports Common.VB.Classes
Imports DataObjects
Imports PlanData

Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' First puts a thin light-gray border on every tile whose content is a WinPlanerProjekt, then
    ''' gives a thick navy border to the tiles matching both pstrPrjNr and pbolReparatur. Tiles
    ''' tagged "99999999" are left out of both steps, and tiles with other content are skipped.
    ''' </summary>
    Public Sub BorderlineProjekt(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean)
        Try
            For Each tivItem As Telerik.Windows.Controls.RadTileViewItem In radtivProjekte.Items
                Dim ws As WinPlanerProjekt = TryCast(tivItem.Content, WinPlanerProjekt)
                If Not IsNothing(ws) Then
                    ' Resetting every tile first clears the navy border left by an earlier call,
                    ' so only the current match stays highlighted.
                    If ws.Tag <> "99999999" Then
                        tivItem.BorderThickness = New Windows.Thickness(1.0)
                        tivItem.BorderBrush = New SolidColorBrush(Colors.LightGray)
                    End If
                    ' Both the number and the Reparatur flag must match, so a repair entry and a
                    ' regular project with the same number are told apart.
                    If ws.Tag <> "99999999" AndAlso ws.Tag = pstrPrjNr AndAlso ws.Reparatur = pbolReparatur Then
                        tivItem.BorderThickness = New Windows.Thickness(2.0)
                        tivItem.BorderBrush = New SolidColorBrush(Colors.Navy)
                    End If
                End If
            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Bound to radmnuitmLinkBZP; any launch error from StartWinBZP is also caught inside that
    ''' method.
    ''' </summary>
    Private Sub Event_radmnuitmWinBZP_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmLinkBZP.Click
        Try
            StartWinBZP()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radmnuitmBeenden_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            ' Shutdown ends the WPF application and closes all of its windows.
            Application.Current.Shutdown()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Ends a running process named WinBZP, then starts the executable configured in
    ''' AppSettings.WinBZPFilePath with an empty argument string, showing the wait cursor meanwhile.
    ''' </summary>
    Private Sub StartWinBZP()
        Dim curDate As Date = Date.Today
        Try
            Cursor = Cursors.Wait
            ' The process is ended by name before the new start is issued.
            Processes.KillProcess("WinBZP")
            Dim strCommand As String = AppSettings.WinBZPFilePath
            Dim strArguments As String = String.Empty
            Dim bolAutoProjektOpen As Boolean = False
            Dim lngProcessId As Integer = 0
            Processes.StartProcess(strCommand, strArguments, bolAutoProjektOpen, lngProcessId)

            Cursor = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same kill-then-start order as StartWinBZP, but launches
    ''' AppSettings.WinControlFilePath and passes the company number as its only argument.
    ''' </summary>
    Private Sub StartGeräteverwaltung()
        Dim curDate As Date = Date.Today
        Try
            Cursor = Cursors.Wait
            Processes.KillProcess("Geräteverwaltung")
            Dim strCommand As String = AppSettings.WinControlFilePath
            Dim strArguments As String = AppSettings.FirmenNr.ToString
            Dim bolAutoProjektOpen As Boolean = False
            Dim lngProcessId As Integer = 0
            Processes.StartProcess(strCommand, strArguments, bolAutoProjektOpen, lngProcessId)

            Cursor = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The board is expected next to the running application; if the file is absent, a notice is
    ''' shown and the method returns before any process is touched.
    ''' </summary>
    Private Sub StartInfoboard()
        Dim strExeFileName As String = My.Application.Info.DirectoryPath & "\WinPlanerInfoBoard.exe"
        Try
            If Not File.Exists(strExeFileName) Then
                MessageBox.Show(Me, "Modul: 'WinplanerInfoboard.exe' wurde nicht im Verzeichnis: '" & My.Application.Info.DirectoryPath & "' gefunden.", "Infoboard ", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            Cursor = Cursors.Wait
            ' Chr(34) wraps the value in quotes, giving DateStart="dd.MM.yyyy". With the filter
            ' accepted, the result becomes DateStart="…" BauleiterNummer="…", each value kept as a
            ' single quoted token.
            Dim strArguments As String = "DateStart=" & Chr(34) & AppSettings.SelectedDate.ToString("dd.MM.yyyy") & Chr(34)
            ' The filter question appears only when a BauleiterNummer is set and that number is
            ' found in AppSettings.Mitarbeiter. Otherwise the board starts with the date alone and
            ' nothing is asked.
            If Not String.IsNullOrEmpty(AppSettings.BauleiterNummer) Then
                Dim objMitarbeiter As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(fc As DataObjectMitarbeiter) fc.Nummer = AppSettings.BauleiterNummer)
                If Not IsNothing(objMitarbeiter) Then
                    Dim msgResult As MessageBoxResult = MessageBox.Show(Me, "Infoboard-Filter für Bauleiter: " & vbNewLine & objMitarbeiter.Name1 & " (Ja)" & vbNewLine & "oder kein Filter anwenden (Nein)?",
                                  "Filter Bauleiter...", MessageBoxButton.YesNo, MessageBoxImage.Question)
                    If msgResult = MessageBoxResult.Yes Then
                        strArguments = strArguments & " BauleiterNummer=" & Chr(34) & AppSettings.BauleiterNummer & Chr(34)
                    End If
                End If
            End If
            ' The running board is ended only after the user has answered, immediately before the
            ' new instance is started.
            Processes.KillProcess("WinplanerInfoBoard")

            Dim strCommand As String = strExeFileName
            Dim bolAutoProjektOpen As Boolean = False
            Dim lngProcessId As Integer = 0
            Processes.StartProcess(strCommand, strArguments, bolAutoProjektOpen, lngProcessId)

            Cursor = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves five context-menu items. Select Case True compares sender with each item
    ''' in turn, and the first matching Case runs. Every action needs a selected grid row; without
    ''' one, a notice is shown and nothing else happens.
    ''' </summary>
    Private Sub Event_radmnuitmProjektContextMenu_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmEdit.Click, radmnuitmDelete.Click, radmnuitmInsert.Click, radmnuitmÜbersicht.Click, radmnuitmPhotoShow.Click
        Try
            If IsNothing(radgrdProjekte.SelectedItem) Then
                MessageBox.Show(Me, "Bitte wählen Sie ein Projekt aus (Klick auf die Zeile).", "Projekt löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            ' DirectCast expects grid rows of type DataObjectProjekt; any other row type throws
            ' and ends up in the Catch below.
            Dim objProjektSelected As DataObjectProjekt = DirectCast(radgrdProjekte.SelectedItem, DataObjectProjekt)
            Select Case True
                Case sender Is radmnuitmEdit
                    ProjektBearbeiten()

                Case sender Is radmnuitmDelete
                    If MessageBox.Show(Me, "Wollen Sie das Projekt: " & objProjektSelected.PrjNr & " (" & objProjektSelected.Suchbegriff & ") komplett löschen?",
                                       "Projekt löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                        ' The follow-up steps run only when DeleteProjekt returns True: remove the
                        ' linked BZP entry, reload and re-sort the project list, rebind the grid,
                        ' then refresh the day plan and its layout.
                        Dim result As Boolean = ProjektData.DeleteProjekt(objProjektSelected.PrjNr, objProjektSelected.Reparatur)
                        If result Then
                            If Not IsNothing(objProjektSelected.ItemsSource) Then
                                ' Finds the first position of type Mitarbeiter with a non-empty
                                ' BZPGUID, and only that GUID is passed to BZPGUID_Delete. When
                                ' ItemsSource is Nothing or no position matches, this step is
                                ' skipped.
                                Dim objBZP As DataObjectProjektPosition = objProjektSelected.ItemsSource.Find(Function(fc As DataObjectProjektPosition) fc.BZPGUID <> String.Empty And fc.Typ = Settings.PositionTyp.Mitarbeiter)
                                If Not IsNothing(objBZP) Then
                                    BZPInterface.BZPGUID_Delete(objBZP.BZPGUID)
                                End If
                            End If
                            Dim strError As String = ""
                            ' The list is fetched again rather than edited in place, so the grid
                            ' reflects the data layer after deletion, with the 'all projects' box
                            ' and the configured picture count as filters.
                            AppSettings.ProjektList = ProjektData.GetDataProjektAuswahl(strError, chkAlleProjekte.IsChecked <> True, AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen)
                            AppSettings.ProjektList.Sort(AddressOf DataObjectProjekt.SortProjekteByPrjNrDesc)
                            ' AppSettings.ProjektList keeps every entry, while the grid shows only
                            ' those whose Arbeitsauftrag is False.
                            radgrdProjekte.ItemsSource = AppSettings.ProjektList.FindAll(Function(f) f.Arbeitsauftrag = False)
                            SetDataTagesplanung()
                            UpdateLayoutPlanung()
                        End If
                    End If
                Case sender Is radmnuitmInsert
                    ' The project is added to the current planning only when AppSettings.Projekte
                    ' holds no entry with the same PrjNr; this lookup compares PrjNr alone.
                    If IsNothing(AppSettings.Projekte.Find(Function(f As DataObjectProjekt) f.PrjNr = objProjektSelected.PrjNr)) Then ProjektAddNew(True, objProjektSelected.PrjNr, objProjektSelected.Reparatur)

                Case sender Is radmnuitmPhotoShow
                    ' The picture folder is scanned only once per project object; later clicks
                    ' reuse the cached BilderFileInfos.
                    If IsNothing(objProjektSelected.BilderFileInfos) Then
                        Dim strGruppe As String = "M"
                        Dim strKunde As String = ""
                        If Not String.IsNullOrEmpty(objProjektSelected.KundenNr) Then
                            ' The first character of KundenNr is the group and the rest is the
                            ' customer number, so "K1234" gives group "K" and customer "1234". An
                            ' empty KundenNr keeps group "M" and an empty customer.
                            strGruppe = objProjektSelected.KundenNr.Substring(0, 1)
                            strKunde = objProjektSelected.KundenNr.Substring(1)
                        End If

                        Dim eAdressgruppe As EnumAdressgruppe = Adresse.GetAdressgruppe(strGruppe)
                        ' The folder is the documentation root plus the project subfolder derived
                        ' from number, Reparatur flag, customer and address group, plus "\Bilder".
                        Dim strImagePath As String = AppSettings.VelvelorDokuPath & DokuPathHelper.GetAuftragDokuPathSubDir(objProjektSelected.PrjNr,
                                objProjektSelected.Reparatur, strKunde, eAdressgruppe) & "\Bilder"
                        objProjektSelected.BilderFileInfos = ScanDirectories.StartScan(strImagePath, Settings._ImageExtensions)
                    End If
                    ' An empty scan result produces an information message instead of opening the
                    ' photo viewer.
                    If objProjektSelected.BilderFileInfos.Count = 0 Then
                        MessageBox.Show(Me, "Für das Projekt: " & objProjektSelected.PrjNr & " (" & objProjektSelected.Suchbegriff & ") wurden keine Bilder hinterlegt.",
                                            "Übersicht Fotos...", MessageBoxButton.OK, MessageBoxImage.Information)

                    Else
                        Cursor = Cursors.Wait
                        ' The viewer is opened for display only: the delete-selection hint and the
                        ' selection column are hidden. The cursor is restored before ShowDialog
                        ' because the modal dialog blocks until it closes.
                        Dim objFotoAuflistung As New PhotoAuflistung(objProjektSelected.BilderFileInfos, True)
                        objFotoAuflistung.txbAuswahlLöschen.Visibility = Windows.Visibility.Collapsed
                        objFotoAuflistung.radgrdcolSelect.IsVisible = False
                        objFotoAuflistung.Title = "Fotoübersicht für Projekt: " & objProjektSelected.PrjNr & " (" & objProjektSelected.Suchbegriff & ")"
                        Cursor = Nothing
                        objFotoAuflistung.ShowDialog()
                        objFotoAuflistung = Nothing
                    End If
                Case sender Is radmnuitmÜbersicht
                    Dim objProjektListDatum As New ProjektListDatum(objProjektSelected.PrjNr, objProjektSelected.Reparatur)
                    objProjektListDatum.ShowDialog()
                    ' The dialog's _DatumSelected is compared with 1 January 2000. Only a
                    ' different value switches the planning view to that date and redraws the
                    ' layout.
                    If DateTime.Compare(objProjektListDatum._DatumSelected, New Date(2000, 1, 1)) <> 0 Then
                        Cursor = Cursors.Wait
                        SelectedDateChanged(objProjektListDatum._DatumSelected)
                        UpdateLayoutPlanung()
                        Cursor = Nothing
                    End If
                    objProjektListDatum = Nothing
            End Select

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' When a BauleiterNummer is set, the user chooses between copying only that manager's projects
    ''' (Yes) and all projects (No). The choice goes to the ProjektKopieren dialog. When the number
    ''' is not found among the employees, the number itself is shown as the name.
    ''' </summary>
    Private Sub Event_radmnuitmTagesplanKopieren_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmTagesplanKopieren.Click
        Try
            Dim bolBcKurzKopieren As Boolean = False
            If Not String.IsNullOrEmpty(AppSettings.BauleiterNummer) Then
                Dim objMitarbeiter As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(fc As DataObjectMitarbeiter) fc.Nummer = AppSettings.BauleiterNummer)
                Dim strBauleiterName As String = If(IsNothing(objMitarbeiter), AppSettings.BauleiterNummer, objMitarbeiter.Name1)
                Dim strMessage As String = "Wie wollen Sie weiter vorgehen?" & vbNewLine &
                    "[Ja] => nur Projekte des Bauleiters: " & strBauleiterName & " kopieren, oder... " & vbNewLine &
                    "[Nein] => alle Projekte aus der akt. Tagesplanung kopieren?"
                Dim msgResult As MessageBoxResult = MessageBox.Show(Me, strMessage, "Tagesplanung kopieren...", MessageBoxButton.YesNo, MessageBoxImage.Question)
                If msgResult = MessageBoxResult.Yes Then
                    bolBcKurzKopieren = True
                    ' The Yes path stops early when AppSettings.Projekte contains no entry other
                    ' than those numbered "99999999".
                    Dim objProjektExist As DataObjectProjekt = AppSettings.Projekte.Find(Function(fc As DataObjectProjekt) fc.PrjNr <> "99999999")
                    If IsNothing(objProjektExist) Then
                        MessageBox.Show(Me, "Für Bauleiter: " & strBauleiterName & " sind in der akt. Tagespalnung keine Projekte.", "Tagesplanung kopieren...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                    End If
                End If
            End If
            Dim objProjektKopieren As New ProjektKopieren(bolBcKurzKopieren)
            objProjektKopieren.ShowDialog()
            If Not objProjektKopieren.Cancel Then
                Cursor = Cursors.Wait
                ' Notes are copied as soon as the box is checked, before the selected rows are
                ' counted, so this step also runs when no project row is ticked.
                If objProjektKopieren.chkNotizenKopieren.IsChecked Then ProjektData.CopyNotizen(AppSettings.SelectedDate, objProjektKopieren.raddtpDatumZiel.SelectedDate.Value)
                Dim objProjektSelected As New List(Of DataObjectProjektKopieren)
                ' Collects only the rows ticked in the dialog's grid; each element of its
                ' ItemsSource is cast to DataObjectProjektKopieren by the loop.
                For Each projektKopieren As DataObjectProjektKopieren In objProjektKopieren.radgrdProjekte.ItemsSource
                    If projektKopieren.IsSelected Then objProjektSelected.Add(projektKopieren)
                Next
                If objProjektSelected.Count > 0 Then
                    ' The source is the current AppSettings.SelectedDate. The four check boxes
                    ' pass, in order, clearing the target day, copying hours, copying notes and
                    ' copying the project start.
                    Dim bolResult As Boolean = ProjektData.CopyProjekt(objProjektSelected, AppSettings.SelectedDate, objProjektKopieren.raddtpDatumZiel.SelectedDate.Value,
                                                    objProjektKopieren.chkPlanZieltagLöschen.IsChecked.Value, objProjektKopieren.chkStundenKopieren.IsChecked.Value,
                                                    objProjektKopieren.chkNotizenKopieren.IsChecked.Value, objProjektKopieren.chkProjektBeginnKopieren.IsChecked.Value)
                    ' The view moves to the target date only when the user asked for it; otherwise
                    ' the current day stays displayed.
                    If objProjektKopieren.chkZielÖffnen.IsChecked Then
                        SelectedDateChanged(objProjektKopieren.raddtpDatumZiel.SelectedDate.Value)
                        UpdateLayoutPlanung()
                    End If
                Else
                    ' Exit Sub inside Try still runs the Finally block, so the cursor is reset
                    ' here as well.
                    Exit Sub
                End If
            End If

            objProjektKopieren = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        Finally
            ' Restores the cursor on every way out, including the early exits and exceptions.
            Cursor = Nothing
        End Try
    End Sub

    Private Sub Event_radmnuitmUrlaubPlan_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmUrlaubPlan.Click
        Try
            Dim objUrlaubsplaner As New Urlaubsplaner
            objUrlaubsplaner.ShowDialog()
            ' The dialog's result is not inspected; all data is refreshed after every close.
            RefreshAll(False)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radmnuitmFehlzeiten_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmFehlzeiten.Click
        Try
            Dim objFehlzeiten As New FehlzeitLöschen
            objFehlzeiten.ShowDialog()
            ' Only the day plan is reloaded after absence entries may have been deleted; no full
            ' refresh is done.
            SetDataTagesplanung()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radmnuitmStdProjekteLohnart_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmStdProjekteLohnart.Click
        Try
            ' Opened modally; the main window reloads nothing after it closes. The same holds for
            ' the next three dialogs.
            Dim objStdLohnart As New StdProjektLohnart
            objStdLohnart.ShowDialog()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radmnuitmVorbelegung_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmVorbelegung.Click
        Try
            Dim objVorbelegung As New Vorbelegung
            objVorbelegung.ShowDialog()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radmnuitmFerien_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmFerien.Click
        Try
            Dim objFerienzeiten As New Ferienzeiten
            objFerienzeiten.ShowDialog()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radmnuitmUnterricht_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmUnterricht.Click
        Try
            Dim objUnterricht As New Unterricht
            objUnterricht.ShowDialog()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radtabKonfiguration_SelectionChanged(sender As Object, e As Telerik.Windows.Controls.RadSelectionChangedEventArgs) Handles radtabKonfiguration.SelectionChanged
        Try
            ' On the first visit to the data-transfer tab, while its grid is still unbound, both
            ' source boxes are cleared, the cut-off date is set to one year before today and the
            ' import button is disabled. Later visits keep whatever state was loaded.
            If Not IsNothing(radtabKonfiguration.SelectedItem) Then
                If DirectCast(radtabKonfiguration.SelectedItem, Telerik.Windows.Controls.RadTabItem).Name = "radtabitmDatenübernahme" Then
                    If IsNothing(radgrdDatenübernahme.ItemsSource) Then
                        ' Setting IsChecked to False raises Unchecked, not Checked, so it does not
                        ' start an import.
                        chkDatenquelleJET.IsChecked = False
                        chkDatenquelleSQL.IsChecked = False
                        raddtpStichtag.SelectedDate = DateAdd(DateInterval.Year, -1, Date.Today)
                        radbtnDatenübernahme.IsEnabled = False
                    End If
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_chkDatenquelle_Checked(sender As Object, e As RoutedEventArgs) Handles chkDatenquelleJET.Checked, chkDatenquelleSQL.Checked
        Try
            ' Both boxes share this handler, and only the JET box's state is passed: True reads
            ' the JET source, False the SQL one. A Nothing result leaves the grid and the button
            ' unchanged.
            Dim ProjektList As List(Of DataObjectProjekt) = DataOldRelease.StartImport(chkDatenquelleJET.IsChecked.Value)
            If Not IsNothing(ProjektList) Then
                With radgrdDatenübernahme
                    .ItemsSource = ProjektList
                    .Rebind()
                    ' An empty list unchecks both sources and disables the master-data panel.
                    ' Unchecking does not re-enter this handler, because only Checked is handled.
                    If ProjektList.Count = 0 Then
                        MessageBox.Show(Me, "Es liegen keine Projekte für den Import vor.", "Einlesen der WinPlaner-Projekte...", MessageBoxButton.OK, MessageBoxImage.Information)
                        chkDatenquelleJET.IsChecked = False
                        chkDatenquelleSQL.IsChecked = False
                        stpDatenübernahmeStamm.IsEnabled = False
                    Else
                        stpDatenübernahmeStamm.IsEnabled = True
                    End If
                End With
                ' The import button is enabled for any non-Nothing result, including an empty
                ' list.
                radbtnDatenübernahme.IsEnabled = True
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radbtnReorganisation_NachKa_Planer_BZP_Click(sender As Object, e As RoutedEventArgs) Handles radbtnReorganisation_NachKa_Planer_BZP.Click
        Try
            Dim objReorganisation As New Reorganisation
            objReorganisation.ShowDialog()
            ' Data is reloaded only when the reorganisation dialog reports through RefreshData
            ' that something changed.
            If objReorganisation.RefreshData Then RefreshAll(False)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Event_radbtnReorganisation_DMSImport_Bautagebücher_Click(sender As Object, e As RoutedEventArgs) Handles radbtnReorganisation_DMSImport_Bautagebücher.Click
        Try
            Dim msgDMSImport As MessageBoxResult = MessageBox.Show("Möchten Sie jetzt die Bautagebücher nach WinArchivDMS importieren?", "Bautagebücher nach WinArchivDMS importieren?", MessageBoxButton.YesNo, MessageBoxImage.Question)
            If msgDMSImport = MessageBoxResult.Yes Then
                ' The updater is started from the ProgramData directory with fixed parameters plus
                ' the current company number. Process.Start returns without waiting, and a missing
                ' executable raises an exception that the Catch shows.
                Dim strDMSUpdatePath As String = PathHelper.GetProgramDataDirectory() & "\Codex\Client\WinArchivDMSUpdate\WinArchivDMSUpdate.exe"
                Dim strDMSParameter As String = "AutoStart=1 BenutzerNr=999 FirmenNr=" & AppSettings.FirmenNr.ToString & " Kategorien=I57"
                System.Diagnostics.Process.Start(strDMSUpdatePath, strDMSParameter)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

End Class
