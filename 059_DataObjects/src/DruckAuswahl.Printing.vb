' Lets the user print one of several planning, staff, photo, site-diary and time reports by
' writing report data to files and starting an external report executable. A single click handler
' serves all print buttons. It first checks that the executable and its temp folder exist and that
' a report file is chosen. It then branches on the clicked button, gathers that report's options
' from the controls and usually writes an XML file into the temp folder. The branch builds a
' command-line string in tempPath, which the shared call after the Select starts, unless the
' branch has already returned.
Imports Common.VB.Classes
Imports Common.VB.Classes.Reporting
Imports Common.VB.Dialogs
Imports DataObjects
Imports PlanData
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Media.Imaging

Partial Public Class DruckAuswahl
    Inherits System.Windows.Controls.UserControl

#Region "Printing"

    ''' <summary>
    ''' Every print button is routed here, so the branch is picked by comparing sender with each
    ''' button. tempPath carries the argument string from the chosen branch to the shared launch at
    ''' the end. xmlFileName holds the data file that the arguments point to.
    ''' </summary>
    Private Sub Event_btnPrint_Click(sender As Object, e As RoutedEventArgs) _
        Handles btnPrintTagesplanungProjektbezogen.Click,
                btnPrintArbeitseinteilungTag.Click, btnPrintArbeitseinteilungWoche.Click, btnPrintKolonnenübersichtWoche.Click, btnPrintMitarbeiterübersichtMonat.Click, btnPrintMitarbeiterübersichtJahr.Click, btnPrintAbwesenheitJahresübersicht.Click, btnPrintBildDoku.Click, btnPrintDokumentationArbeitszeit.Click, btnPrintZollListe.Click, btnPrintBautagebuchProjekt.Click, btnPrintBautagebuchTagesplanung.Click, btnPrintProjektStundenNachweis.Click
        ' Stays empty if no Case matches, and the final launch is then called with an empty
        ' argument string.
        Dim tempPath As String = String.Empty
        Dim xmlFileName As String = String.Empty
        ' Declared at method level and reused as the counter of the wait loop in the yearly staff
        ' overview branch.
        Dim n As Integer = 0
        Try
            ' Passed to the day and week work-assignment XML writers so they know whether a
            ' site-manager number is configured.
            Dim vorhandenBauleiterNummer As Boolean = Not String.IsNullOrEmpty(AppSettings.BauleiterNummer)

            ''verify that WinReport.exe is in the appropiate Path
            If Not File.Exists(WinReportHelper.WinReportFilePath) Then
                MessageBox.Show("Das Druckprogramm (WinReport.exe) liegt nicht im Ordner: " & vbCrLf &
                                Path.GetDirectoryName(WinReportHelper.WinReportFilePath) & " vor.", "",
                                MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If

            ' Created on demand because every branch writes its XML or PDF files into this folder.
            Dim WinreportTempPath As String = WinReportHelper.TempPath
            If Not Directory.Exists(WinreportTempPath) Then
                Directory.CreateDirectory(WinreportTempPath)
            End If

            ' Most branches read ReportModul and ReportFilePath from this object when they build
            ' their arguments. The guard below only stops the click when no report file is
            ' selected while a module is selected.
            Dim _ReportFile As ReportFile = VM.DruckListen.SelectedReportFile
            If IsNothing(_ReportFile) And VM.DruckListen.IsModulSelected Then
                MessageBox.Show("Bitte wählen Sie eine Druckliste aus.", "", MessageBoxButton.OK,
                                MessageBoxImage.Information)
                Return
            End If

            ' Select Case True runs the first Case whose expression is True. Each Case tests
            ' object identity against one button, so exactly the clicked button's branch runs.
            Select Case True
                Case sender Is btnPrintArbeitseinteilungTag

                    ' Find returns Nothing when every loaded project has the number "99999999". In
                    ' that case there is nothing to print for the selected day, so the method
                    ' returns before any file is written.
                    If IsNothing(AppSettings.Projekte.Find(Function(fc) fc.PrjNr <> "99999999")) Then
                        MessageBox.Show("Am: " & AppSettings.SelectedDate.ToString("dd.MM.yy") & " wurden keine Projekte geplant.", "Druckaufbereitung...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If

                    'create xml-File
                    xmlFileName = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & ".xml"
                    Dim neueNotiz As String = ProjektData.GetDataNotizen(AppSettings.SelectedDate)
                    Dim infoboardVonDatum As String = ""
                    ' The query uses the same fixed project number as the check above. Only the
                    ' first returned row's ZusatzInfoboard value is used as infoboard text.
                    Dim _ds As DataSet = ProjektData.GetDataProjektePlanZusatzInfo(AppSettings.SelectedDate, "99999999")
                    If _ds.Tables(0).Rows.Count > 0 Then
                        infoboardVonDatum = DataAccess.CStr(_ds.Tables(0).Rows(0)("ZusatzInfoboard"))
                    End If
                    ' The column count only applies to landscape format and stays 0 otherwise.
                    ' When landscape is checked but the numeric field is empty, 5 is used.
                    Dim anzSpaltenTabelleBaustelleMonteur As Integer = 0
                    If radArbeitseinteilungTagFormatQuer.IsChecked = True Then
                        anzSpaltenTabelleBaustelleMonteur = If(radnumArbeitseinteilungTagAnzSpalten.Value.HasValue, CInt(radnumArbeitseinteilungTagAnzSpalten.Value.Value), 5)
                    End If
                    Dim BemerkSpalten As Boolean = chkArbeitseinteilungTagBemerkSpalten.IsChecked = True
                    XML.WriteXMLFile_ArbeitseinteilungTag(xmlFileName, AppSettings.SelectedDate, neueNotiz, infoboardVonDatum, vorhandenBauleiterNummer, anzSpaltenTabelleBaustelleMonteur, BemerkSpalten)

                    Dim imagePathTagesplanung As String = WinreportTempPath & "\Tagesplanung.png"

                    Dim parentFenster As Main = CType(My.Application.MainWindow, Main)

                    'start WinReport
                    tempPath = "Modul=""" & _ReportFile.ReportModul & """" & " FirmenNr=" & AppSettings.FirmenNr.ToString() & " Modus=""P""" & " WinState=""M""" & " XML=""" & xmlFileName & """" & " ReportFile=""" & _ReportFile.ReportFilePath & """"

                Case sender Is btnPrintArbeitseinteilungWoche
                    'create xml-File
                    xmlFileName = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & ".xml"
                    Dim vonDatum As DateTime
                    Dim selectedSiwStatistik As Boolean
                    Dim anzTage As Integer

                    ' Each calendar-week item carries its start date as a string in Tag. Without a
                    ' selection, the week that contains the globally selected date is used.
                    If IsNothing(radcboArbeiteinteilungWocheKW.SelectedItem) Then
                        vonDatum = DateTimeFunctions.GetDatumErsterTagWoche(AppSettings.SelectedDate)
                    Else
                        vonDatum = CDate(CStr(CType(radcboArbeiteinteilungWocheKW.SelectedItem, RadComboBoxItem).Tag))
                    End If

                    ' Six days include Saturday, five cover Monday to Friday only.
                    anzTage = If(chkArbeitseinteilungWocheInklSamstag.IsChecked = True, 6, 5)

                    ' selectedSiwStatistik is still False here. Unless its value is True after
                    ' this call, the message below is shown and no report is started.
                    XML.WriteXMLFile_ArbeitseinteilungWoche(xmlFileName, vonDatum, selectedSiwStatistik, vorhandenBauleiterNummer, anzTage)

                    If Not selectedSiwStatistik Then
                        ' The period shown always spans vonDatum to vonDatum plus six days,
                        ' whatever anzTage is.
                        MessageBox.Show("Für den Zeitraum: " & vonDatum.ToString("dd.MM.yy") & "-" & DateAdd(DateInterval.Day, 6, vonDatum).ToString("dd.MM.yy") & " liegen keine Daten vor.", "Arbeitseinteilung Woche",
                                    MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If

                    'start WinReport
                    tempPath = "Modul=""" & _ReportFile.ReportModul & """" & " FirmenNr=" & AppSettings.FirmenNr.ToString() & " Modus=""P""" & " WinState=""M""" & " XML=""" & xmlFileName & """" & " ReportFile=""" & _ReportFile.ReportFilePath & """"

                Case sender Is btnPrintTagesplanungProjektbezogen

                    'create xml-File
                    xmlFileName = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & ".xml"
                    ' The grid's current ItemsSource is cast to List(Of DataObjectProjekt) and
                    ' written as is, so the printout matches what the grid holds.
                    XML.WriteXMLFile_TagesplanungProjektbezogen(CType(radgrdTagesPlanungProjektbezogen.ItemsSource, List(Of DataObjectProjekt)), xmlFileName, AppSettings.SelectedDate)

                    'start WinReport
                    tempPath = "Modul=""" & _ReportFile.ReportModul & """" & " FirmenNr=" & AppSettings.FirmenNr.ToString() & " Modus=""P""" & " WinTitle=""Tagesplanung (projektbezogen)""" & " XML=""" & xmlFileName & """" & " ReportFile=""" & _ReportFile.ReportFilePath & """"

                Case sender Is btnPrintKolonnenübersichtWoche
                    'create xml-File
                    xmlFileName = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & ".xml"
                    ' The Tag of the selected week item is converted directly to the start date.
                    Dim vonDatum As Date = CDate(CType(radcboKolonnenübersichtWocheKalenderwoche.SelectedItem, RadComboBoxItem).Tag)
                    Dim anzTage As Integer = If(chkKolonnenübersichtWocheInklSamstag.IsChecked = True, 6, 5)
                    Dim SeitenumbruchKolonne As Boolean = chkKolonnenübersichtWocheSeitenumbruchKolonne.IsChecked = True
                    ' Starts True. The report is cancelled only if the value is False after the
                    ' writer call.
                    Dim ProjekteVorhanden As Boolean = True
                    XML.WriteXMLFile_KolonnenübersichtWoche(xmlFileName, vonDatum, anzTage, SeitenumbruchKolonne, ProjekteVorhanden)
                    If Not ProjekteVorhanden Then
                        MessageBox.Show("Für den Zeitraum: " & vonDatum.ToString("dd.MM.yy") & "-" & DateAdd(DateInterval.Day, 6, vonDatum).ToString("dd.MM.yy") & " liegen keine Daten vor.", "Kolonnenübersicht (Woche)",
                                    MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If
                    tempPath = "Modul=""" & _ReportFile.ReportModul & """" & " FirmenNr=" & AppSettings.FirmenNr.ToString() & " Modus=""P""" & " XML=""" & xmlFileName & """" & " ReportFile=""" & _ReportFile.ReportFilePath & """"

                Case sender Is btnPrintMitarbeiterübersichtMonat
                    'create xml-File
                    xmlFileName = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & ".xml"
                    Dim vonDatum As DateTime
                    Dim selectedMitarbeiterUebersichtMonat As Boolean

                    If IsNothing(radcboMitarbeiterübersichtMonat.SelectedItem) Then
                        ' Without a selected month, the first day of the month of the globally
                        ' selected date is used.
                        vonDatum = New DateTime(DatePart(DateInterval.Year, AppSettings.SelectedDate), DatePart(DateInterval.Month, AppSettings.SelectedDate), 1)
                    Else
                        vonDatum = CDate(CType(radcboMitarbeiterübersichtMonat.SelectedItem, RadComboBoxItem).Tag)
                    End If

                    ' The flag starts False. Unless it is True after this call, the user is told
                    ' there is no data and nothing is started.
                    XML.WriteXMLFile_MitarbeiterübersichtMonat(xmlFileName, vonDatum, selectedMitarbeiterUebersichtMonat)

                    If Not selectedMitarbeiterUebersichtMonat Then
                        MessageBox.Show("Für den Zeitraum liegen keine Daten vor.", "Arbeitseinteilung Woche",
                                    MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If

                    'start WinReport
                    tempPath = "Modul=""" & _ReportFile.ReportModul & """" & " FirmenNr=" & AppSettings.FirmenNr.ToString() & " Modus=""P""" & " WinState=""M""" & " XML=""" & xmlFileName & """" & " ReportFile=""" & _ReportFile.ReportFilePath & """"

                Case sender Is btnPrintMitarbeiterübersichtJahr

                    Dim exportFile As String = String.Empty

                    'create xml-File
                    Dim selectedJahr As Integer = CInt(CType(radcboMitarbeiterÜbersichtJahr.SelectedItem, RadComboBoxItem).Tag)
                    Dim exportFiles As String = String.Empty
                    Dim von As DateTime
                    ' The wait cursor is reset on every exit path of this branch, and in the Catch
                    ' block.
                    Me.Cursor = System.Windows.Input.Cursors.Wait
                    ' Each checked quarter gets its own XML file and its own export run, which
                    ' renders the report into an .ll file. The .ll names are collected in
                    ' exportFiles, separated by semicolons.
                    For q = 1 To 4 Step 1
                        Dim selected As Boolean = False
                        Select Case q
                            Case 1
                                If chkMitarbeiterÜbersichtJahrQ1.IsChecked Then
                                    selected = True
                                    von = New DateTime(selectedJahr, 1, 1)
                                    exportFile = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & "_Q1.ll"
                                    exportFiles &= exportFile & ";"
                                    xmlFileName = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & "_Q1.xml"
                                    XML.WriteXMLFile_MitarbeiterübersichtJahr(xmlFileName, von)
                                End If
                            Case 2
                                If chkMitarbeiterÜbersichtJahrQ2.IsChecked Then
                                    selected = True
                                    von = New DateTime(selectedJahr, 4, 1)
                                    exportFile = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & "_Q2.ll"
                                    xmlFileName = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & "_Q2.xml"
                                    XML.WriteXMLFile_MitarbeiterübersichtJahr(xmlFileName, von)
                                    exportFiles &= exportFile & ";"
                                End If
                            Case 3
                                If chkMitarbeiterÜbersichtJahrQ3.IsChecked Then
                                    selected = True
                                    von = New DateTime(selectedJahr, 7, 1)
                                    exportFile = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & "_Q3.ll"
                                    xmlFileName = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & "_Q3.xml"
                                    XML.WriteXMLFile_MitarbeiterübersichtJahr(xmlFileName, von)
                                    exportFiles &= exportFile & ";"
                                End If
                            Case 4
                                If chkMitarbeiterÜbersichtJahrQ4.IsChecked Then
                                    selected = True
                                    von = New DateTime(selectedJahr, 10, 1)
                                    exportFile = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & "_Q4.ll"
                                    xmlFileName = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & "_Q4.xml"
                                    XML.WriteXMLFile_MitarbeiterübersichtJahr(xmlFileName, von)
                                    exportFiles &= exportFile & ";"
                                End If
                        End Select
                        ' Only quarters that were checked start an export run. Modus "E" with
                        ' ExportFileFormat "Preview" writes to exportFile instead of printing.
                        If selected Then
                            'start WinReport
                            tempPath = "Modul=""" & _ReportFile.ReportModul & """" & " ExportFile=""" & exportFile & """" & " ExportFileFormat=""Preview""" & " XML=""" & xmlFileName & """" & " FirmenNr=" & AppSettings.FirmenNr.ToString() & " Modus=""E""" & " ReportFile=""" & _ReportFile.ReportFilePath & """"
                            WinReportHelper.StartWinReport(tempPath, True)
                        End If
                    Next
                    ' An empty list means no quarter was checked, so no export ran and there is
                    ' nothing to combine.
                    If exportFiles.Length = 0 Then
                        Me.Cursor = Nothing
                        MessageBox.Show("Bitte wählen Sie das Jahr und die Quartale aus.", "Prüfe Zeitraum...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If
                    ' Removes the trailing separator, so "a.ll;b.ll;" becomes "a.ll;b.ll".
                    If exportFiles.EndsWith(";") Then
                        exportFiles = exportFiles.Substring(0, exportFiles.Length - 1)
                    End If
                    ' Polls up to 101 times at 100 ms, about ten seconds at most, until no report
                    ' process is running. This lets the export runs finish their .ll files before
                    ' they are combined.
                    For n = 0 To 100 Step 1
                        If Not Processes.ProcessIsRunning("WinReport") Then Exit For
                        Thread.Sleep(100)
                    Next
                    ' The final run uses module "0003" in print mode and passes all quarter files
                    ' as ReportFile, so the selected quarters come out as one print job. It
                    ' returns directly instead of using the shared launch below.
                    tempPath = "Modul=""0003"" Modus=""P"" ReportFile=""" & exportFiles & """"
                    WinReportHelper.StartWinReport(tempPath, False)
                    Me.Cursor = Nothing
                    Return

                Case sender Is btnPrintAbwesenheitJahresübersicht
                    ' Without an employee there is nothing to evaluate. The expander is opened and
                    ' the employee drop-down is opened and focused so the user can pick one right
                    ' away.
                    If IsNothing(radcboMitarbeiter.SelectedItem) Then
                        MessageBox.Show("Bitte wählen Sie einen Mitarbeiter aus und klicken Sie anschließend auf das Druckersymbol..", "Druckauswahl: Abwesenheit-Jahresübersicht", MessageBoxButton.OK,
                                    MessageBoxImage.Information)
                        If Not radexpDruckAbwesenheitJahresübersicht.IsExpanded Then radexpDruckAbwesenheitJahresübersicht.IsExpanded = True
                        Me.radcboMitarbeiter.IsDropDownOpen = True
                        Me.radcboMitarbeiter.Focus()
                        Return
                    End If
                    Me.Cursor = System.Windows.Input.Cursors.Wait
                    Dim selectedJahr As Integer = CInt(CType(radcboKalenderjahr.SelectedItem, RadComboBoxItem).Tag)
                    Dim MitarbNr As String = CType(radcboMitarbeiter.SelectedItem, DataObjectMitarbeiter).Nummer
                    Dim MitarbName As String = CType(radcboMitarbeiter.SelectedItem, DataObjectMitarbeiter).Name1
                    Dim StdPrjIndexChanged As Integer = CType(radcboStdProjekte.SelectedItem, DataObjectProjektStandard).StdPrjIndex
                    Dim inklFeiertage As Boolean = chkAbwesenheitJahresübersichtInklFeiertage.IsChecked = True

                    ' The evaluation window loads its data on construction. Its DataSource is read
                    ' through the type name, not through this instance.
                    Dim frmAbwesenheitJahresübersicht As New AuswertungFehlzeitenJahresübersicht(selectedJahr, MitarbNr, MitarbName, StdPrjIndexChanged, inklFeiertage)
                    With frmAbwesenheitJahresübersicht
                        ' Without data the window is collapsed and minimized, so showing it below
                        ' does not flash an empty window.
                        If AuswertungFehlzeitenJahresübersicht.DataSource.Count = 0 Then
                            .Visibility = System.Windows.Visibility.Collapsed
                            .WindowState = WindowState.Minimized
                        Else
                            .Visibility = System.Windows.Visibility.Visible
                            .WindowState = WindowState.Normal
                        End If
                        Me.Cursor = Nothing
                        ' The window is shown before its LayoutRoot is exported, which lets WPF
                        ' lay out the content that ExportToImage renders.
                        .Show()
                        ' Finally closes the window even if exporting or writing the XML fails.
                        Try
                        If AuswertungFehlzeitenJahresübersicht.DataSource.Count > 0 Then
                            Dim reportHeader As String = "Fehlzeiten-Jahresübersicht " & selectedJahr.ToString() & " für: " & CType(radcboMitarbeiter.SelectedItem, DataObjectMitarbeiter).Name1
                            ' Index 0 produces the "all project types" header text. Any other
                            ' index looks up the type's Bezeichnung in the standard project list.
                            If StdPrjIndexChanged = 0 Then
                                reportHeader += " (Projektarten: alle) "
                            Else
                                Dim _projektArt As DataObjectProjektStandard = AppSettings.ProjektListStandard.Find(Function(fc) fc.StdPrjIndex = StdPrjIndexChanged)
                                reportHeader &= " (Projektart: " & _projektArt.Bezeichnung & ")"
                            End If

                            ' The image and XML use fixed names, so each run overwrites the
                            ' previous files.
                            Dim pngFilePath As String = WinreportTempPath & "\FehlzeitenJahresübersicht.jpg"
                            xmlFileName = WinreportTempPath & "\FehlzeitenJahresübersicht.xml"
                            ' The rendered layout is saved as a JPEG and referenced from the XML,
                            ' so the report prints the on-screen chart as an image.
                            frmAbwesenheitJahresübersicht.LayoutRoot.ExportToImage(pngFilePath, New System.Windows.Media.Imaging.JpegBitmapEncoder())
                            XML.WriteXMLFile_AbwesenheitJahresübersicht(xmlFileName, pngFilePath, reportHeader)
                        End If
                        Finally
                        .Close()
                        End Try
                        ' Returns after the window is closed when there was no data, so no report
                        ' starts.
                        If AuswertungFehlzeitenJahresübersicht.DataSource.Count = 0 Then Return
                    End With
                    'start WinReport
                    tempPath = "Modul=""" & _ReportFile.ReportModul & """" & " FirmenNr=" & AppSettings.FirmenNr.ToString() & " Modus=""P""" & " WinState=""M""" & " XML=""" & xmlFileName & """" & " ReportFile=""" & _ReportFile.ReportFilePath & """"

                Case sender Is btnPrintBildDoku
                    ' A format must be chosen first. The expander and drop-down are opened so the
                    ' user can choose one.
                    If IsNothing(radcboFormatBildDoku.SelectedItem) Then
                        MessageBox.Show("Bitte wählen Sie ein Format aus und klicken Sie anschließend auf das Druckersymbol.", "Druckauswahl: Bilder-Dokumentation",
                                        MessageBoxButton.OK, MessageBoxImage.Information)
                        If Not radexpDruckBilddoku.IsExpanded Then radexpDruckBilddoku.IsExpanded = True
                        Me.radcboFormatBildDoku.IsDropDownOpen = True
                        Me.radcboFormatBildDoku.Focus()
                        Return
                    End If

                    Dim projekt As DataObjectProjekt = CType(radcboProjektAuswahl.SelectedItem, DataObjectProjekt)
                    ' An Index of 0 is treated like no selection.
                    If IsNothing(projekt) OrElse projekt.Index = 0 Then
                        MessageBox.Show("Bitte wählen Sie ein Projekt aus oder wählen Sie innerhalb der Projektliste die Funktion 'Projekt suchen'.", "Druckauswahl: Bilder-Dokumentation",
                                        MessageBoxButton.OK, MessageBoxImage.Information)
                        radcboProjektAuswahl.IsDropDownOpen = True
                        Return
                    End If

                    'create xml-File
                    xmlFileName = WinreportTempPath & "\BildDoku_" & Date.Now.ToString("yyMMddHHmmss") & ".xml"
                    Dim dokuPath As String = AppSettings.VelvelorDokuPath
                    ' The customer number is part of the folder path, so photos cannot be located
                    ' without it.
                    If String.IsNullOrEmpty(projekt.KundenNr) Then
                        MessageBox.Show("Dem Projekt: " & projekt.PrjNr & " wurde keine Kundennummer zugeordnet." & vbCrLf &
                                        "Ohne Kundennummer kann keine Bilderzuordnung erfolgen.", "Druckauswahl: Bilder-Dokumentation",
                                        MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If

                    Dim kundenNr As String = projekt.KundenNr
                    ' The first letter of the customer number picks the subfolder. "K" and "I" are
                    ' dropped from the number, while "M" is kept. For example, "K123" leads to
                    ' Kunden\123\Projekt\<PrjNr>\Bilder, or Reparatur instead of Projekt for
                    ' repair projects. Numbers with any other first letter go to Kunden unchanged.
                    Select Case True
                        Case kundenNr.Trim.ToUpper.StartsWith("K")
                            dokuPath &= "Kunden\"
                            kundenNr = kundenNr.Trim.Substring(1)
                        Case kundenNr.Trim.ToUpper.StartsWith("I")
                            dokuPath &= "Interessenten\"
                            kundenNr = kundenNr.Trim.Substring(1)
                        Case kundenNr.Trim.ToUpper.StartsWith("M")
                            dokuPath &= "Manuell\"
                        Case Else
                            dokuPath &= "Kunden\"
                    End Select
                    dokuPath &= If(dokuPath.EndsWith("\"), "", "\") & kundenNr & "\" & If(projekt.Reparatur, "Reparatur", "Projekt") & "\" & projekt.PrjNr & "\Bilder"
                    Dim _kopftext As String = String.Empty
                    ' Collects files with the configured image extensions under the project's
                    ' photo folder. An empty result ends the branch with a message.
                    Dim images As List(Of FileInfo) = ScanDirectories.StartScan(dokuPath, Settings._ImageExtensions)
                    If images.Count = 0 Then
                        MessageBox.Show("Dem Projekt: " & projekt.PrjNr & " wurden keine Bilder zugeordnet.", "Druckauswahl: Bilder-Dokumentation",
                                        MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If
                    ' Sorted by creation time, so the selection dialog lists photos in the order
                    ' they were taken or stored.
                    images.Sort(AddressOf SortByCreationTimeUTC)
                    ' The dialog is modal. After it closes, its grid's ItemsSource is read back to
                    ' find out which photos the user marked.
                    Dim ausw As New PhotoAuflistung(images, False) With {.Title = "Fotoauswahl..."}
                    ausw.ShowDialog()
                    Dim auswalHList As List(Of DataObjectPhotoAuflistung) = CType(ausw.radgrdFotoÜbersicht.ItemsSource, List(Of DataObjectPhotoAuflistung))
                    If IsNothing(auswalHList.Find(Function(fc) fc.IsSelected = True)) Then
                        MessageBox.Show("Sie haben keine Fotos für die Bilder-Dokumentation ausgewählt", "Bildauswahl", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If

                    Me.Cursor = System.Windows.Input.Cursors.Wait

                    ' The header text comes from one of three sources, chosen by radio button:
                    ' project RTF notes, dated plan notes, or no header.
                    Select Case True
                        Case (radBildDokuKopftextRTF.IsChecked = True)
                            _kopftext = ProjektData.GetDataRTFNotizenBildDoku(projekt.PrjNr, projekt.Reparatur)
                        Case (radBildDokuKopftextNotizen.IsChecked = True)
                            ' Plan info is requested for this project from the fixed start date
                            ' onward. Each row adds a date heading followed by its weather text
                            ' and/or notes.
                            Dim _ds As DataSet = ProjektData.GetDataProjektePlanZusatzInfo(#1/1/2000#, projekt.PrjNr)
                            If _ds.Tables(0).Rows.Count > 0 Then
                                For Each row As DataRow In _ds.Tables(0).Rows
                                    ' A missing Datum falls back to the same fixed date used for
                                    ' the query.
                                    Dim _datum As Date = If(DataAccess.CDate(row("Datum")), #1/1/2000#)
                                    ' Tracks whether the date heading still has to be written. A
                                    ' row with both weather and notes gets one heading, e.g.
                                    ' "Datum: 05.03.2024", then the weather line, then the notes
                                    ' and a blank line.
                                    Dim _datLeerzeichen As Boolean = True
                                    If Not IsDBNull(row("Wetter")) Then
                                        _datLeerzeichen = False
                                        _kopftext &= "Datum: " & _datum.ToString("dd.MM.yyyy") & vbCrLf & DataAccess.CStr(row("Wetter")) & vbCrLf
                                    End If
                                    If Not IsDBNull(row("Notizen")) AndAlso Not String.IsNullOrEmpty(DataAccess.CStr(row("Notizen"))) Then
                                        If _datLeerzeichen Then
                                            _kopftext &= "Datum: " & _datum.ToString("dd.MM.yyyy") & vbCrLf
                                        End If
                                        _kopftext &= DataAccess.CStr(row("Notizen")) & vbCrLf & vbCrLf
                                    End If
                                Next
                            End If
                        Case (radBildDokuKopftextOhne.IsChecked = True)
                        Case Else
                            ' do nothing
                    End Select

                    XML.WriteXMLFile_BildDoku(xmlFileName, auswalHList, _kopftext, projekt.PrjNr, projekt.Suchbegriff)

                    'starte WinReport
                    tempPath = "Modul=""" & _ReportFile.ReportModul & """" & " FirmenNr=" & AppSettings.FirmenNr.ToString() & " Modus=""P""" & " WinState=""M""" & " XML=""" & xmlFileName & """" & " ReportFile=""" & _ReportFile.ReportFilePath & """" & " BilderKomprimieren=" & If(chkBildDokuBilderKomprimieren.IsChecked = True, "1", "0")

                    Me.Cursor = Nothing

                Case sender Is btnPrintBautagebuchProjekt Or sender Is btnPrintBautagebuchTagesplanung
                    ' A BTBVariante of 0 means no variant is configured, and the diary cannot be
                    ' generated for planning entries without one.
                    If sender Is btnPrintBautagebuchTagesplanung AndAlso VM.Einstellungen.Firma.BTBVariante = 0 Then
                        MessageBox.Show("Bitte wählen Sie eine Bautagebuch-Variante aus.", "Bautagebuch drucken", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If

                    Dim selectedBautagebücher As List(Of DataObjectBautagebuchAuswahl)
                    ' Filter Objects by selected Bautagebücher
                    If sender Is btnPrintBautagebuchProjekt Then
                        ' The selected diaries come from the project overview or from the planning
                        ' list, depending on which button was clicked.
                        selectedBautagebücher = VM.BautagebücherÜbersicht.Where(Function(b) b.IsSelected).ToList()
                    ElseIf sender Is btnPrintBautagebuchTagesplanung Then
                        selectedBautagebücher = VM.BautagebücherTagesplanung.Where(Function(b) b.IsSelected).ToList
                    End If

                    If selectedBautagebücher.Count = 0 Then
                        MessageBox.Show("Es wurden keine Bautagebücher ausgewählt.", "Druckauswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Return
                    End If

                    ' Diaries from planning that do not exist yet are generated first with the
                    ' company's variant and display options. If any generation fails, the method
                    ' stops without printing.
                    If sender Is btnPrintBautagebuchTagesplanung Then
                        For Each buch In selectedBautagebücher.Where(Function(b) Not b.BautagebuchExistiert).ToList()
                            If Not Bautagebuch.BautagebuchErzeugen(buch, VM.Einstellungen.Firma.BTBVariante, VM.Einstellungen.Firma.BTBTätigkeitenAnzeigen, VM.Einstellungen.Firma.BTBProjektnotizenAnzeigen, VM.Einstellungen.Firma.BTBArbeitsnotizenAnzeigen, VM.Einstellungen.Firma.BTBArbeitsfortschritteAnzeigen) Then Return
                        Next
                    End If

                    ' Create PDF-Files with WinReport. (actual no way of XMLWriting, because query is too complicated)
                    Dim pdfFilename As String
                    ' The report file names of all selected diaries are joined with ";", e.g.
                    ' "a;b", for a single export run.
                    Dim pdfFilenames As String = String.Join(";", selectedBautagebücher.Select(Function(b) b.FileName))
                    pdfFilename = WinReportHelper.TempPath & "\Bautagebücher.pdf"
                    ' The old PDF is deleted first, so the wait loop below can only succeed once
                    ' the new PDF has been written.
                    If File.Exists(pdfFilename) Then
                        File.Delete(pdfFilename)
                    End If

                    ' Module "0001" in export mode merges the diary reports into the one PDF file.
                    tempPath = "Modul=""0001"" Modus=""E"" ReportFile=""" & pdfFilenames & """ PDF=""" & pdfFilename & """"
                    WinReportHelper.StartWinReport(tempPath, True)

                    ' Wait for winReport to finish
                    Dim counter As Integer = 0
                    ' Waits up to six times 500 ms, about three seconds. If the PDF has still not
                    ' appeared, the branch returns without a print preview.
                    Do Until File.Exists(pdfFilename)
                        Thread.Sleep(500)
                        counter += 1
                        If counter > 5 Then Exit Do
                    Loop

                    If Not File.Exists(pdfFilename) Then Return

                    If File.Exists(pdfFilename) Then
                        ' create XML-File
                        Dim bautagebuchXmlFile As String = WinReportHelper.TempPath & "\Bautagebücher.xml"
                        If File.Exists(bautagebuchXmlFile) Then
                            File.Delete(bautagebuchXmlFile)
                        End If

                        ' A second run with module "0002" shows the finished PDF through an XML
                        ' file that points to it, in a 1024 by 768 window.
                        XML.WriteXMLFile_BautagebuchPDFFile(bautagebuchXmlFile, pdfFilename)
                        tempPath = "Modul=""0002"" XML=""" & bautagebuchXmlFile & """ Modus=""P"" WinTitle=""" & """ WinHeight=""768"" WinWidth=""1024"""
                    Else
                        Return
                    End If

                    ' Collapses the planning diary expander after a print from that list.
                    If sender Is btnPrintBautagebuchTagesplanung Then
                        radexpDruckBautagebuchTagesplanung.IsExpanded = False
                    End If

                Case sender Is btnPrintDokumentationArbeitszeit
                    ' The month item's Tag holds a date, and only its year and month are passed as
                    ' filters.
                    Dim reportFilterDate As Date = CDate(CType(radcboMonatDokumentationArbeitszeit.SelectedItem, RadComboBoxItem).Tag)
                    Dim _selectedMitarbeiter As DataObjectMitarbeiter = Nothing
                    ' Employee number "0000" is treated like no selection, so MitarbNummern is
                    ' left out of the arguments.
                    If Not IsNothing(radcboMitarbeiterDokumentationArbeitszeit.SelectedItem) AndAlso CType(radcboMitarbeiterDokumentationArbeitszeit.SelectedItem, DataObjectMitarbeiter).Nummer <> "0000" Then
                        _selectedMitarbeiter = CType(radcboMitarbeiterDokumentationArbeitszeit.SelectedItem, DataObjectMitarbeiter)
                    End If

                    ' The builder splits the application's connection string so that server, user
                    ' and password can be passed as separate arguments. This report reads its data
                    ' itself instead of from an XML file.
                    Dim connectionStringBuilder As New SqlClient.SqlConnectionStringBuilder(AppSettings.ConnectionString_SQLClient)
                    tempPath = "Modul=""" & _ReportFile.ReportModul & """" & " Modus=""P"" WinTitle=""Dokumentation Arbeitszeit"""
                    tempPath &= " Jahr=" & reportFilterDate.Year.ToString() & " Monat=" & reportFilterDate.Month.ToString()
                    If Not IsNothing(_selectedMitarbeiter) Then
                        tempPath &= " MitarbNummern=""" & _selectedMitarbeiter.Nummer & """"
                    End If
                    tempPath &= " FirmenNr=" & AppSettings.FirmenNr.ToString()
                    tempPath &= " SQLServer=""" & connectionStringBuilder.DataSource & """ SQLUser=""" & connectionStringBuilder.UserID & """ SQLPasswort=""" & connectionStringBuilder.Password & """"
                    tempPath &= " ReportFile=""" & _ReportFile.ReportFilePath & """"

                Case sender Is btnPrintZollListe
                    ' Built the same way as the working-time report: month filter, optional
                    ' employee filter with "0000" meaning none, and database access details on the
                    ' command line.
                    Dim reportFilterDate As Date = CDate(CType(radcboMonatZollListe.SelectedItem, RadComboBoxItem).Tag)
                    Dim _selectedMitarbeiter As DataObjectMitarbeiter = Nothing
                    If Not IsNothing(radcboMitarbeiterZollListe.SelectedItem) AndAlso CType(radcboMitarbeiterZollListe.SelectedItem, DataObjectMitarbeiter).Nummer <> "0000" Then
                        _selectedMitarbeiter = CType(radcboMitarbeiterZollListe.SelectedItem, DataObjectMitarbeiter)
                    End If

                    Dim connectionStringBuilder As New SqlClient.SqlConnectionStringBuilder(AppSettings.ConnectionString_SQLClient)
                    tempPath = "Modul=""" & _ReportFile.ReportModul & """" & " Modus=""P"" WinTitle=""Zollliste"""
                    tempPath &= " Jahr=" & reportFilterDate.Year.ToString() & " Monat=" & reportFilterDate.Month.ToString()
                    If Not IsNothing(_selectedMitarbeiter) Then
                        tempPath &= " MitarbNummern=""" & _selectedMitarbeiter.Nummer & """"
                    End If
                    tempPath &= " FirmenNr=" & AppSettings.FirmenNr.ToString()
                    tempPath &= " SQLServer=""" & connectionStringBuilder.DataSource & """ SQLUser=""" & connectionStringBuilder.UserID & """ SQLPasswort=""" & connectionStringBuilder.Password & """"
                    tempPath &= " ReportFile=""" & _ReportFile.ReportFilePath & """"

                Case sender Is btnPrintProjektStundenNachweis
                    ' Check, if date-range is broken.
                    Dim datumVon As Date? = raddtpProjektStundenNachweisDatumVon.SelectedDate
                    Dim datumBis As Date? = raddtpProjektStundenNachweisDatumBis.SelectedDate

                    ' Only rejected when both dates are set and the start lies after the end. An
                    ' open start or end is passed on as it is.
                    If datumVon.HasValue And datumBis.HasValue AndAlso datumVon.Value > datumBis.Value Then
                        MessageBox.Show("Bitte überprüfen Sie Ihre Zeitraum-Angaben.", "prüfe Zeitraum...", MessageBoxButton.OK,
                                        MessageBoxImage.Information)
                        Me.raddtpProjektStundenNachweisDatumVon.Focus()
                        Return
                    End If

                    ' Extended mode lets the user pick several projects. An empty result ends the
                    ' click without a message.
                    Dim projekte = GetProjekte(System.Windows.Controls.SelectionMode.Extended)
                    If projekte.Count = 0 Then Return

                    ' create XML-File
                    xmlFileName = WinreportTempPath & "\" & Date.Now.ToString("yyMMddHHmmss") & ".xml"
                    XML.WriteXMLFile_ProjektStundenNachweis(xmlFileName, projekte, datumVon, datumBis)

                    ' start WinReport
                    tempPath = "Modul=""" & _ReportFile.ReportModul & """" & " FirmenNr=" & AppSettings.FirmenNr.ToString() & " Modus=""P""" & " WinTitle=""Projekt-Stundennachweis""" & " XML=""" & xmlFileName & """" & " ReportFile=""" & _ReportFile.ReportFilePath & """"
            End Select

            ' Shared launch for every branch that did not return early. The yearly staff overview
            ' starts its own runs and returns before reaching this line.
            WinReportHelper.StartWinReport(tempPath, False)

        Catch ex As Exception
            ' Resets a wait cursor that a branch may have set before failing, then shows the
            ' exception to the user.
            Me.Cursor = Nothing
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
