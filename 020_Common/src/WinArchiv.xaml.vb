' Handles the main window's user input and switches the content area between views. Toolbar items,
' tray menu items, tree view selections and expansions, and a folder-name text box are each routed
' to helper methods elsewhere in the class. Before calling SetData, SetTreeViewData or
' ProjektReparaturProÜbersicht, the selection handlers write shared state into
' PrjRepÜbersichtHelper (IsProjekt, PrjRepNr) and AppSettings (ActiveMember, PrjNrLastSelected),
' and those methods then read it. The Action methods reuse or create one user control per content
' kind, reset it, fill it through a Set...Source method, record the active member and place the
' control in borContent. Most handlers catch every exception and show it with CdMsgBox.ShowErr
' instead of letting it escape.
Imports System.Data.Common
Imports System.Threading
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Data.OleDb
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Partial Public Class Main
    Inherits Window

#Region "  PRIVATE Member"

#Region "  Toolbar: Select, New, Edit, Delete, Explorer, ... "
    ''' <summary>
    ''' One handler serves all toolbar menu items. Select Case True with "sender Is" compares object
    ''' references, so only the branch for the exact clicked item runs. A sender that matches no
    ''' case does nothing. Any exception from the called Toolbar methods is shown in a message box
    ''' and does not propagate.
    ''' </summary>
    Private Sub Evt_radtogButton_Click(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles radmnuitmZuordnen.Click, radmnuitmNeu.Click, _
          radmnuitmÄndern.Click, radmnuitmLöschen.Click, radmnuitmExplorer.Click, _
          radmnuitmSelectAll.Click, radmnuitmPrint.Click, radmnuitmVersionInfo.Click, _
          radmnuitmRefresh.Click, radmnuitmDokuSuchen.Click, radmnuitmExit.Click
        Try
            Select Case True
                Case sender Is radmnuitmZuordnen
                    Me.ToolbarZuordnen()

                Case sender Is radmnuitmNeu
                    Me.ToolbarNeu()

                Case sender Is radmnuitmÄndern
                    Me.ToolbarÄndern()

                Case sender Is radmnuitmLöschen
                    Me.ToolbarLöschen()

                Case sender Is radmnuitmExplorer
                    Me.ToolbarExplorer()

                Case sender Is radmnuitmSelectAll
                    Me.ToolbarSelectAll()

                Case sender Is radmnuitmExit
                    Me.Close()

                Case sender Is radmnuitmRefresh
                    ' The wait cursor covers both reloads. Setting Cursor to Nothing in Finally
                    ' removes the override even when SetKategorien or SetData throws, and the
                    ' outer Catch then reports the error.
                    Me.Cursor = System.Windows.Input.Cursors.Wait
                    Try
                        Me.SetKategorien()
                        ' Categories are reloaded before the data, which is the same order used
                        ' after the Kategorien dialog in the tray menu.
                        Me.SetData("")

                    Finally
                        Me.Cursor = Nothing
                    End Try

                Case sender Is radmnuitmDokuSuchen
                    ' CalledFromSysTray is False here and True on the tray-menu path, so the
                    ' dialog can tell the two callers apart. ShowDialog blocks until the search
                    ' dialog closes.
                    Dim oDokuSuche As New DokuSuche With {.CalledFromSysTray = False}
                    oDokuSuche.ShowDialog()

                Case sender Is radmnuitmVersionInfo
                    ' The connection class depends on DBType: OleDbConnection for JET,
                    ' SqlClient.SqlConnection for SQL, both using the "Tat" connection string. The
                    ' connection is opened before it is handed to the dialog.
                    Dim sDBCon As String = AppSettings.DataAccess.GetDBConString("Tat")
                    Dim dbConnection As DbConnection = Nothing

                    If AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.JET Then
                        dbConnection = New OleDbConnection(sDBCon)

                    ElseIf AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL Then
                        dbConnection = New System.Data.SqlClient.SqlConnection(sDBCon)

                    End If

                    dbConnection.Open()

                    ' Owner = Me keeps the modal dialog on top of the main window.
                    Dim oVersionInfo As Common.VB.Dialogs.VersionInfo = New Common.VB.Dialogs.VersionInfo With {
                        .Owner = Me,
                        .WindowStartupLocation = WindowStartupLocation.CenterScreen,
                        .DbConnection = dbConnection}
                    oVersionInfo.ShowDialog()

                    ' ShowDialog has returned by now, so the dialog is closed before its
                    ' connection is closed.
                    dbConnection.Close()

                Case sender Is radmnuitmPrint
                    Me.ToolbarPrint()

            End Select

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

#End Region

#Region "  TreeView: Selection, Expanded, ... "
    Private Sub Evt_radtreitmParent_Expanded(ByVal sender As Object, ByVal e As Telerik.Windows.RadRoutedEventArgs) Handles radtreitmNotizen.Expanded, _
                                             radtreitmTelefonNotizen.Expanded, _
                                             radtreitmSprachnotizen.Expanded, _
                                             radtreitmVerlauf.Expanded, _
                                             radtreitmOP.Expanded, _
                                             radtreitmBilder.Expanded, _
                                             radtreitmMail.Expanded, _
                                             radtreitmBriefe.Expanded, _
                                             radtreitmBautagebücher.Expanded, _
                                             radtreitmBesuche.Expanded
        ' Expanded is a routed event that bubbles up from nested items. This check limits the work
        ' to the item whose own expansion raised the event. It sits before the Try, so the cursor
        ' is left unchanged in that case.
        If Not Object.ReferenceEquals(sender, e.Source) Then Exit Sub
        Try
            Me.Cursor = System.Windows.Input.Cursors.Wait

            ' Only root items are handled. Their Items are copied into a typed list so that LINQ
            ' can find the first child whose Visibility is Visible.
            If TypeOf sender Is RadTreeViewItem Then
                Dim radtviParent As RadTreeViewItem = CType(sender, RadTreeViewItem)
                If radtviParent.IsRootItem Then
                    Dim tviName As String = radtviParent.Name
                    Dim lstRadTvi As New System.Collections.Generic.List(Of RadTreeViewItem)

                    For Each radtvi As RadTreeViewItem In radtviParent.Items
                        lstRadTvi.Add(radtvi)
                    Next
                    Dim radtviChildVisible As RadTreeViewItem = lstRadTvi.FirstOrDefault(Function(tvi)
                                                                                             Return tvi.Visibility = Visibility.Visible
                                                                                         End Function)

                    If Not (IsNothing(radtviChildVisible)) Then
                        ' The task is scheduled only when a visible child exists. It waits 100 ms
                        ' on a pool thread, and its continuation is queued on the UI
                        ' synchronization context captured here.
                        Task.Factory.StartNew(Sub()
                                                  System.Threading.Thread.Sleep(100)

                                              End Sub).ContinueWith(Sub(t)
                                                                    End Sub, TaskScheduler.FromCurrentSynchronizationContext)

                        ' Marking the event handled stops it from bubbling further once a root
                        ' item with a visible child has expanded.
                        e.Handled = True
                    End If

                End If

            End If

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        Finally
            ' The Finally clears the wait cursor on both the success path and the error path.
            Me.Cursor = Nothing

        End Try

    End Sub
    ''' <summary>
    ''' The number passed to SetData comes from the item's Uid. CType throws if the sender is not a
    ''' RadTreeViewItem, and that error ends in the Catch. The IsNothing test only guards against a
    ''' null sender.
    ''' </summary>
    Private Sub Evt_radtreitmPrjRep_Selected(ByVal sender As Object, ByVal e As Telerik.Windows.RadRoutedEventArgs)
        Try
            If Not IsNothing(CType(sender, RadTreeViewItem)) Then
                Dim PrjRepNr As String = CType(sender, RadTreeViewItem).Uid
                Me.SetData(PrjRepNr)

            End If

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    ''' <summary>
    ''' The item's Tag holds a GUID string, which is matched against AppSettings.ArchivMembers. The
    ''' first match supplies Projekt and PrjRepNr to PrjRepÜbersichtHelper before SetTreeViewData
    ''' runs, so that call sees the new project or repair context.
    ''' </summary>
    Private Sub Evt_radtreViewItemPrjRepÜbersicht_Selected(ByVal sender As Object, ByVal e As Telerik.Windows.RadRoutedEventArgs)
        Try
            Dim tvi As RadTreeViewItem = TryCast(sender, RadTreeViewItem)
            If Not IsNothing(tvi) Then
                Dim strGuid As String = CType(tvi.Tag, String)
                Dim ArchivMember As ArchivMember = AppSettings.ArchivMembers.FirstOrDefault(Function(member)
                                                                                                Return member.GUID = strGuid
                                                                                            End Function)

                PrjRepÜbersichtHelper.IsProjekt = ArchivMember.Projekt
                PrjRepÜbersichtHelper.PrjRepNr = ArchivMember.PrjRepNr

                Me.SetTreeViewData(tvi)

                ' Marked handled so the Selected event does not bubble to parent items and rerun
                ' selection logic for this choice.
                e.Handled = True
            End If

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    Private Sub Evt_radtreViewItem_Selected(ByVal sender As Object, ByVal e As Telerik.Windows.RadRoutedEventArgs)

        Try
            ' The same origin check as in the Expanded handler, but inside the Try.
            ' SetTreeViewData therefore runs only for the item that was actually selected, not for
            ' ancestors the event bubbles through.
            If Not Object.ReferenceEquals(sender, e.Source) Then Exit Sub

            Me.SetTreeViewData(CType(sender, RadTreeViewItem))
            e.Handled = True

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' 27-11-25: Events VOR neuer Übersicht 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Evt_radtreÜbersicht_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles radtreÜbersicht.SelectionChanged
        ' The item is read from the tree's SelectedItem rather than from the event arguments.
        ' Items with an empty Name, and radtreitmKundenGesamt, return early without touching
        ' AppSettings or the content area.
        Try
            Dim Ovi As RadTreeViewItem = TryCast(radtreÜbersicht.SelectedItem, RadTreeViewItem)

            If IsNothing(Ovi) Then
                Return

            ElseIf Ovi.Name = "radtreitmKundenGesamt" Or Ovi.Name = String.Empty Then
                Return

            End If
            ' The active member and the displayed content are cleared before the overview is
            ' recomputed, so the content area stays empty until ProjektReparaturProÜbersicht fills
            ' it again.
            AppSettings.ActiveMember = Nothing
            borContent.Child = Nothing

            Me.SetVisibiltyProjektSubItems()

            If TypeOf sender Is RadTreeView Then
                Dim pviParent As RadTreeViewItem = TryCast(CType(sender, RadTreeView).SelectedItem, RadTreeViewItem)

                If IsNothing(pviParent) Then
                    Return

                Else
                    Dim bIsProjekt As Boolean
                    ' bIsProjekt is True when the item is radtreitmÜbersichtProjekte itself or a
                    ' direct child of it. It is False under radtreitmÜbersichtAufträge. A child of
                    ' any other parent shows an information box and keeps the default False.
                    If pviParent.Name = "radtreitmÜbersichtProjekte" Then
                        bIsProjekt = True

                    ElseIf TypeOf pviParent.Parent Is RadTreeViewItem Then
                        If CType(pviParent.Parent, RadTreeViewItem).Name = "radtreitmÜbersichtProjekte" Then
                            bIsProjekt = True

                        ElseIf CType(pviParent.Parent, RadTreeViewItem).Name = "radtreitmÜbersichtAufträge" Then
                            bIsProjekt = False

                        Else
                            MessageBox.Show("unbekannter Aufruf in Modul: Event_radtreÜbersicht_SelectionChanged.", "Auswertung nach Projektauswahl...", MessageBoxButton.OK, MessageBoxImage.Information)

                        End If

                    End If
                    ' The Tag holds the bare number, and "*" is normalized to empty. For example,
                    ' Tag "123" under Projekte stores "P123" in PrjNrLastSelected, and the same
                    ' Tag under Aufträge stores "R123". PrjRepÜbersichtHelper.PrjRepNr always
                    ' receives the number without a prefix.
                    Dim sPrjRepNr As String = CType(pviParent.Tag, String)
                    If sPrjRepNr = "*" Then sPrjRepNr = String.Empty
                    If String.IsNullOrEmpty(sPrjRepNr) Then
                        AppSettings.PrjNrLastSelected = String.Empty
                    Else
                        AppSettings.PrjNrLastSelected = (If(bIsProjekt, "P", "R")) & sPrjRepNr
                    End If
                    PrjRepÜbersichtHelper.IsProjekt = bIsProjekt
                    PrjRepÜbersichtHelper.PrjRepNr = sPrjRepNr
                    ' Runs after the helper fields are set, because the overview is built for the
                    ' project or repair they describe.
                    Me.ProjektReparaturProÜbersicht()
                End If
            End If

            ' Handled only when no early Return occurred.
            e.Handled = True

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub
    ''' <summary>
    ''' VOR neue Übersicht 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Evt_stpÜbersichtGesamteKunden_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)

        ' Resets the context to "project, no number" and clears AppSettings.DefaultPrjNr before
        ' SetData, so the reload is not restricted to a previously chosen project.
        Try
            PrjRepÜbersichtHelper.IsProjekt = True
            PrjRepÜbersichtHelper.PrjRepNr = String.Empty
            AppSettings.DefaultPrjNr = String.Empty

            Me.SetData("")

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' VOR neue Übersicht 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Evt_stpÜbersichtProjekt_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)

        Try
            ' The number kept in the helper gets the "P" prefix, for example "123" becomes "P123".
            ' An empty number stays empty.
            Me.SetPrjRepÜbersichtSource(True, _
                                        If(String.IsNullOrEmpty(PrjRepÜbersichtHelper.PrjRepNr), _
                                           String.Empty, _
                                           "P" & PrjRepÜbersichtHelper.PrjRepNr))

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    ''' <summary>
    ''' VOR neue Übersicht 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Evt_stpÜbersichtReparatur_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)

        Try
            ' Mirrors the project handler with the "R" prefix, so "123" becomes "R123". The
            ' helper's number is reused whichever view was active before.
            Me.SetPrjRepÜbersichtSource(False, _
                                        If(String.IsNullOrEmpty(PrjRepÜbersichtHelper.PrjRepNr), _
                                           String.Empty, _
                                           "R" & PrjRepÜbersichtHelper.PrjRepNr))

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

