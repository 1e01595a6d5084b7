' Startup helpers for the main window: GetCommandLineArgs writes positional arguments into
' AppSettings, GetAppSettings checks the server path, reads the database connection from
' calsavex.ini and loads company settings, and InitControls then sets up the window from that
' state. InitControls reads the customer, project, area and start action set by GetCommandLineArgs
' and the Stichtag loaded by GetAppSettings, so both must succeed first. GetAppSettings writes
' into AppSettings.DataAccess, which GetCommandLineArgs creates when it is Nothing. The tree
' helpers walk generated RadTreeViewItem containers to find selected items, the item for an
' archive member, or the count shown in an item's text.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.Threading.Tasks
Imports Telerik.Windows.Controls
Imports WinArchivData
Imports CommonWinArchiv.Classes
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports System.IO
Imports Telerik.Windows.Controls.GridView

Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' Loads print lists on a background task and returns at once; the continuation runs on the
    ''' synchronization context captured here, so AppSettings and message boxes are touched on the
    ''' UI thread, which means this must be called from the UI thread.
    ''' </summary>
    Private Sub DruckListenEinlesen()
        Try

            Task.Factory.StartNew(Function() Common.VB.Classes.Reporting.WinReportHelper.DruckListenLaden(AppSettings.FirmenNr, "")).ContinueWith(
                Sub(t)
                    Try
                        ' A faulted task exposes an AggregateException; a Nothing result leaves
                        ' the current ReportFiles untouched.
                        If t.IsFaulted Then
                            Common.VB.Dialogs.CdMsgBox.ShowErr(t.Exception, "", MessageBoxButton.OK)
                        ElseIf Not IsNothing(t.Result) Then
                            AppSettings.DruckListen.ReportFiles = t.Result
                            ' Selections are restored from the user settings under the key
                            ' "DruckParameter" only after the new report file list has been
                            ' assigned.
                            AppSettings.DruckListen.LoadSelectedReportFiles(AppSettings.UserSettings, "DruckParameter")
                        End If
                    Catch ex As Exception
                        Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
                    End Try
                End Sub, TaskScheduler.FromCurrentSynchronizationContext)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Builds a depth-first pre-order list of descendants, not including the start item: for A with
    ''' children B (child C) and D, it returns B, C, D. ContainerFromIndex returns Nothing for items
    ''' whose containers have not been generated, such as children of a never-expanded node, so
    ''' those items and their subtrees are skipped.
    ''' </summary>
    Private Function GetAllTreeViewItems(ByVal itemsControl As RadTreeViewItem) As List(Of RadTreeViewItem)
        Dim lstTreeViewItems As New List(Of RadTreeViewItem)

        For i As Integer = 0 To itemsControl.Items.Count - 1
            Dim childTreeViewItem = TryCast(itemsControl.ItemContainerGenerator.ContainerFromIndex(i), RadTreeViewItem)
            If childTreeViewItem IsNot Nothing Then
                lstTreeViewItems.Add(childTreeViewItem)

                Dim lstChildTreeViewItems = GetAllTreeViewItems(childTreeViewItem)
                For Each itm In lstChildTreeViewItems
                    lstTreeViewItems.Add(itm)
                Next
            End If
        Next

        Return lstTreeViewItems
    End Function

    ''*	GetAppSettings()
    ''- Einlesen Konfigurationsdaten
    ''- ermitteln Dateipfade
    Private Function GetAppSettings() As Boolean
        Try
            Dim sMsg As String = ""
            ' sDetails is also the error output of GetXArchivEinstellungen; it is still empty when
            ' that call is reached, because every branch that fills it exits first.
            Dim sDetails As String = ""

            '' finde den Pfad zur Datei mit Konfigurationen (aus der Registry)
            If String.IsNullOrEmpty(AppSettings.VelvelorPfadServer) Then
                sMsg = "Fehler beim Überprüfen der Dateipfade."
                sDetails = "ungültiger Eintrag in der Registrierung." & vbNewLine &
                           "Schlüssel: Software\Codex\Pfade, Zeichenkette: VelveLor." & vbNewLine &
                           "Bitte melden Sie dies dem Fabrikam-Support."
                Common.VB.Dialogs.CdMsgBox.ShowMsg(sMsg, "Fehlermeldung", sMsg & vbNewLine & vbNewLine & sDetails, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                ' Each failed check shows a message and returns False at once, so later steps
                ' never run on a bad path.
                GetAppSettings = False
                Exit Function
            End If

            '' lies Daten aus der Datei: calsavex.ini
            If File.Exists(AppSettings.VelvelorPfadServer & "\calsavex.ini") = False Then
                sMsg = "Fehler beim Überprüfen der Dateipfade."
                sDetails = "Datei: calsavex.ini im Ordner: " & AppSettings.VelvelorPfadServer & " nicht gefunden. " & vbNewLine &
                           "Möglicherweise ist der Eintrag in der Registrierung (Schlüssel: Software\Codex\Pfade, Zeichenkette: VelveLor) ungültig." & vbNewLine &
                           "Bitte melden Sie dies dem Fabrikam-Support."
                Common.VB.Dialogs.CdMsgBox.ShowMsg(sMsg, "Fehlermeldung", sMsg & vbNewLine & vbNewLine & sDetails, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                GetAppSettings = False
                Exit Function
            Else
                ' All values come from section "Version" with "" as default. An empty SQLServer
                ' entry selects Access with the database in <server path>\Daten; any non-empty
                ' entry selects SQL Server.
                With AppSettings.DataAccess
                    .DatabasePath = AppSettings.VelvelorPfadServer & "\Daten"
                    .Server = IniFileHelper.ReadFromIni("Version", "SQLServer", "", AppSettings.VelvelorPfadServer & "\calsavex.ini")
                    .User = IniFileHelper.ReadFromIni("Version", "SQLUser", "", AppSettings.VelvelorPfadServer & "\calsavex.ini")
                    .Password = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", AppSettings.VelvelorPfadServer & "\calsavex.ini")
                    .DBType = If(String.IsNullOrEmpty(.Server), Common.VB.Classes.DataAccess.EnumDBType.Access, Common.VB.Classes.DataAccess.EnumDBType.SQLServer)
                End With
            End If

            '' lade firmenspezifische Einstellungen
            AppSettings.EinstellungenFirma = ProjektData.GetXArchivEinstellungen(sDetails)
            ' Failure is detected only through the text written to sDetails; EinstellungenFirma
            ' has already been assigned whatever the call returned.
            If Not String.IsNullOrEmpty(sDetails) Then
                sMsg = "Fehler beim Laden der Firmen-spezifischen WinArchiv-Einstellungen."
                Common.VB.Dialogs.CdMsgBox.ShowMsg(sMsg, "Fehlermeldung", sMsg & vbNewLine & vbNewLine & sDetails, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                GetAppSettings = False
                Exit Function
            End If

            GetAppSettings = True
        Catch ex As Exception
            ' Unexpected exceptions are shown with this window as owner, and the method returns
            ' False.
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.GetAppSettings()",
                                "Fehlermeldung...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
            GetAppSettings = False
        End Try
    End Function

    Private Function GetCommandLineArgs(ByVal parrCmdLineArgs As String()) As Boolean
        ' False is set first, so the early exit for company number 0 and any caught exception both
        ' yield False.
        GetCommandLineArgs = False
        Try
            If IsNothing(AppSettings.DataAccess) Then AppSettings.DataAccess = New DataAccess

            ' Defaults are reset before parsing, so each missing argument leaves a known value;
            ' index 0 is never read and arguments start at index 1.
            AppSettings.DataAccess.FirmenNr = 1
            AppSettings.KundeLieferantInteressentNr = String.Empty
            AppSettings.KundeLieferantInteressent = "K"
            AppSettings.ProjektReparatur = String.Empty
            AppSettings.DefaultPrjNr = String.Empty
            AppSettings.DefaultBereich = String.Empty
            AppSettings.StartAktion = AppSettings.Aktionen.KeineAktion

            If parrCmdLineArgs.Length > 1 Then
                ' A non-numeric value keeps company 1. A numeric "0" sets 0 and is rejected below;
                ' "3.6" passes IsNumeric and CInt rounds it to 4; a value too large for Integer
                ' throws and is caught, returning False.
                If IsNumeric(parrCmdLineArgs(1)) Then
                    AppSettings.DataAccess.FirmenNr = CInt(parrCmdLineArgs(1))
                End If
            End If

            ' Argument 1: Mandantennnummer

            ' Argument 2: Kunden/Lieferanten/Interessenten/Adressen-Nr
            If parrCmdLineArgs.Length > 2 Then
                ' Example: "k4711" becomes type "K" with number "4711". Only K, L, I, A and S are
                ' accepted; otherwise the defaults "K" and an empty number stay. "K" alone yields
                ' an empty number, so InitControls looks up no address.
                Dim strKdInt As String = parrCmdLineArgs(2).ToUpper
                If strKdInt.StartsWith("K") Or strKdInt.StartsWith("L") Or strKdInt.StartsWith("I") Or strKdInt.StartsWith("A") Or strKdInt.StartsWith("S") Then
                    AppSettings.KundeLieferantInteressent = strKdInt.Substring(0, 1)
                    AppSettings.KundeLieferantInteressentNr = strKdInt.Substring(1)
                End If
            End If

            ' Argument 3: ProjektReparaturNr
            If parrCmdLineArgs.Length > 3 Then
                Dim strProjektReparatur As String = parrCmdLineArgs(3).ToUpper
                ' Example: "p123" sets type "P" and DefaultPrjNr "123"; "P" alone sets the type
                ' but leaves DefaultPrjNr empty. Trim is used only for the test, and the stored
                ' number keeps its spaces.
                If strProjektReparatur.StartsWith("P") Or strProjektReparatur.StartsWith("R") Then
                    AppSettings.ProjektReparatur = strProjektReparatur.Substring(0, 1)
                    strProjektReparatur = strProjektReparatur.Substring(1)
                    If strProjektReparatur.Trim.Length > 0 Then
                        AppSettings.DefaultPrjNr = strProjektReparatur
                    End If
                End If
            End If

            ' Argument 4: Bereich (Besuch, Telefonat)
            If parrCmdLineArgs.Length > 4 Then
                ' Stored as given; InitControls compares it case-insensitively.
                AppSettings.DefaultBereich = parrCmdLineArgs(4)
            End If

            ' Argument 5 : z.B. MailOrdnerAuswahl
            If parrCmdLineArgs.Length > 5 Then
                ' Any other value keeps KeineAktion.
                Select Case UCase(parrCmdLineArgs(5))
                    Case "MAILAUTOIMPORT"
                        AppSettings.StartAktion = AppSettings.Aktionen.MailAutoImport
                    Case "MAILORDNERAUSWAHL"
                        AppSettings.StartAktion = AppSettings.Aktionen.MailOrdnerAuswahl
                End Select
            End If

            ' Reaching 0 here requires an explicit numeric 0, since the default is 1.
            If AppSettings.DataAccess.FirmenNr = 0 Then
                MessageBox.Show("Ungültiger bzw. fehlender Übergabeparameter: Mandantennnummer.",
                                "prüfe Übergabeparameter...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
                Exit Function
            End If

            GetCommandLineArgs = True
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first selected item in pre-order among generated descendants; the start item
    ''' itself is never checked, and Nothing is returned when none is selected.
    ''' </summary>
    Private Function GetSelectedTreeViewItem(pradtreitmStart As Telerik.Windows.Controls.RadTreeViewItem) As RadTreeViewItem
        Dim lstTreeViewItems = GetAllTreeViewItems(pradtreitmStart)
        For Each itm In lstTreeViewItems
            If itm.IsSelected Then
                Return itm
            End If
        Next
        Return Nothing
    End Function

    Private Function GetTreeViewItemFromArchivMember(pArchivMember As ArchivMember) As RadTreeViewItem
        If Not IsNothing(pArchivMember) Then
            ' ChildrenOfType searches the visual tree, so only realised items can match. A member's
            ' item carries the member's GUID as its Tag.
            Return radtreDetails.ChildrenOfType(Of RadTreeViewItem)().ToList.FirstOrDefault(
                Function(itmTree)
                    ' Tags of other types are skipped by the TypeOf test, so CStr never sees a
                    ' non-string tag; no match gives Nothing from FirstOrDefault.
                    Return TypeOf itmTree.Tag Is String AndAlso CStr(itmTree.Tag) = pArchivMember.GUID
                End Function)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the number shown in the item's first TextBlock. An item without a RadTreeViewItem
    ''' visual parent is top level and uses parentheses; nested items use square brackets.
    ''' </summary>
    Private Function GetTreeViewItemObjectsCount(pradtviSelected As RadTreeViewItem) As Integer?
        Dim blnIsProjekt As Boolean = IsNothing(pradtviSelected.GetVisualParent(Of RadTreeViewItem))
        Dim strIntroChar As String = If(blnIsProjekt, "(", "[")
        Dim strOutrochar As String = If(blnIsProjekt, ")", "]")
        Dim textblockDetail As TextBlock = pradtviSelected.FindChildByType(Of TextBlock)
        If Not IsNothing(textblockDetail) Then
            Dim strInfoText As String = textblockDetail.Text
            If Not String.IsNullOrEmpty(strInfoText) Then
                ' Only the first occurrence of each delimiter counts. Example: "Projekte (12)"
                ' gives intIntro 9 and intOutro 12, so Substring(10, 2) is "12" and the result is
                ' 12. A delimiter at index 0, a missing one, or non-integer text yields Nothing.
                Dim intIntro As Integer = strInfoText.IndexOf(strIntroChar), intOutro As Integer = strInfoText.IndexOf(strOutrochar)
                If (intIntro > 0 AndAlso intOutro > 0) And intOutro > intIntro Then
                    Dim strAnzahl As String = strInfoText.Substring(intIntro + strIntroChar.Length, intOutro - intIntro - strIntroChar.Length)
                    Dim intAnzahl As Integer = 0
                    If Integer.TryParse(strAnzahl, intAnzahl) Then
                        Return intAnzahl
                    End If
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same pre-order list of generated descendants as GetAllTreeViewItems.
    ''' </summary>
    Private Function GetTreeViewItems(pradtreitmStart As Telerik.Windows.Controls.RadTreeViewItem) As List(Of RadTreeViewItem)
        Return GetAllTreeViewItems(pradtreitmStart)
    End Function

    Sub InfoPanel(ByVal pstrInfoText As String, Optional ByVal pbolActivate As Boolean = True)
        ' The text is set even when the panel is being hidden.
        borWait.Visibility = If(pbolActivate, Windows.Visibility.Visible, Windows.Visibility.Collapsed)
        txbInfoText.Text = pstrInfoText
        ' Invoking RefreshInfoText synchronously at Background priority lets the dispatcher first
        ' process the higher-priority queued layout and render work, so the panel becomes visible
        ' while the UI thread stays busy with the caller's long operation.
        borWait.Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText),
             DispatcherPriority.Background, Nothing)
    End Sub

    ''' <summary>
    ''' initialisiert die Windows-Controls (ohne Geschäftslogik)
    ''' </summary>
    Sub InitControls()
        Try
            ' The window starts minimized and hidden from the taskbar when neither a customer
            ' number nor a project number was passed, or when a mail start action is set even if a
            ' customer was given; otherwise it is maximized and brought to front.
            Dim bolStartMinimized As Boolean = (AppSettings.KundeLieferantInteressentNr = String.Empty _
                                                AndAlso AppSettings.DefaultPrjNr = String.Empty _
                                                )
            bolStartMinimized = (bolStartMinimized Or
                                    (AppSettings.StartAktion = AppSettings.Aktionen.MailAutoImport Or AppSettings.StartAktion = AppSettings.Aktionen.MailOrdnerAuswahl)
                                )
            If bolStartMinimized Then
                Me.ShowInTaskbar = False
                Me.WindowState = WindowState.Minimized
            Else
                Me.ShowInTaskbar = True
                Me.WindowState = WindowState.Maximized
                WindowHelper.BringToFront(Me)
            End If
            ' The wait cursor is reset in the Finally block.
            Me.Cursor = Input.Cursors.Wait

            'MailAutoImport Eventhandler einrichten
            RemoveHandler AppSettings.MailAutoImport.MailImportCompleted, AddressOf Evt_MailAutoImport_MailImportCompleted
            ' Removing before adding keeps repeated InitControls calls from attaching the handler
            ' twice; removing a handler that is not attached does nothing.
            AddHandler AppSettings.MailAutoImport.MailImportCompleted, AddressOf Evt_MailAutoImport_MailImportCompleted

            'Stichtagauswahl einrichten
            RemoveHandler raddtpStichtag.SelectionChanged, AddressOf Evt_raddtpStichtag_SelectionChanged
            ' The handler is detached while the date is set, so this programmatic assignment does
            ' not fire Evt_raddtpStichtag_SelectionChanged.
            raddtpStichtag.SelectedDate = AppSettings.EinstellungenFirma.Stichtag
            AddHandler raddtpStichtag.SelectionChanged, AddressOf Evt_raddtpStichtag_SelectionChanged

            ' A missing documents folder or configuration file only produces a warning, and
            ' initialisation continues.
            If Not Directory.Exists(AppSettings.DocumentsPath) Then
                MessageBox.Show("Es konnte kein Dokumentenordner ermittelt werden." & vbNewLine &
                                vbNewLine & "Dateipfad: " & vbNewLine & AppSettings.DocumentsPath,
                                "WinArchiv - wichtige Information...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
            End If
            If Not File.Exists(AppSettings.VelvelorKonfigPfad) Then
                MessageBox.Show("Die Velvelor-Konfigurations-Datei konnte nicht gefunden werden." & vbNewLine &
                                vbNewLine & "Dateipfad: " & vbNewLine & AppSettings.VelvelorKonfigPfad,
                                "WinArchiv - wichtige Information...",
                                MessageBoxButton.OK,
                                MessageBoxImage.Error)
            End If

            ''Hauptobjekte in TreeView anlegen
            SetKategorien()

            ''Kunden oder Interessent oder Lieferant wurden als Übergabeparameter mitgegeben, suche den Kunden/Interessent/Lieferant
            If Not String.IsNullOrEmpty(AppSettings.KundeLieferantInteressentNr) Then
                Dim strFehlerKann As String = String.Empty,
                    lstAdressen = ProjektData.GetDataKundenLieferantInteressentAdressen(AppSettings.KundeLieferantInteressent, strFehlerKann, AppSettings.KundeLieferantInteressentNr)
                ' Exactly one matching address is required; Nothing, none or several show a
                ' message and clear the number.
                If Not IsNothing(lstAdressen) AndAlso lstAdressen.Count = 1 Then

                    ''Speichern des Kunden im Hauptdialog und anzeigen
                    AppSettings.Kunde = lstAdressen(0)
                    SetHeaderData()

                    ''Prüfen, ob Reparatur-/ Projektnummer als Übergabe-Parameter mitgegeben wurde
                    If AppSettings.DefaultPrjNr = String.Empty Then
                        SetData("")
                    Else
                        ' SetData receives the type letter plus the number, for example "P123", or
                        ' "" when no project number was given.
                        SetData(AppSettings.ProjektReparatur & AppSettings.DefaultPrjNr)
                    End If
                Else
                    Dim strMsgKundeUnbekannt = String.Empty
                    ' For types "A" and "S" no type word is added, so the message starts with "
                    ' mit Nr.:".
                    If AppSettings.KundeLieferantInteressent = "K" Then
                        strMsgKundeUnbekannt &= "Kunde"
                    ElseIf AppSettings.KundeLieferantInteressent = "I" Then
                        strMsgKundeUnbekannt = strMsgKundeUnbekannt & "Interessent"
                    ElseIf AppSettings.KundeLieferantInteressent = "L" Then
                        strMsgKundeUnbekannt = strMsgKundeUnbekannt & "Lieferant"
                    End If
                    strMsgKundeUnbekannt = strMsgKundeUnbekannt & " mit Nr.: " & AppSettings.KundeLieferantInteressentNr & " wurde nicht gefunden."
                    MessageBox.Show(strMsgKundeUnbekannt, "ungültiger Übergabeparameter?", MessageBoxButton.OK, MessageBoxImage.Information)
                    AppSettings.KundeLieferantInteressentNr = String.Empty
                End If
            Else
                ' Without a customer number the project/repair overview is shown instead.
                ProjektReparaturProÜbersicht()
            End If

            'Eine vorherige(m) Selektion im TreeView entfernen und neue Auswahl setzen
            If Not String.IsNullOrEmpty(AppSettings.DefaultBereich) Then
                Dim treeItem As RadTreeViewItem = Nothing
                ' "besuch" and "telefonat" map to fixed items. Any other value is matched
                ' case-insensitively against the Tag of the category items, and an unknown value
                ' selects nothing.
                Select Case LCase(AppSettings.DefaultBereich)
                    Case "besuch"
                        treeItem = radtreitmBesuche
                    Case "telefonat"
                        treeItem = radtreitmTelefonNotizen
                End Select
                If IsNothing(treeItem) Then
                    treeItem = _TreeViewItemsKategorien.FirstOrDefault(Function(itm) String.Equals(CStr(itm.Tag), AppSettings.DefaultBereich, StringComparison.InvariantCultureIgnoreCase))
                End If

                If Not IsNothing(treeItem) Then
                    ' Collapsing first ensures that setting IsExpanded to True is a real change
                    ' even when the item is already expanded.
                    If treeItem.IsExpanded Then treeItem.IsExpanded = False
                    treeItem.IsExpanded = True
                End If
            End If

            'Druckliste einlesen
            DruckListenEinlesen()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Runs even after an exception. Because DruckListenEinlesen only starts a task, the
            ' cursor is reset before the print lists have finished loading.
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Startet das LogSystem
    ''' </summary>
    Private Sub InitLogging()
        ' Logging vorbereiten
        Dim traceSrc = TraceSourceHelper.CreateTraceSource("AppLogSource", "AppLogSwitch", "Information", True)
        ' Each machine and user pair gets its own file in WinArchiv\Log beside the server folder.
        ' For example, server path X:\Prog\Velvelor, machine PC1 and user user1 give
        ' X:\Prog\Velvelor\..\WinArchiv\Log\PC1.user1.WinArchivAppLog.svclog, with ".." resolved
        ' by the file system.
        Dim strAppLogListenerPath = AppSettings.VelvelorPfadServer & "\..\WinArchiv\Log\" & System.Environment.MachineName & "." & System.Environment.UserName & ".WinArchivAppLog.svclog"

        Dim traceListener = New CdTraceListener(strAppLogListenerPath) With {.MaxFileSizeMB = 3}
        traceSrc.Listeners.Add(traceListener)
        ' The source, which uses switch level "Information", is registered with Logger only after
        ' the listener has been attached.
        Logger.AddTraceSource(traceSrc, True)
    End Sub


End Class
