' Starts the import of project and repair data from VelveLor, runs the startup steps driven by
' program parameters, and handles menu and ribbon commands of the main window. At startup
' StartWithProgPara passes the selected project keys to the XML import and reloads the project
' selection and overview. It then either opens the auto-start project locally or looks it up in
' VelveLor and hands it to StartImportVelveLor, which fills a new VelveLorImport window, stores it
' in VelveLorImport and shows it without blocking. The menu handlers open dialogs, run the
' employee reference check with an optional correction pass, and build invoice lists on demand.
' Every Event_ handler catches exceptions and shows them in a message box that names the method.
Option Explicit On
Option Strict On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Data.Common

Imports Dokumentenmanagement
Imports Geocoding
Imports Geocoding.Google
Imports Microsoft.Win32
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data

Imports CommonPlanBZP.Classes
Imports SQL_DB_Interface
Imports CommonPlanBZP
Imports Common.VB.Data
Imports CommonPlanBZP.Classes.ZeitenPerson

Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' Menu items kept as WithEvents fields so that handler methods can attach to their events with
    ''' Handles clauses.
    ''' </summary>
    Friend WithEvents radmnuitmProjektNeu As RadMenuItem
    Friend WithEvents radmnuitmBauphaseDelete As RadMenuItem
    Friend WithEvents radmnuitmBauphaseInsert As RadMenuItem
    Friend WithEvents radmnuitmBauphaseSplit As RadMenuItem
    Friend WithEvents radmnuitmToday As RadMenuItem

    ''' <summary>
    ''' Loads the VelveLor positions of one project or repair, reports failure or empty results, and
    ''' otherwise opens the import window with the positions as its grid source.
    ''' pintAnzahlMitarbeiter is passed only on the project path, and the repair path has no variant
    ''' argument.
    ''' </summary>
    Private Sub StartImportVelveLor(pProjektVelvelor As CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor,
                                   Optional pintAnzahlMitarbeiter As Int32 = 0,
                                   Optional ByRef pbolCancel As Boolean = False)
        Dim pstrRet As String = ""
        Dim lstProjektPositionVelveLor As List(Of DataObjects.ProjektPositionVelveLor)
        ' Only GetDataVelveLorProjekt receives this list. For repairs the import window always gets
        ' it empty.
        Dim lstNachtragSchlüssel As New List(Of String)

        Try
            ' The wait cursor covers only the data fetch; it is reset before any message box so
            ' that dialogs do not appear under a busy cursor.
            Cursor = Cursors.Wait

            If pProjektVelvelor.Reparatur Then
                lstProjektPositionVelveLor = BZPData.ProjektData.GetDataVelveLorReparatur(pProjektVelvelor.PrjNr, pstrRet, pProjektVelvelor.PrjSuchbegriff)
            Else
                lstProjektPositionVelveLor = BZPData.ProjektData.GetDataVelveLorProjekt(pProjektVelvelor.PrjNr, pProjektVelvelor.AktVariante, pstrRet,
                                                                                      lstNachtragSchlüssel, pintAnzahlMitarbeiter,
                                                                                      pProjektVelvelor.PrjSuchbegriff,
                                                                                      pProjektVelvelor.HName1)
            End If
            ' The Nothing check is needed because Nothing is how a failed fetch is signalled and
            ' handled below. Every position is reset to IstGerüst False with no GerüstStichtag, so
            ' imported positions always start without scaffolding data.
            If Not IsNothing(lstProjektPositionVelveLor) Then
                lstProjektPositionVelveLor.ForEach(Sub(fc) fc.IstGerüst = False)
                lstProjektPositionVelveLor.ForEach(Sub(fc) fc.GerüstStichtag = Nothing)
            End If

            Cursor = AppSettings.curDefault

            ' Three outcomes follow. Nothing gives an error hinting at the Bauphase and
            ' BauphaseBez fields, an empty list gives an information message, and any other list
            ' opens the import window.
            If IsNothing(lstProjektPositionVelveLor) Then
                MessageBox.Show(owner:=Me, messageBoxText:="Beim Abrufen der Projektdaten aus VelveLor ist ein Fehler aufgetreten." & vbNewLine &
                                "Bitte stellen Sie sicher, dass die Felder 'Bauphase' und 'BauphaseBez' (s. Tabelle: Position2) vorhanden sind.",
                                caption:="Datenimport aus VelveLor...",
                                button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
            ElseIf lstProjektPositionVelveLor.Count = 0 Then
                MessageBox.Show(owner:=Me, messageBoxText:="In VelveLor liegen für Projekt: '" & pProjektVelvelor.PrjNr & "' keine Daten- bzw. Titelpositionen vor.",
                                caption:="Information",
                                button:=MessageBoxButton.OK, icon:=MessageBoxImage.Information)
            Else
                ' A single position with Bauphase 0 is treated as a project without phase
                ' assignment, and the user is told that everything goes into one phase. For
                ' example, one position with Bauphase 0 shows the notice, while one position with
                ' Bauphase 3 or two positions with Bauphase 0 do not.
                If lstProjektPositionVelveLor.Count = 1 AndAlso lstProjektPositionVelveLor(0).Bauphase = 0 Then
                    MessageBox.Show(owner:=Me, messageBoxText:="In VelveLor wurden dem Projekt: " & pProjektVelvelor.PrjNr & " (" & pProjektVelvelor.PrjBezeichnung &
                                    ") keine Bauphasen zugeordnet." & vbNewLine &
                                    "Alle Positionen werden einer Bauphase zugeteilt.",
                                    caption:="keine Zuordnung von Titel zu Bauphasen...",
                                    button:=MessageBoxButton.OK, icon:=MessageBoxImage.Information)
                End If

                ' A new window is created on each call and replaces the reference held in
                ' VelveLorImport. The Nachtrag keys collected by the project fetch are handed over
                ' with the selection.
                Me.VelveLorImport = New VelveLorImport
                With Me.VelveLorImport
                    .NachtragSchlüssel = lstNachtragSchlüssel
                    .ProjektVelvelor = pProjektVelvelor
                    .radgrdVelveLor.ItemsSource = lstProjektPositionVelveLor
                    ' The count is at least 1 here, so compressing is disabled only when exactly
                    ' one position was returned.
                    If lstProjektPositionVelveLor.Count < 2 Then
                        .radbtnBauphasenKomprimieren.IsEnabled = False
                    End If
                    ' The title is built from the project number and an optional search term. For
                    ' example, a repair with PrjNr 123 and PrjSuchbegriff Abc gives "Import
                    ' Reparatur: 123  (Abc)", and an empty search term adds nothing.
                    .Title = CStr(IIf(pProjektVelvelor.Reparatur, "Import Reparatur: ", "Import Projekt: ")) & pProjektVelvelor.PrjNr &
                        CStr(IIf(Not String.IsNullOrEmpty(pProjektVelvelor.PrjSuchbegriff), "  (" & pProjektVelvelor.PrjSuchbegriff & ")", ""))
                    .Visibility = Visibility.Collapsed
                    .CalculateWindowHeight()
                    .Show()
                End With
            End If
            ' The projects tab is selected after every outcome that does not throw, including the
            ' error and empty-data messages.
            radobiProjekte.IsSelected = True
        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.StartImportVelveLor()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once the application settings hold the startup selection. It first imports XML data for
    ''' the selected projects, then handles the optional auto-start project number.
    ''' </summary>
    Private Sub StartWithProgPara()
        Dim lstParaProjNrImport As List(Of String)
        Dim bolProjektLaden As Boolean

        Try
            ' Each key is the project number prefixed with R for a repair or P for a project. For
            ' example, repair 4711 becomes R4711 and project 4711 becomes P4711.
            lstParaProjNrImport = (From p In AppSettings.ProjektAuswahl
                                   Select If(p.Reparatur, "R", "P") & p.PrjNr).ToList

            ' The project selection and the overview are reloaded only when the XML import reports
            ' that it did something.
            If ImportXML.StartImportXML(lstParaProjNrImport) Then
                Me.GetProjektAuswahl()
                Me.SetDataProjektÜbersicht("", False, Date.MinValue, False)
            End If

            'Automatischen Start des definierten Projektes ausführen (Projekt in Startleiste öffnen)?
            bolProjektLaden = False
            ' Only a non-repair entry with the same number matches. Because the loop exits on the
            ' first match, at most one project is opened. Before opening, missing Nachträge are
            ' looked up and inserted as phases so the opened project already contains them.
            If Not String.IsNullOrEmpty(AppSettings.PrjNrAutoStart) Then
                For Each pPrj In AppSettings.ProjektAuswahl
                    If pPrj.PrjNr = AppSettings.PrjNrAutoStart And Not pPrj.Reparatur Then
                        ' The result is used without a Nothing check, so CheckNachtrag must return
                        ' a list; an empty list skips the insert.
                        Dim lstNachtrag As List(Of String) = BZPData.ProjektData.CheckNachtrag(pPrj.Reparatur, pPrj.PrjNr, Nothing)
                        If lstNachtrag.Count > 0 Then BZPData.ProjektData.InsertBauphaseNachtrag(pPrj.PrjNr, lstNachtrag)
                        Me.OpenProjekt(pPrj.PrjNr, False)
                        bolProjektLaden = True
                        Exit For
                    End If
                Next

                'Das Projekt oder Reparatur wird neu angelegt...
                If Not bolProjektLaden Then
                    ' The number was not found locally, so it is looked up in VelveLor as a project
                    ' with the "P" prefix. Only the first hit is imported, using
                    ' AnzahlMitarbeiterAutoStart as the staff count.
                    Dim bolReparatur As Boolean = False
                    Dim pstrPrjNr As String = "P" & AppSettings.PrjNrAutoStart
                    Dim lstProjektAuswahlWin As List(Of CommonPlanBZP.DataObjects.DataObjectProjektAuswahlVelveLor)

                    lstProjektAuswahlWin = PlanBZPData.GetDataProjektAuswahlVelveLor(bolReparatur, "", pstrPrjNr, False)
                    If lstProjektAuswahlWin.Count > 0 Then
                        Dim blnCancel As Boolean = False
                        StartImportVelveLor(lstProjektAuswahlWin(0), AppSettings.AnzahlMitarbeiterAutoStart, blnCancel)
                    Else
                        ' Reached when the number matched no local project and the VelveLor lookup
                        ' returned no entries.
                        MessageBox.Show(owner:=Me, messageBoxText:="Projekt: " & AppSettings.PrjNrAutoStart & " liegt weder im BZP, " &
                                        "noch in VelveLor (zum Import) vor.",
                                        caption:="übergebenes Projekt ist ungültig...",
                                        button:=MessageBoxButton.OK, icon:=MessageBoxImage.Information)
                    End If
                End If
            End If

            ' The project expander is collapsed unless an existing project was opened. This
            ' includes the case where a VelveLor import window was started.
            If Not bolProjektLaden Then radexpProjekt.IsExpanded = False

            ' Restores the default cursor after the startup work on every path that does not
            ' throw.
            Cursor = AppSettings.curDefault
        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.StartWithProgPara()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Makes chkAktiviert the focused element within the focus scope stpFocus, then reads back the
    ''' focused element of that scope.
    ''' </summary>
    Private Sub Test()
        FocusManager.SetFocusedElement(stpFocus, chkAktiviert)
        Dim focusedElement = FocusManager.GetFocusedElement(stpFocus)
    End Sub

    ''' <summary>
    ''' Reloads the project overview for the given project number and keeps the scheduler on its
    ''' current date instead of resetting it. The event arguments are not read.
    ''' </summary>
    Private Sub UpdateAfterDropEvent(pstrPrjNr As String, e As EventArgs)
        Try
            SetDataProjektÜbersicht(pstrPrjNr, True, radSchedProjektÜbersicht.CurrentDate, False)

        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.UpdateAfterDropEvent()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

#Region "Event-Funktionen"

#Region "MENU"

    ''' <summary>
    ''' Runs the employee reference check in report mode (False). A non-empty result opens a
    ''' confirmation dialog whose OK button, labelled Korrigieren, triggers the correcting run in
    ''' Event_OnClosed_Mitarbeiterbezug. An empty result only shows an alert.
    ''' </summary>
    Private Sub Event_hypCheckMitarbeiterbezüge_Click(sender As Object, e As RoutedEventArgs) Handles hypCheckMitarbeiterbezüge.Click
        Dim pdlgParam As DialogParameters
        Dim strRet As String

        Try
            Cursor = Cursors.Wait
            strRet = BZPData.ProjektData.CheckMitarbeiterbezüge(False)
            ' Setting Cursor to Nothing clears the window's own cursor before the dialog opens, so
            ' the wait cursor is not left in place.
            Cursor = Nothing
            If Not String.IsNullOrEmpty(strRet) Then
                pdlgParam = New DialogParameters
                pdlgParam.Header = "Ergebnis der Prüfung..."
                pdlgParam.Content = New TextBlock With {.Text = strRet,
                                                        .TextWrapping = TextWrapping.Wrap,
                                                        .Width = 300}
                pdlgParam.OkButtonContent = "Korrigieren"
                pdlgParam.CancelButtonContent = "Abbrechen"
                ' This callback is the only link between the confirmation dialog and the
                ' correcting run.
                pdlgParam.Closed = AddressOf Event_OnClosed_Mitarbeiterbezug
                RadWindow.Confirm(pdlgParam)
            Else
                pdlgParam = New DialogParameters
                pdlgParam.Content = New TextBlock With {.Text = "es liegen keine ungültigen Bezüge vor.",
                                                        .TextWrapping = TextWrapping.Wrap,
                                                        .Width = 300}
                pdlgParam.Header = "Ergebnis der Prüfung..."
                RadWindow.Alert(pdlgParam)
            End If

        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.Event_hypCheckMitarbeiterbezüge_Click()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' DialogResult is a nullable Boolean. Only True, that is the Korrigieren button, runs the
    ''' check again with True to correct the references. False or Nothing, for example when the
    ''' dialog is closed without a choice, changes nothing.
    ''' </summary>
    Private Sub Event_OnClosed_Mitarbeiterbezug(sender As Object, e As Telerik.Windows.Controls.WindowClosedEventArgs)
        Try
            If Not IsNothing(e.DialogResult) Then
                If e.DialogResult.GetValueOrDefault Then
                    BZPData.ProjektData.CheckMitarbeiterbezüge(True)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.Event_OnClosed_Mitarbeiterbezug()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the master data dialog on the tab that belongs to the clicked button: Mitarbeiter 0,
    ''' Fahrzeuge 1, Maschinen 2, ProjektArten 3, Kolonnen 4. Any other sender keeps tab 0.
    ''' </summary>
    Private Sub Event_radbtnStammdaten_Click(sender As Object, e As RoutedEventArgs) Handles radbtnStammdatenMitarbeiter.Click, radbtnStammdatenKolonnen.Click, radbtnStammdatenFahrzeuge.Click, radbtnStammdatenMaschinen.Click, radbtnStammdatenProjektArten.Click
        Dim intTab As Int32 = 0
        Dim dlgStammdaten As Stammdaten

        Try
            Select Case True
                Case sender Is radbtnStammdatenMitarbeiter
                    intTab = 0
                Case sender Is radbtnStammdatenKolonnen
                    intTab = 4
                Case sender Is radbtnStammdatenFahrzeuge
                    intTab = 1
                Case sender Is radbtnStammdatenMaschinen
                    intTab = 2
                Case sender Is radbtnStammdatenProjektArten
                    intTab = 3
            End Select
            dlgStammdaten = New Stammdaten(intTab)
            With dlgStammdaten
                .WindowStartupLocation = WindowStartupLocation.CenterScreen
                .Title = "Stammdaten..."
                .ShowDialog()
                ' ShowDialog blocks until the dialog closes, so these grids are rebound afterwards
                ' to the machine, vehicle and project type lists in AppSettings and show any
                ' edits.
                radgrdMaschinen.ItemsSource = AppSettings.Maschinen
                radgrdFahrzeuge.ItemsSource = AppSettings.Fahrzeuge
                radgrdProjektArten.ItemsSource = AppSettings.ProjektArten
            End With
        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.Event_radbtnStammdaten_Click()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the colour of the right-clicked row in the colour grid to every entry in
    ''' AppSettings.Farben and rebinds the grid. _ColorChanged is False while the colours are
    ''' rewritten and set True afterwards, even when nothing was copied. If an exception occurs, it
    ''' stays False.
    ''' </summary>
    Private Sub Event_radmnuitmCopy_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Dim mnuItm As RadMenuItem
        Dim pclrOld As System.Windows.Media.Color
        Dim objItem As Telerik.Windows.Controls.GridView.GridViewRow

        Try
            _ColorChanged = False
            mnuItm = TryCast(e.OriginalSource, RadMenuItem)
            objItem = radmnuFarben.GetClickedElement(Of GridViewRow)()

            'alte Farbe beschreiben...
            If Not IsNothing(mnuItm) And Not IsNothing(objItem) Then
                pclrOld = CType(objItem.Item, DataObjects.Farbe).Farbe
                For Each p As DataObjects.Farbe In AppSettings.Farben
                    p.Farbe = pclrOld
                Next
                radgrdFarben.ItemsSource = AppSettings.Farben
                radgrdFarben.Rebind()
            End If
            _ColorChanged = True
        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmCopy_Click()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the Tag of the selected combo box item as an integer in My.Settings.Ansicht, then
    ''' reloads the overview and selects the matching chart tab. For example, Tag 1 stores Ansicht 1
    ''' and selects the project type evaluation. A selected item that is not a RadComboBoxItem makes
    ''' the cast throw, and the catch reports it.
    ''' </summary>
    Private Sub Event_radcboAnsicht_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            If TypeOf sender Is RadComboBox Then
                My.Settings.Ansicht = CInt(CType(CType(sender, RadComboBox).SelectedItem, RadComboBoxItem).Tag)
                SetDataProjektÜbersicht("", False, Date.MinValue, False)
                SelectChartTabItem()
            End If
        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.Event_radcboAnsicht_SelectionChanged()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Ansicht 0 selects the utilisation tab and 1 selects the project type tab. Any other value
    ''' leaves the current tab selection unchanged.
    ''' </summary>
    Private Sub SelectChartTabItem()
        If My.Settings.Ansicht = 0 Then
            radtabitmAuslastungBeobachtungszeitraum.IsSelected = True
        ElseIf My.Settings.Ansicht = 1 Then
            radtabitmAuswertungProjektArten.IsSelected = True
        End If
    End Sub

    ''' <summary>
    ''' Opens a SQL client connection and hands the open connection to the modal version info
    ''' dialog. The connection is closed in Finally after the dialog returns or an error occurs. The
    ''' Nothing check covers a failing constructor, while a failed Open still leaves an object that
    ''' can be closed.
    ''' </summary>
    Private Sub Event_radmnuitmInfo2_Click(sender As Object, e As RoutedEventArgs) Handles radmnuitmInfo2.Click
        Dim pDbConnection As DbConnection

        Try
            pDbConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            pDbConnection.Open()
            With New Common.VB.Dialogs.VersionInfo
                .Owner = Me
                .WindowStartupLocation = WindowStartupLocation.CenterScreen
                .DbConnection = pDbConnection
                .ShowDialog()
            End With
        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmInfo2_Click()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        Finally
            If Not IsNothing(pDbConnection) Then pDbConnection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Switches the planning view according to the clicked control without reloading data. Senders
    ''' other than the two controls are ignored.
    ''' </summary>
    Private Sub Event_radAnsichtStandardKolonne_Click(sender As Object, e As RoutedEventArgs)
        Try
            Select Case True
                Case sender Is radAnsichtStandard
                    SwitchView(Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Standard)
                Case sender Is radAnsichtKolonne
                    SwitchView(Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung)
            End Select
        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.Event_radAnsichtStandardKolonne_Click()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles based on the company default view. When the default is Standard, it switches to
    ''' Kolonnenplanung and loads the crew overview; otherwise it switches to Standard and loads the
    ''' project overview.
    ''' </summary>
    Private Sub Event_radbtnAnsicht_Click(sender As Object, e As RoutedEventArgs)
        Try
            If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                SwitchView(Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung)
                SetDataKolonnenÜbersicht("", False, Date.MinValue)
            Else
                SwitchView(Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Standard)
                SetDataProjektÜbersicht("", False, Date.MinValue, False)
            End If
        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.Event_radbtnAnsicht_Click()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the dropdown content each time it opens. The button's Tag holds either a project
    ''' number or the literal Reparatur, and for Reparatur no invoices are queried.
    ''' </summary>
    Private Sub Event_radddbRechnungen_DropDownOpened(sender As Object, e As RoutedEventArgs)
        Dim pradddbSender As Telerik.Windows.Controls.RadDropDownButton
        Dim pstrPrjNr As String
        Dim radlstbox As Telerik.Windows.Controls.RadListBox
        Dim lstProjektRechnung As List(Of DataObjects.ProjektRechnung)

        Try
            If TypeOf sender Is Telerik.Windows.Controls.RadDropDownButton Then
                pradddbSender = CType(sender, Telerik.Windows.Controls.RadDropDownButton)
                pstrPrjNr = CStr(pradddbSender.Tag)
                radlstbox = New RadListBox With {.FontSize = 13}
                If pstrPrjNr = "Reparatur" Then
                    radlstbox.Items.Add(New RadListBoxItem With {.Content = "es können nur Rechnungen für Projekte abgerufen werden."})
                Else
                    lstProjektRechnung = BZPData.ProjektData.GetDataRechnungen(pstrPrjNr)
                    If lstProjektRechnung.Count > 0 Then
                        radlstbox.Items.Add(New RadListBoxItem With {.Content = "folgende Rechnung(en) wurde(n) verbucht:"})
                        For Each pProjektRechnung In lstProjektRechnung
                            ' Each invoice becomes one line with the date as dd.MM.yy and the net
                            ' amount with two decimals. The decimal separator follows the current
                            ' culture, so 1234.5 can appear as 1234,50.
                            radlstbox.Items.Add(New RadListBoxItem With {
                                                .Content = "Rech-Nr.: " & pProjektRechnung.RechnungsNr & ", " &
                                                           "Datum: " & pProjektRechnung.Datum.ToString("dd.MM.yy") & ", " &
                                                           "Betrag (Netto in €): " & pProjektRechnung.Nettobetrag.ToString("0.00") & ", " &
                                                           "Rechnungsart: " & pProjektRechnung.RechnungsArt
                                    })
                        Next
                    Else
                        radlstbox.Items.Add(New RadListBoxItem With {.Content = "es liegen keine Rechnungen vor!"})
                    End If
                End If
                ' The new list replaces any earlier content, and IsOpen keeps the dropdown open to
                ' show it.
                pradddbSender.DropDownContent = radlstbox
                pradddbSender.IsOpen = True
            End If
        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.Event_radddbRechnungen_DropDownOpened()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Opens the reorganisation dialog modally and refreshes the main window only when the dialog
    ''' reports RefreshData after closing.
    ''' </summary>
    Private Sub Event_hypReferenzen_Click(sender As Object, e As RoutedEventArgs)
        Try
            With New Reorganisation()
                .ShowDialog()
                If .RefreshData Then Refresh()
            End With
        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.Event_hypReferenzen_Click()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Hands the absence entries to ConvertToVorplanung, which returns error text through strRet.
    ''' Non-empty text is shown as an error message without an owner window.
    ''' </summary>
    Private Sub ConvertMitarbeiterToVorplanung(pRegisterFehlzeitenMitarbeiterList As List(Of MitarbeiterZuordnung.RegisterFehlzeitenMitarbeiter))
        Dim strRet As String = String.Empty

        Try
            BZPData.ProjektData.ConvertToVorplanung(pRegisterFehlzeitenMitarbeiterList, strRet)
            If Not String.IsNullOrEmpty(strRet) Then
                MessageBox.Show(strRet, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
        Catch ex As Exception
            MessageBox.Show(owner:=Me, messageBoxText:="Fehler: " & ex.Message & " in Modul:Main.ConvertMitarbeiterToVorplanung()", caption:="Fehlermeldung...",
                            button:=MessageBoxButton.OK, icon:=MessageBoxImage.Error)
        End Try
    End Sub

#End Region

End Class