#End Region

#Region "  Toolstrip-Menu: Beenden, ... "
    ''' <summary>
    ''' Tray-menu handler for Windows Forms ToolStripMenuItems. It dispatches on the Name string, so
    ''' a renamed menu item silently stops matching. A sender of any other type makes CType throw,
    ''' and the Catch reports it.
    ''' </summary>
    Private Sub Evt_tolstripmnuitm_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Select Case CType(sender, Forms.ToolStripMenuItem).Name
                Case "tolstripmnuitmActivate"
                    ' Brings the window back into view, returns it to the taskbar and maximizes
                    ' it.
                    Me.Show()
                    Me.ShowInTaskbar = True
                    Me.WindowState = WindowState.Maximized

                Case "tolstripmnuitmKategorien"
                    Dim oKategorien As New Kategorien With {.ShowInTaskbar = True}
                    ' Modal dialog. Categories and data are reloaded only when the dialog was not
                    ' cancelled.
                    oKategorien.ShowDialog()
                    If oKategorien.Cancel Then
                        ' nichts
                    Else
                        Me.SetKategorien()
                        Me.SetData("")

                    End If

                Case "tolstripmnuitmDokumente"
                    ' The same KategorienAdd dialog serves two purposes: ModusKategorie True here
                    ' and False in the Tätigkeiten branch, both for BereichMaster.Kunde. No result
                    ' is read from this instance after it closes.
                    Dim oKategorie As New KategorienAdd With {
                        .BereichMaster = GlobalSettings.BereichMaster.Kunde,
                        .ModusKategorie = True,
                        .ShowInTaskbar = True}
                    oKategorie.ShowDialog()

                Case "tolstripmnuitmTätigkeiten"
                    Dim oTätigkeit As New KategorienAdd With {
                        .BereichMaster = GlobalSettings.BereichMaster.Kunde,
                        .ModusKategorie = False,
                        .ShowInTaskbar = True}
                    oTätigkeit.ShowDialog()
                    ' Only on confirm is the entered Tätigkeit written back together with the date
                    ' selected in raddtpWiedervorlage. SetDataTätigkeiten reports failure by
                    ' filling sError rather than by throwing, which is why the text is checked
                    ' afterwards.
                    If oTätigkeit.Cancel Then
                        'nichts

                    Else
                        Dim sError As String = String.Empty
                        ' Kontakt (Tätigkeit) zurückschreiben...
                        WinArchivData.ProjektData.SetDataTätigkeiten(oTätigkeit.Tätigkeit,
                                                       CType(oTätigkeit.raddtpWiedervorlage, RadDateTimePicker).SelectedDate,
                                                       sError)
                        If Not String.IsNullOrEmpty(sError) Then
                            Dim sMsgbarMessage As String = "Beim Zurückschreiben der Tätigkeit ist folgender Fehler aufgetreten:"
                            ' The short message and the full message with error details are passed
                            ' separately, so the details appear under "Details:".
                            Common.VB.Dialogs.CdMsgBox.ShowMsg(sMsgbarMessage, "Fehlermeldung", sMsgbarMessage & vbCrLf & vbCrLf & sError, "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                        End If

                    End If
                    oTätigkeit = Nothing

                Case "tolstripmnuitmDokuSuche"
                    ' ------------------------
                    ' Dokumenten-Suche
                    ' ------------------------
                    Dim oDokuSuche As New DokuSuche() With {.CalledFromSysTray = True}
                    oDokuSuche.ShowDialog()

                Case "tolstripmnuitmVersionInfo"
                    '' VersionInfo-Dialog
                    Dim sDBCon As String = AppSettings.DataAccess.GetDBConString("Tat")
                    Dim dbConnection As DbConnection = Nothing

                    If AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.JET Then
                        dbConnection = New OleDbConnection(sDBCon)

                    ElseIf AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL Then
                        dbConnection = New System.Data.SqlClient.SqlConnection(sDBCon)

                    End If

                    dbConnection.Open()

                    Dim oVersionInfo As New Common.VB.Dialogs.VersionInfo With {
                        .WindowStartupLocation = WindowStartupLocation.CenterScreen,
                        .DbConnection = dbConnection,
                        .ShowInTaskbar = True}
                    oVersionInfo.Show()

                    Common.VB.Classes.WindowHelper.BringToFront(oVersionInfo)
                    dbConnection.Close()

                Case "tolstripmnuitmShutDown"
                    ' The flag is set before Close. Within this file only this branch sets it; the
                    ' toolbar Exit item calls Close without it.
                    _WinArchivBeenden = True
                    Me.Close()

            End Select

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    ''' <summary>
    ''' Restores and maximizes the window on a tray double-click. Unlike tolstripmnuitmActivate, it
    ''' leaves ShowInTaskbar unchanged.
    ''' </summary>
    Private Sub Evt_ToolStripMenuItem_MouseDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.Show()
            Me.WindowState = WindowState.Maximized

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

#End Region

#Region "  Navigation Events"

    ''' <summary>
    ''' Enter creates a folder with the typed name and closes the radconTreeView popup. Escape
    ''' closes it without creating anything. Other keys are ignored. There is no Try here, so errors
    ''' from CreateNewFolder are not caught in this handler.
    ''' </summary>
    Private Sub Evt_txtOrdnerNeuName_KeyDown(sender As Object, e As KeyEventArgs) Handles txtOrdnerNeuName.KeyDown
        If e.Key = Key.Enter Then
            Me.CreateNewFolder(txtOrdnerNeuName.Text)
            Me.radconTreeView.IsOpen = False

        ElseIf e.Key = Key.Escape Then
            Me.radconTreeView.IsOpen = False

        End If

    End Sub

