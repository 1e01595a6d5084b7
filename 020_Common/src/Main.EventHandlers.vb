' Event handlers and helper properties of the main archive window. Start-up runs in two stages:
' Loaded reads the command line, settings, logging, context menus, the upgrade check and the
' database check, and ContentRendered then checks the license, initialises the controls and runs
' the start action. Closing and Closed handle shutdown, and for the first program instance Closing
' only hides the window. The remaining handlers serve the folder tree context menu, search,
' address map, key date, and the tile views of the history area. They share state through
' AppSettings (active area, active member, ArchivMembers, company settings) and through the user
' control fields that ActiveUserCtrl chooses between.
Imports CommonWinArchiv
Imports CommonWinArchiv.Classes
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Telerik.Windows
Imports Telerik.Windows.Controls

Partial Public Class Main
    Inherits System.Windows.Window

    Public Event EventTätigkeitKategorieTatEdit As EventHandler

    ' <summary>
    ' Task_ID More than one instance of a Process which Executable Names are same 
    ' </summary>
    ' <remarks>
    ' Diese Value bitte nicht bei zwei weiteren Applicationen verwenden, da Singleton-Mutex entwickelt wurde.
    ' </remarks>

    Private ReadOnly Property ActiveUserCtrl As System.Windows.Controls.UserControl
        Get
            ' Maps the active detail area to the user control that shows it. Several areas share
            ' _DokumentUserCtrl, and any area not listed yields Nothing, so callers must handle a
            ' missing control.
            Select Case AppSettings.ActitveBereich
                Case GlobalSettings.BereichDetail.PrjRepÜbersicht
                    Return _DokumentUserCtrl
                Case GlobalSettings.BereichDetail.PrjRepDokumente
                    Return _DokumentUserCtrl
                Case GlobalSettings.BereichDetail.Notizen
                    Return _DokumentUserCtrl
                Case GlobalSettings.BereichDetail.TelefonNotizen
                    Return _TelefonatUserCtrl
                Case GlobalSettings.BereichDetail.SprachNotizen
                    Return _SprachnotizenUserCtrl
                Case GlobalSettings.BereichDetail.OP
                    ' In the OP area, a member whose DokuTyp equals the element at index 3 of
                    ' GlobalSettings.OPOrdner is shown in the document control. Without an active
                    ' member, or with any other type, the OP control is used.
                    If Not IsNothing(AppSettings.ActiveMember) AndAlso AppSettings.ActiveMember.DokuTyp = GlobalSettings.OPOrdner(3) Then
                        Return _DokumentUserCtrl
                    Else
                        Return _OPUserCtrl
                    End If
                Case GlobalSettings.BereichDetail.Bilder
                    Return _PhotoViewer
                Case GlobalSettings.BereichDetail.Mails
                    Return _MailUserCtrl
                Case GlobalSettings.BereichDetail.Briefe
                    Return _BriefeUserCtrl
                Case GlobalSettings.BereichDetail.Besuche
                    Return _BesuchUserCtrl
                Case GlobalSettings.BereichDetail.CAD
                    Return _DokumentUserCtrl
                Case GlobalSettings.BereichDetail.Verlauf
                    Return _VerlaufUserCtrl
                Case GlobalSettings.BereichDetail.Bautagebücher
                    Return _DokumentUserCtrl
                Case GlobalSettings.BereichDetail.KategorienDokument
                    Return _KategorieDokUserCtrl
                Case GlobalSettings.BereichDetail.KategorienTaetigkeit
                    Return _KategorieTatUserCtrl
                Case GlobalSettings.BereichDetail.DokuApp
                    Return _DokumentUserCtrl
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property

    ' <summary>
    ' Indicates Whether It is the First Process which Name is example.exe
    ' </summary>
    ' <remarks>Wird eine WinArchiv instanze erkannt wird die neue App nocht gestartet</remarks>
    ' <value>
    ' True - Es ist keine Process der App vorhanden.
    ' False - Es gibt eine aktive Process  
    ' </value>
    Public ReadOnly Property IsFirstProgramInstance As Boolean
        Get
            Dim createdNew As Boolean

            ' The result is cached in the nullable backing field, so the mutex is created on the
            ' first read only and later reads return the stored value.
            If _IsFirstProgramInstance Is Nothing Then
                ' The Static local keeps the named mutex referenced for the lifetime of this
                ' window, so the name stays held. createdNew is True only when no other process
                ' already owned a mutex named Task_ID_Unique.
                Static mute As New Mutex(True, Task_ID_Unique, createdNew)
                _IsFirstProgramInstance = createdNew
            End If

            Return _IsFirstProgramInstance.Value
        End Get
    End Property

    Private Sub Evt_btnOrdner_Click(sender As Object, e As RoutedEventArgs) Handles btnOrdnerNeu.Click, btnOrdnerCancel.Click
        ' Both the create and the cancel button of the folder popup run this handler. Only the
        ' create button creates a folder, but both close the popup.
        If sender Is btnOrdnerNeu Then
            CreateNewFolder(txtOrdnerNeuName.Text)
        End If

        radconTreeView.IsOpen = False
    End Sub