#End Region

#End Region

#Region "  Constructor - Load - ContentRendered - (Re)Closing - ..."
    Public Sub New()
        ' InitializeComponent must run first so that named elements exist. When BenutzeOutlook is
        ' False, the helper is marked as not installed before the background task reads
        ' OutlookHelper.Application.
        Me.InitializeComponent()

        If AppSettings.BenutzeOutlook = False Then
            Common.VB.Classes.OutlookHelper.IsOutlookInstalled = False

        End If
        ' asynchrones Öffnen von Outlook --> verlängert Start des WinArchiv
        Task.Factory.StartNew(Function() As Microsoft.Office.Interop.Outlook.Application
                                  Return OutlookHelper.Application

                              End Function)
    End Sub

    Private _intDisplayHeight As Integer = 0
    ''' <summary>
    ''' False by default and set to True only by the tray shutdown item just before it calls Close.
    ''' </summary>
    Private _WinArchivBeenden As Boolean = False

#End Region

#Region "  Actions: Bautagebücher, Besuche, Bilder, Briefe, CAD, DokuApp, Dokumente, EMails, KTexte, Kunden, Notizen, Sprachnotizen, Telefonnotizen, Verläufe"

    ''' <summary>
    ''' _DokumentUserCtrl is shared by Bautagebücher, CAD and DokuApp. On reuse, only its item list
    ''' and document are cleared. A new instance is created only the first time and is set to
    ''' stretch in both directions.
    ''' </summary>
    Private Sub ActionBautagebücher(ByVal pArchivMember As ArchivMember, ByVal pradtviSelected As RadTreeViewItem)
        Try
            If Not IsNothing(_DokumentUserCtrl) Then
                _DokumentUserCtrl.radtivDokumente.Items.Clear()
                _DokumentUserCtrl.ucDocuViewer.Document = Nothing

            Else
                _DokumentUserCtrl = New DokumentUserCtrl
                With _DokumentUserCtrl
                    .HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
                    .VerticalAlignment = System.Windows.VerticalAlignment.Stretch
                    .HorizontalContentAlignment = System.Windows.HorizontalAlignment.Stretch
                    .VerticalContentAlignment = System.Windows.VerticalAlignment.Stretch
                End With

            End If

            ' Both columns are reset to 1* for an even split. This is needed because ActionCAD
            ' sets colDocViewer to zero width on the shared control.
            _DokumentUserCtrl.colTileView.Width = New GridLength(1, GridUnitType.Star)
            _DokumentUserCtrl.colDocViewer.Width = New GridLength(1, GridUnitType.Star)
            _DokumentUserCtrl.ucDocuViewer.Document = ""

            ' Zeigt die Docu im neu erstellten Docuviewer
            Me.SetBautagebücherSource(pArchivMember, pradtviSelected)
            AppSettings.ActiveMember = pArchivMember

            ' The control is placed into borContent only after its source and the active member
            ' are set.
            Me.borContent.Child = _DokumentUserCtrl

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' The BesuchUserCtrl instance is created once and then reused. On reuse, only the grid's
    ''' ItemsSource is cleared.
    ''' </summary>
    Private Sub ActionBesuche(ByVal pArchivMember As ArchivMember, ByVal pradtviSelected As RadTreeViewItem)
        Try
            If Not IsNothing(_BesuchUserCtrl) Then
                _BesuchUserCtrl.radgrdBesuche.ItemsSource = Nothing

            Else
                _BesuchUserCtrl = New BesuchUserCtrl
                ' Eventhandling-Addition der Mainwindow-Dialog-Methoden an Usercontrol
                AddHandler Me.EventTätigkeitBesuchAddNew, AddressOf _BesuchUserCtrl.Evt_StartTätigkeitBesuchAddNew
                AddHandler Me.EventTätigkeitBesuchEdit, AddressOf _BesuchUserCtrl.Evt_StartTätigkeitBesuchEdit

                With _BesuchUserCtrl
                    .HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
                    .VerticalAlignment = System.Windows.VerticalAlignment.Stretch
                    .HorizontalContentAlignment = System.Windows.HorizontalAlignment.Stretch
                    .VerticalContentAlignment = System.Windows.VerticalAlignment.Stretch
                End With

            End If
            ' The member is assigned to the control before SetBesucheSource fills the grid for it.
            _BesuchUserCtrl.ArchivMember = pArchivMember

            Me.SetBesucheSource(pArchivMember)
            AppSettings.ActiveMember = pArchivMember

            Me.borContent.Child = _BesuchUserCtrl

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    Private Sub ActionBilder(ByVal pArchivMember As ArchivMember, ByVal pradtviSelected As RadTreeViewItem)
        ' The Static local keeps its value between calls. A Nothing argument falls back to the
        ' last member shown; for example, a call with member A followed by a call with Nothing
        ' displays A again.
        Static oArchivMemberLast As ArchivMember
        Try
            If IsNothing(pArchivMember) Then
                pArchivMember = oArchivMemberLast
            Else
                oArchivMemberLast = pArchivMember
            End If
            Me.InfoPanel("Bitte etwas Geduld, Bilder werden geladen...", True)

            ' Unlike the other actions, the PhotoViewer is rebuilt on every call. The old
            ' reference is dropped and a collection is forced before the new viewer loads the
            ' pictures.
            _PhotoViewer = Nothing
            GC.Collect()
            _PhotoViewer = New PhotoViewer
            With _PhotoViewer
                .HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
                .VerticalAlignment = System.Windows.VerticalAlignment.Stretch
                .HorizontalContentAlignment = System.Windows.HorizontalAlignment.Stretch
                .VerticalContentAlignment = System.Windows.VerticalAlignment.Stretch
            End With
            _PhotoViewer.ArchivMember = pArchivMember

            Me.SetBilderSource(pArchivMember)

            AppSettings.ActiveMember = pArchivMember

            Me.borContent.Child = _PhotoViewer

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' The waiting message is hidden in Finally, so it disappears after success or failure.
            Me.InfoPanel(String.Empty, False)
        End Try

    End Sub

    ''' <summary>
    ''' The Briefe view has its own DocuInfoUserCtrl. On reuse, only its displayed document is
    ''' cleared before SetBriefeSource fills it.
    ''' </summary>
    Private Sub ActionBriefe(ByVal pArchivMember As ArchivMember, ByVal pradtviSelected As RadTreeViewItem)
        Try
            If Not IsNothing(_BriefeUserCtrl) Then
                _BriefeUserCtrl.ucDocuViewer.Document = Nothing

            Else
                _BriefeUserCtrl = New DocuInfoUserCtrl
                With _BriefeUserCtrl
                    .HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
                    .VerticalAlignment = System.Windows.VerticalAlignment.Stretch
                    .HorizontalContentAlignment = System.Windows.HorizontalAlignment.Stretch
                    .VerticalContentAlignment = System.Windows.VerticalAlignment.Stretch
                End With

            End If

            ' Zeigt die Docu im neu erstellten Docuviewer
            Me.SetBriefeSource(pArchivMember)
            AppSettings.ActiveMember = pArchivMember
            Me.borContent.Child = _BriefeUserCtrl

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub ActionCAD(ByVal pArchivMember As ArchivMember, ByVal pradtviSelected As RadTreeViewItem)
        Try
            If Not IsNothing(_DokumentUserCtrl) Then
                _DokumentUserCtrl.radtivDokumente.Items.Clear()

            Else
                _DokumentUserCtrl = New DokumentUserCtrl

                With _DokumentUserCtrl
                    .HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
                    .VerticalAlignment = System.Windows.VerticalAlignment.Stretch
                    .HorizontalContentAlignment = System.Windows.HorizontalAlignment.Stretch
                    .VerticalContentAlignment = System.Windows.VerticalAlignment.Stretch
                End With

            End If

            ' A zero-width document column hides the viewer, so the tile list takes the whole
            ' width for CAD. colTileView is not touched here.
            _DokumentUserCtrl.colDocViewer.Width = New GridLength(0, GridUnitType.Star)
            _DokumentUserCtrl.ucDocuViewer.Document = ""

            Me.SetCADSource(pArchivMember, pradtviSelected)

            AppSettings.ActiveMember = pArchivMember
            Me.borContent.Child = _DokumentUserCtrl

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    Private Sub ActionDokuApp(ByVal pArchivMember As ArchivMember, ByVal pradtviSelected As RadTreeViewItem)
        Try
            If Not IsNothing(_DokumentUserCtrl) Then
                _DokumentUserCtrl.radtivDokumente.Items.Clear()

            Else
                _DokumentUserCtrl = New DokumentUserCtrl

                With _DokumentUserCtrl
                    .HorizontalAlignment = System.Windows.HorizontalAlignment.Stretch
                    .VerticalAlignment = System.Windows.VerticalAlignment.Stretch
                    .HorizontalContentAlignment = System.Windows.HorizontalAlignment.Stretch
                    .VerticalContentAlignment = System.Windows.VerticalAlignment.Stretch
                End With

            End If

            _DokumentUserCtrl.colTileView.Width = New GridLength(1, GridUnitType.Star)
            _DokumentUserCtrl.colDocViewer.Width = New GridLength(1, GridUnitType.Star)
            _DokumentUserCtrl.ucDocuViewer.Document = ""

            ' Zeigt die Docu im neu erstellten Docuviewer
            Me.SetDokuAppSource(pArchivMember, pradtviSelected)
            ' The active member is recorded after the source is set and before the control is
            ' shown in borContent.
            AppSettings.ActiveMember = pArchivMember
            Me.borContent.Child = _DokumentUserCtrl

        Catch ex As System.Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

#End Region

End Class