#Region "Contextmenue TreeView"

    Private Sub Evt_chkNurAnrufeNotizAnzeigen_Click(sender As Object, e As RoutedEventArgs) Handles chkNurAnrufeNotizAnzeigen.Click
        Try
            ' Nullable.Equals maps an indeterminate (Nothing) check state to False, so only an
            ' explicit tick enables the filter.
            AppSettings.EinstellungenFirma.NurAnrufeMitNotizAnzeigen = Nullable.Equals(chkNurAnrufeNotizAnzeigen.IsChecked, True)

            Dim msg As String = ""
            ' Only the property named in the list is written. Errors come back through msg rather
            ' than as an exception, so they are shown here and the handler carries on.
            WinArchivData.ProjektData.UpdateXArchivEinstellungen(AppSettings.EinstellungenFirma, msg,
                                                                 New List(Of String) From {"NurAnrufeMitNotizAnzeigen"})
            If Not String.IsNullOrEmpty(msg) Then
                Dim Title = "Fehler beim Speichern des Stichtags."

                CdMsgBox.ShowMsg(Title, "Fehlermeldung", Title & vbNewLine & vbNewLine & msg,
                                 "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            End If

            ' The phone notes of the active member are reloaded so that the new filter applies at
            ' once. This happens even when saving reported an error.
            SetTelefonNotizenSource(AppSettings.ActiveMember)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Import von Mail's direkt zu einem jeweiligen Detailbereich (via SplashScreen)"
    Private Sub Evt_MailAutoImport_MailImportCompleted(ByVal pResult As CommonWinArchiv.Classes.MailImportResult)
        Try
            ' After a mail import, the object count of the tree node for the active member is
            ' recounted from the file system.
            Dim tvItem As RadTreeViewItem = GetTreeViewItemFromArchivMember(AppSettings.ActiveMember)

            RefreshAnzahlObjekteFromFileSystem(tvItem)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Events"

    Private Sub Evt_Main_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        Try
            ' Closes the JET database connections on final close, provided DataAccess was ever
            ' set.
            If Not IsNothing(AppSettings.DataAccess) Then
                AppSettings.DataAccess.DisposeAllJETDBConnections()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_Main_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            ' The window is minimized and removed from the taskbar before deciding whether to
            ' close. When the close is cancelled below, the window therefore keeps running in the
            ' background without a taskbar entry.
            WindowState = WindowState.Minimized

            Me.ShowInTaskbar = False

            If Not IsNothing(_BriefeUserCtrl) Then
                ' Clearing the viewer documents means neither control still shows a file while the
                ' window goes away or stays hidden.
                _BriefeUserCtrl.ucDocuViewer.Document = String.Empty
            End If

            If Not IsNothing(_DokumentUserCtrl) Then
                _DokumentUserCtrl.ucDocuViewer.Document = String.Empty
            End If

            ' The first instance is only really closed when _WinArchivBeenden is set. Otherwise
            ' the close is cancelled. Any later instance closes normally, because
            ' IsFirstProgramInstance is False there.
            If IsFirstProgramInstance And _WinArchivBeenden = False Then
                e.Cancel = True
                Return
            Else
                If _WinArchivBeenden Then
                    ' When exiting and more than one process with this process name is running,
                    ' the FensterSchliessen tool is started hidden with ProcessName=WinArchiv
                    ' Force=1. A start failure is reported through ErrMsg, and the window still
                    ' closes.
                    If Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName).Count > 1 Then
                        Dim ErrMsg As String = ""
                        Dim fileName As String = AppSettings.VelvelorPfadClient & "\Tools\FensterSchliessen.exe"
                        Dim args As String = "ProcessName=WinArchiv Force=1"

                        ProcessHelper.StartProcess(fileName, args, False, Nothing, ErrMsg,
                                                   ProcessWindowStyle.Hidden, 0, False)

                        If Not String.IsNullOrEmpty(ErrMsg) Then
                            CdMsgBox.ShowMsg("Das Tool FensterSchliessen konnte nicht gestartet werden.",
                                             "WinArchiv - Fehlermeldung", ErrMsg, "Details:", MessageBoxButton.OK,
                                             MessageBoxImage.Error, MessageBoxResult.None)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_Main_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        ' LicenseOK separates failures before the license was accepted, which end the application,
        ' from later failures, which only show the error.
        Dim LicenseOK As Boolean = False

        Try
            Dim WinLicense As LIC_Check_Interfaces.ILizenzierung = Nothing

            ' LizenzPruefung fills WinLicense by reference. When it returns False, the application
            ' shuts down before any control is initialised.
            If Not Common.VB.Classes.Lizenzierung.LizenzPruefung(Me, AppSettings.WinLizenzierungPfad,
                                                                 AppSettings.VelvelorPfadServer & "\Daten",
                                                                 AppSettings.DataAccess.Server,
                                                                 AppSettings.DataAccess.Password,
                                                                 AppSettings.DataAccess.User,
                                                                 400, WinLicense) Then
                System.Windows.Application.Current.Shutdown()
                Return
            End If

            ' Reading the licenses reports failures through LastError instead of throwing, so an
            ' error text also ends the application.
            WinLicense.LizenzenEinlesen()

            If Not String.IsNullOrEmpty(WinLicense.LastError) Then
                Dim Title = "Fehler beim Einlesen der Lizenz-Informationen"

                CdMsgBox.ShowMsg(Title, "Fehlermeldung", Title & vbNewLine & vbNewLine & WinLicense.LastError,
                                 "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)

                Application.Current.Shutdown()
                Return
            End If

            AppSettings.Lizenzierung = WinLicense
            LicenseOK = True

            ' The initial height of the address row is stored before the map button can enlarge
            ' the row to 500.
            _intDisplayHeight = CInt(rowAdresse.Height.Value)

            InitControls()

            ' Deletes WinArchiv.exe and its config from the WinArchiv folder next to the server
            ' path. FileHelper.DeleteFile handles the call.
            FileHelper.DeleteFile(AppSettings.VelvelorPfadServer & "\..\WinArchiv\WinArchiv.exe")
            FileHelper.DeleteFile(AppSettings.VelvelorPfadServer & "\..\WinArchiv\WinArchiv.exe.config")

            ' StartAktionAusfuehren returns an integer. For MailAutoImport it becomes the process
            ' exit code and the window closes right after the import, while for MailOrdnerAuswahl
            ' the window stays open.
            Dim i = StartAktionAusfuehren()

            Select Case AppSettings.StartAktion
                Case AppSettings.Aktionen.MailAutoImport
                    Application.Current.Shutdown(i)
                Case AppSettings.Aktionen.MailOrdnerAuswahl
                    'bereits ausgeführt
            End Select

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

            ' An exception after the license was accepted leaves the application running. Before
            ' that point it shuts the application down.
            If LicenseOK = False Then
                Application.Current.Shutdown()
            End If
        End Try
    End Sub

    Private Sub Evt_Main_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Each step is a precondition for the next. If the command line or the settings cannot
            ' be read, the application ends before logging is set up.
            If Not GetCommandLineArgs(System.Environment.GetCommandLineArgs) Then
                Application.Current.Shutdown()
                Return
            End If

            If Not GetAppSettings() Then
                Application.Current.Shutdown()
                Return
            End If

            ' Logging is initialised only after the settings loaded successfully, so the first log
            ' entry comes after that point.
            InitLogging()
            Logging.Logger.WriteEntry("> Evt_Main_Loaded", TraceEventType.Verbose, "")

            SetContextMenuStrip()

            CheckUpgrade()

            ' If any expected table is missing, the user is told which ones, and the application
            ' ends before UpdateDB. UpdateDB therefore runs only on a database that has all
            ' checked tables.
            Dim FehlendeTabellen As List(Of String) = WinArchivData.DBCheck.CheckDBTables()

            If FehlendeTabellen.Count > 0 Then
                MessageBox.Show("Folgende Tabellen wurden nicht in der Datenbank gefunden: " & vbNewLine &
                                String.Join(", ", FehlendeTabellen) & vbNewLine & vbNewLine &
                                "Bitte starten Sie VelveLor einmal neu, um diesen Fehler zu beheben." & vbNewLine &
                                "Falls der Fehler beim Start von WinArchiv weiterhin auftritt, führen Sie bitte zusätzlich den Punkt 'Datenbanken-Struktur prüfen' in der VelveLor-Konfiguration aus.",
                                "WinArchiv - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                Application.Current.Shutdown()
                Return
            End If

            WinArchivData.DBCheck.UpdateDB()
        Catch ex As Exception
            ' An exception here is only shown, and the application is not shut down.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Suche, Adress-Map"

    Private Sub Evt_radbtnMap_Click(sender As Object, e As RoutedEventArgs) Handles radbtnMap.Click
        Try
            Dim Ort As String = String.Empty

            ' The search text is built from the customer data only when the place text box is not
            ' blank. For example, PLZ1 12345, Ort Musterstadt and Straße Hauptstr. 1 give "12345
            ' Musterstadt Hauptstr. 1". With a blank box the map searches an empty string.
            If Not String.IsNullOrEmpty(txbOrt.Text.Trim) Then
                If Not String.IsNullOrEmpty(AppSettings.Kunde.PLZ1) Then Ort = AppSettings.Kunde.PLZ1 & Space(1)
                Ort = Ort & AppSettings.Kunde.Ort
                If Not String.IsNullOrEmpty(AppSettings.Kunde.Straße) Then Ort = Ort & Space(1) & AppSettings.Kunde.Straße
            End If

            With GeoMapKunde
                ' The map is zoomed in to level 19 before the search runs.
                .ZoomLevel = 19
                .Search = Ort
                .SearchHandler()
            End With

            ' The address row is enlarged to 500 so the map becomes visible. _intDisplayHeight
            ' holds the height set in ContentRendered.
            rowAdresse.Height = New GridLength(500)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radbtnSearch_Click(sender As Object, e As RoutedEventArgs) Handles radbtnSearch.Click
        Try
            Dim SuchDialog As New BereichSuche

            'Suchbereich selektieren
            Select Case AppSettings.KundeLieferantInteressent
                Case "K"
                    SuchDialog.BereichMaster = GlobalSettings.BereichMaster.Kunde
                Case "I"
                    SuchDialog.BereichMaster = GlobalSettings.BereichMaster.Interessent
                Case "L"
                    SuchDialog.BereichMaster = GlobalSettings.BereichMaster.Lieferant
                Case "A"
                    SuchDialog.BereichMaster = GlobalSettings.BereichMaster.Architekt
                Case "S"
                    SuchDialog.BereichMaster = GlobalSettings.BereichMaster.Sonstige
            End Select

            SuchDialog.ShowDialog()
            ' Header and detail data are reloaded only when the dialog was confirmed.
            If SuchDialog.Cancel = False Then
                SetHeaderData()
                SetData("")
            End If
            SuchDialog = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


#End Region

#Region "TreeView"

    Private Sub Evt_raddtpStichtag_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Try
            ' SelectedDate is nullable, and a cleared picker stores Nothing as the key date. The
            ' handler has no Handles clause, so it runs only where it is attached to the picker
            ' explicitly.
            AppSettings.EinstellungenFirma.Stichtag = CType(raddtpStichtag, RadDateTimePicker).SelectedDate

            Dim msg As String = ""
            ' Only the Stichtag property is written. Errors are returned in msg and shown without
            ' ending the handler.
            WinArchivData.ProjektData.UpdateXArchivEinstellungen(AppSettings.EinstellungenFirma, msg,
                                                                 New List(Of String) From {"Stichtag"})
            If Not String.IsNullOrEmpty(msg) Then
                Dim Title = "Fehler beim Speichern des Stichtags."

                CdMsgBox.ShowMsg(Title, "Fehlermeldung", Title & vbNewLine & vbNewLine & msg,
                                 "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Contextmenu für TreeView"

    Private Sub Evt_radmnuOrdnerExplorer_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuOrdnerExplorer.Click
        Dim tvItem As RadTreeViewItem = Nothing

        ' The selected folder node depends on the active area. For every other area tvItem stays
        ' Nothing and the menu item does nothing.
        Select Case AppSettings.ActitveBereich
            Case GlobalSettings.BereichDetail.Notizen
                tvItem = GetSelectedTreeViewItem(radtreitmNotizen)
            Case GlobalSettings.BereichDetail.Bilder
                tvItem = GetSelectedTreeViewItem(radtreitmBilder)
            Case GlobalSettings.BereichDetail.Briefe
                tvItem = GetSelectedTreeViewItem(radtreitmBriefe)
            Case GlobalSettings.BereichDetail.Mails
                tvItem = GetSelectedTreeViewItem(radtreitmMail)
            Case GlobalSettings.BereichDetail.KategorienDokument
                tvItem = _KategorieSelectedTreeViewItem
        End Select

        If Not IsNothing(tvItem) Then
            ' The tree item Tag holds the GUID of an archive member, and the path is resolved
            ' through AppSettings.ArchivMembers.
            Dim lng As String = CStr(tvItem.Tag)

            If Not String.IsNullOrEmpty(lng) Then
                Dim t = (From ms In AppSettings.ArchivMembers Where ms.GUID = lng).FirstOrDefault

                If Not IsNothing(t) Then
                    ' The path is quoted so that folders with spaces reach explorer as a single
                    ' argument.
                    Process.Start("explorer", Chr(34) & t.FullPath & Chr(34))
                End If
            End If
        End If
    End Sub

    Private Sub Evt_radmnuOrdnerLöschen_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuOrdnerLöschen.Click
        Dim tvItem As RadTreeViewItem = Nothing

        Try
            ' The same area lookup as the explorer command, but this one also covers voice notes.
            Select Case AppSettings.ActitveBereich
                Case GlobalSettings.BereichDetail.Notizen
                    tvItem = GetSelectedTreeViewItem(radtreitmNotizen)
                Case GlobalSettings.BereichDetail.Bilder
                    tvItem = GetSelectedTreeViewItem(radtreitmBilder)
                Case GlobalSettings.BereichDetail.Briefe
                    tvItem = GetSelectedTreeViewItem(radtreitmBriefe)
                Case GlobalSettings.BereichDetail.Mails
                    tvItem = GetSelectedTreeViewItem(radtreitmMail)
                Case GlobalSettings.BereichDetail.SprachNotizen
                    tvItem = GetSelectedTreeViewItem(radtreitmSprachnotizen)
                Case GlobalSettings.BereichDetail.KategorienDokument
                    tvItem = _KategorieSelectedTreeViewItem
            End Select

            If Not IsNothing(tvItem) Then
                Dim lng As String = CStr(tvItem.Tag)

                If Not String.IsNullOrEmpty(lng) Then
                    Dim archMember = (From ms In AppSettings.ArchivMembers Where ms.GUID = lng).FirstOrDefault


                    If Not IsNothing(archMember) Then
                        Dim arrFilesInFolder As System.IO.FileInfo()

                        Dim dirInfo As System.IO.DirectoryInfo = New DirectoryInfo(archMember.FullPath)

                        ' Only the files directly in the folder are counted. No files adds no
                        ' extra line, one file uses the singular text, and for example three files
                        ' add "In dem Ordner befinden sich 3 Dokumente.".
                        arrFilesInFolder = dirInfo.GetFiles()

                        Dim err = MessageBox.Show("Ordner: " & archMember.FullPath & " löschen?" &
                                                  If(arrFilesInFolder.Count = 0,
                                                     "",
                                                     If(arrFilesInFolder.Count = 1,
                                                        vbNewLine & "In dem Ordner befindet sich ein Dokument.",
                                                        If(arrFilesInFolder.Count > 1,
                                                           vbNewLine & "In dem Ordner befinden sich " &
                                                           arrFilesInFolder.Count.ToString & " Dokumente.", ""))), "Ordner löschen...",
                                                  MessageBoxButton.YesNo, MessageBoxImage.Question)

                        If err = MessageBoxResult.Yes Then
                            ' Deletion goes ahead only when the node's parent is itself a tree
                            ' item, because that parent must be updated afterwards. Any other node
                            ' is left untouched.
                            Dim pt = TryCast(tvItem.Parent, RadTreeViewItem)

                            If Not IsNothing(pt) Then
                                Dim ErrorOccured As Boolean = False
                                ' Each file first has its read-only flag cleared. A failure on one
                                ' file does not stop the loop, and ErrorOccured makes sure the
                                ' warning appears only once.
                                For Each file As System.IO.FileInfo In dirInfo.GetFiles
                                    Try
                                        Dim BildName As String = file.FullName

                                        Common.VB.Classes.FileHelper.SetFileAttributeReadOnly(BildName, False)
                                        System.IO.File.Delete(BildName)
                                    Catch ex As Exception
                                        If ErrorOccured = False Then
                                            MessageBox.Show(
                                                "Es konnten nicht alle Dateine im Ordner: " & dirInfo.FullName &
                                                " gelöscht werden. " & vbNewLine &
                                                "Möglicherweise ist eine oder mehrere Dateien schreibgeschützt.",
                                                "Ordner löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
                                            ErrorOccured = True
                                        End If
                                    End Try
                                Next
                                Try
                                    ' Directory.Delete without the recursive flag fails while
                                    ' files or subfolders remain. The node is removed and the
                                    ' parent's count refreshed only after the folder itself is
                                    ' gone.
                                    Directory.Delete(archMember.FullPath)
                                    pt.Items.Remove(tvItem)
                                    RefreshAnzahlObjekteFromFileSystem(pt)

                                Catch ex As Exception
                                    MessageBox.Show(
                                        "Der Ordner konnte nicht vollständig gelöscht werden." & vbNewLine &
                                        "Löschen Sie ggf. erst weitere Unterordner.",
                                        "Ordner löschen...", MessageBoxButton.OK, MessageBoxImage.Information)

                                End Try
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_radTileViewItemDokument_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Try
            Me.Cursor = Cursors.Wait

            Dim tvItem = TryCast(sender, RadTileViewItem)

            ' Returning here still runs the Finally block, which resets the cursor.
            If IsNothing(tvItem) Then Return

            Dim path As String = CStr(tvItem.Tag)

            If Not String.IsNullOrEmpty(path) Then
                ' A List&Label file is opened through its PDF twin by replacing the last two
                ' characters, so C:\x\a.ll becomes C:\x\a.PDF. Unlike a single click, a double
                ' click does not convert: if the PDF is missing, the user is told the document is
                ' not available.
                If path.ToUpper.EndsWith(".LL") Then        'List&Label-Dokument -> in PDF-Format anzeigen
                    path = path.Substring(0, path.Length - 2) & "PDF"
                End If
            End If

            If Not File.Exists(path) Then
                MessageBox.Show("Dokument liegt nicht vor.", "Prüfe Datei...", MessageBoxButton.OK,
                                MessageBoxImage.Information)
            Else
                ' The quoted path is passed to explorer, which opens the file with its associated
                ' program.
                Process.Start("explorer", Chr(34) & path & Chr(34))
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Cursors.Arrow

            ' The info panel is hidden in every case, including the early return.
            InfoPanel(String.Empty, False)
        End Try
    End Sub
#End Region

#Region "DetailBereich - Verlauf"

    Private Sub Evt_radTileViewItemDokument_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        Try
            Me.Cursor = Cursors.Wait

            Dim tvItem = TryCast(sender, RadTileViewItem)

            If IsNothing(tvItem) Then Return

            Dim path As String = CStr(tvItem.Tag)

            If Not String.IsNullOrEmpty(path) Then
                ' For a List&Label file, the PDF beside it is used for display. It is created only
                ' when it is missing and the .LL file exists.
                If path.ToUpper.EndsWith(".LL") Then        'List&Label-Dokument -> in PDF-Format anzeigen
                    Dim PDFDoc As String = path.Substring(0, path.Length - 2) & "PDF"

                    If File.Exists(PDFDoc) = False And File.Exists(path) = True Then
                        InfoPanel("konvertiere List&Label-Datei in PDF-Datei...", True)

                        ' WinReport exports the report to the PDF path. Whether that worked is
                        ' judged only by checking afterwards that the PDF exists.
                        Reporting.WinReportHelper.StartWinReport("Modul=0003 Modus=E ReportFile=" & Chr(34) & path &
                                                                 Chr(34) & " ExportFile=" & Chr(34) & PDFDoc &
                                                                 Chr(34) & " ExportFileFormat=pdf", True)

                        InfoPanel(String.Empty, False)

                        If File.Exists(PDFDoc) = False Then
                            MessageBox.Show("Temporärdatei: " & PDFDoc & " konnte nicht erstellt werden.",
                                        "Konvertierung in PDF-Format...", MessageBoxButton.OK, MessageBoxImage.Information)
                            ' If the conversion produced no PDF, the message is shown and the
                            ' Finally block still restores the cursor and panel.
                            Return
                        End If
                    End If

                    ' If both the .LL file and the PDF are missing, the path now points to the
                    ' absent PDF and ends in the "not available" message below.
                    path = PDFDoc
                End If
            End If

            If Not File.Exists(path) Then
                MessageBox.Show("Dokument liegt nicht vor.", "Prüfe Datei...", MessageBoxButton.OK,
                                MessageBoxImage.Information)
            Else
                _DokumentUserCtrl.Visibility = Windows.Visibility.Visible
                ' The file is shown in the embedded document viewer rather than in an external
                ' program.
                _DokumentUserCtrl.ucDocuViewer.Document = path
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Cursors.Arrow
            InfoPanel(String.Empty, False)
        End Try
    End Sub

    Private Sub Evt_radTileViewItemTätigkeit_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Try
            Dim tvItem = TryCast(sender, RadTileViewItem)

            If Not IsNothing(tvItem) Then
                ' Despite the variable name, the Tag is matched against member GUIDs, not paths.
                Dim pfad As String = CStr(tvItem.Tag)

                Dim t = (From ms In AppSettings.ArchivMembers Where ms.GUID = pfad).FirstOrDefault

                ' If no member matches, t is Nothing and is passed on as it is. The toolbar is
                ' switched to the project report documents area afterwards.
                ActionPrjRepDokumente(t, Nothing)
                SetToolbar(GlobalSettings.BereichDetail.PrjRepDokumente)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
