' Drives the main window's navigation tree: a selected node's Tag holds the GUID of an
' ArchivMember in AppSettings.ArchivMembers, and that member's BereichDetail picks a display
' routine and a matching toolbar. For several areas the selected node's children are rebuilt from
' the archive members before the content is loaded. Each child gets the selection handler, so
' choosing one re-enters the same dispatch. The history grid merges activities from ProjektData
' with files scanned from the member's folder. Other routines filter child nodes by project or
' repair number, run the configured start action and open Explorer on the folder behind the active
' area's selected node.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls
Imports System.Windows.Threading
Imports Telerik.Windows.Controls.Docking
Imports Telerik.Windows.Documents.Spreadsheet.PropertySystem
Imports Common.VB.MIcrosoftOffice.Backstage
Imports Microsoft.Office.Interop
Imports Common.VB.Dialogs.CdSchuettelEingabe
Imports Common.VB.Dialogs
Imports Telerik.Windows.Media.Imaging
Imports Microsoft.VisualBasic.ApplicationServices
Imports Telerik.Windows.Controls.GridView
Imports CommonWinArchiv
Imports CommonWinArchiv.Classes
Imports CommonWinArchiv.UserCtrls
Imports CommonWinArchiv.Views
Imports GlobalSettings
Imports Reporting
Imports ViewModels
Imports WinArchivData
Imports WinArchiv.WINARCHIVMODEL
Imports Telerik.Windows.Controls.Navigation
Imports Telerik.Pdf.Protocol
Imports Common.VB
Imports System.Windows.Threading.DispatcherTimer
Imports System.Windows.Resources
Imports System.Collections.ObjectModel
Imports System.IO.FileStream
Imports System.IO.StreamReader
Imports Common.VB.KollektionenCommon
Imports System.Drawing
Imports ComponentModel
Imports TXTextControl.DocumentServer.Fields
Imports O2S.Components.PDFView4NET
Imports WinArchiv.Util
Imports Common.VB.WinExtensions
Imports Common.VB.NumericExtensions
Imports Common.VB.StringExtensions
Imports Common.VB.DataModificationExtensions
Imports Common.VB.WindowsExtensions
Imports System.IO.Compression


Partial Public Class Main
    Inherits System.Windows.Window

#Region "Private fields"

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Content aufbauen
    ''' </summary>
    ''' <param name="pradtreviewItem">das selektierte TreeViewItem im Overview</param>
    ''' <remarks></remarks>
    Private Sub SetTreeViewData(pradtreviewItem As RadTreeViewItem)
        ' Any exception raised while resolving or displaying the member is caught at the end and
        ' shown through CdMsgBox.ShowErr, so the window stays usable.
        Try

            ' The cast expects the Tag to be a String; any other tag type throws and ends up in
            ' the catch block.
            Dim strSelectedTag As String = CType(pradtreviewItem.Tag, String)
            ' Members are matched by exact GUID string equality with the tag.
            Dim WhereClause As Func(Of ArchivMember, Boolean) = Function(am As ArchivMember) am.GUID = strSelectedTag

            ' zuerst Active Member löschen, da bei neuem ziehen des Nav die alte Selektion noch drin steht
            AppSettings.ActiveMember = Nothing

            ' Content is cleared before anything else. If the tag is set but no member matches, or
            ' the area has no case below, the content area stays empty and no EmptyScreen is
            ' shown.
            borContent.Child = Nothing
            ' A node without a GUID, such as an area root with a null or empty tag, shows the
            ' EmptyScreen and skips the lookup.
            If String.IsNullOrEmpty(strSelectedTag) Then
                borContent.Child = New EmptyScreen
                Return
            End If

            ' den entsprechenden Archiv member aus der ObservableColection suchen
            Dim AktiverArchivMember As ArchivMember = AppSettings.ArchivMembers.FirstOrDefault(WhereClause)

            ' When no ArchivMember carries the GUID, nothing further happens: no content, no child
            ' rebuild and no toolbar change.
            If IsNothing(AktiverArchivMember) = False Then
                ' Every case follows the same order: an optional rebuild of the node's children,
                ' then the area's display action, then SetToolbar for that area. Only Notizen,
                ' Bilder, Mails, Briefe, SprachNotizen, Bautagebücher and both Kategorien areas
                ' rebuild children.
                Select Case AktiverArchivMember.BereichDetail
                    Case BereichDetail.PrjRepDokumente
                        ' Projekt oder RepOrdner, Layout als Doku-Snapshot anzeigen
                        ActionPrjRepDokumente(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.PrjRepDokumente)
                    ' The children are rebuilt before the data is loaded, so the tree already
                    ' reflects the current members when the content appears.
                    Case BereichDetail.Notizen
                        ' die sichtbaren und invesibel Items für Notizen einstellen und set expanded
                        SetTreeViewSubItems(AktiverArchivMember, pradtreviewItem)
                        ' Daten anzeigen (dir nach Ext) in Data Grid laden 
                        ActionNotizen(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.Notizen)
                    Case BereichDetail.Bilder
                        SetTreeViewSubItems(AktiverArchivMember, pradtreviewItem)
                        ' Daten anzeigen (dir nach Ext) in Data Grid laden
                        ActionBilder(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.Bilder)
                    Case BereichDetail.Mails
                        SetTreeViewSubItems(AktiverArchivMember, pradtreviewItem)
                        ' Daten anzeigen (dir nach Ext) in Data Grid laden
                        ActionMails(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.Mails)
                    Case BereichDetail.Briefe
                        SetTreeViewSubItems(AktiverArchivMember, pradtreviewItem)
                        ' Daten anzeigen (dir nach Ext) in Data Grid laden
                        ActionBriefe(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.Briefe)

                    ' Telefon notes, visits, OP, DokuApp, CAD and Verlauf keep their existing
                    ' child nodes and only load content.
                    Case BereichDetail.TelefonNotizen
                        ' Daten anzeigen (dir nach Ext) in Data Grid laden
                        ActionTelefonate(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.TelefonNotizen)

                    Case BereichDetail.Besuche
                        ' Daten anzeigen (dir nach Ext) in Data Grid laden
                        ActionBesuche(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.Besuche)

                    Case BereichDetail.SprachNotizen
                        ' untere ebene einfügen und set expanded
                        SetTreeViewSubItems(AktiverArchivMember, pradtreviewItem)
                        ' Daten anzeigen (dir nach Ext) in Data Grid laden
                        ActionSprachnotizen(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.SprachNotizen)

                    ' Within OP, a member whose DokuTyp equals OPOrdner(3) is shown by
                    ' ActionOPDokumente and every other OP member by ActionOP. Both branches use
                    ' the same OP toolbar.
                    Case BereichDetail.OP
                        Select Case AktiverArchivMember.DokuTyp
                            Case OPOrdner(3)
                                ' Daten anzeigen (dir nach Ext) in Data Grid laden
                                ActionOPDokumente(AktiverArchivMember, pradtreviewItem)
                            Case Else
                                ' Daten anzeigen (dir nach Ext) in Data Grid laden
                                ActionOP(AktiverArchivMember, pradtreviewItem)
                        End Select
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.OP)
                    Case BereichDetail.Bautagebücher
                        ' Daten anzeigen (dir nach Ext) in Data Grid laden
                        SetTreeViewSubItems(AktiverArchivMember, pradtreviewItem)
                        ActionBautagebücher(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.Bautagebücher)

                    Case BereichDetail.DokuApp
                        ' Daten anzeigen (dir nach Ext) in Data Grid laden
                        ActionDokuApp(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.DokuApp)

                    Case BereichDetail.CAD
                        ' Daten anzeigen (dir nach Ext) in Data Grid laden
                        ActionCAD(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.CAD)

                    Case BereichDetail.Verlauf
                        ' Daten anzeigen (dir nach Ext) in Data Grid laden
                        ActionVerlauf(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.Verlauf)

                    ' Both category areas rebuild children and call the same ActionKategorien.
                    ' Only the toolbar passed to SetToolbar differs.
                    Case BereichDetail.KategorienDokument
                        SetTreeViewSubItems(AktiverArchivMember, pradtreviewItem)
                        ActionKategorien(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.KategorienDokument)

                    Case BereichDetail.KategorienTaetigkeit
                        SetTreeViewSubItems(AktiverArchivMember, pradtreviewItem)
                        ActionKategorien(AktiverArchivMember, pradtreviewItem)
                        ' Toolbar spezifisch zusammenstellen
                        SetToolbar(BereichDetail.KategorienTaetigkeit)

                End Select
            End If

        Catch ex As Exception
            ' Errors from any area action or toolbar setup surface here, after
            ' AppSettings.ActiveMember has already been reset to Nothing.
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the object count into the header TextBlock, replacing any earlier count. Root nodes
    ''' use parentheses and nested nodes use brackets. Example: root "Bilder (4)" with count 9
    ''' becomes "Bilder (9)"; nested "Projekt 12 [2]" with 7 becomes "Projekt 12 [7]".
    ''' </summary>
    Private Sub SetTreeViewItemObjectsCount(pradtviSelected As RadTreeViewItem, pintObjectsCount As Integer)
        ' hängt eine Klammer (object.Count) hinter den Treeview Header
        Dim IsRoot As Boolean = IsNothing(Telerik.Windows.Controls.ParentOfTypeExtensions.GetVisualParent(Of RadTreeViewItem)(pradtviSelected))
        ' A node counts as root when no RadTreeViewItem exists above it in the visual tree.
        Dim openChar As String = If(IsRoot, "(", "[")
        Dim closeChar As String = If(IsRoot, ")", "]")
        ' The first TextBlock found among the item's children is taken as the header. Without one
        ' the method leaves the header unchanged.
        Dim txtBlock As TextBlock = pradtviSelected.FindChildByType(Of TextBlock)()
        If IsNothing(txtBlock) Then Return

        ' A null Text is treated as empty, so the result is just the count, e.g. " (3)".
        Dim s As String = If(txtBlock.Text, String.Empty)
        ' Only the first opening and first closing character are located. The old count is
        ' stripped only when the closing one comes after the opening one.
        Dim start As Integer = s.IndexOf(openChar)
        Dim [end] As Integer = s.IndexOf(closeChar)

        If start >= 0 And [end] > start Then
            ' Everything from the opening character onward is removed and trailing spaces are
            ' trimmed, so the single space added below does not pile up on repeated calls.
            s = s.Substring(0, start).TrimEnd()
        End If

        ' A header without a previous count simply gets one appended: "Briefe" with 0 becomes
        ' "Briefe (0)".
        s &= " " & openChar & pintObjectsCount.ToString() & closeChar

        txtBlock.Text = s
    End Sub

    ''' <summary>
    ''' TreeViewItems eines selektierten TreeViewNode erzeugen 
    ''' </summary>
    ''' <param name="pArchivMember"></param>
    ''' <param name="pradtviSelected"></param>
    ''' <remarks></remarks>
    Private Sub SetTreeViewSubItems(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)
        ' Rebuilds the child nodes of an area node from the archive members, then selects and
        ' expands that node. A member with an empty FullPath returns at once and leaves the
        ' existing children untouched.
        Try
            ' Directory bei erstmaligem Selektieren erstellen
            If pArchivMember.FullPath = String.Empty Then Return
            ' The member's folder is created on first selection, so a new archive area exists on
            ' disk before its children are built.
            If Not Directory.Exists(pArchivMember.FullPath) Then Directory.CreateDirectory(pArchivMember.FullPath)

            ' alle Member aus dem ObservableCollection für den Tree entfernen
            RemoveArchivMembersFromTreeViewItem(pradtviSelected)

            ' Die Event-Handler aus den Childrens tree entfernen
            For Each radtviTemp As RadTreeViewItem In pradtviSelected.Items
                ' Handlers are detached before the items are cleared, so discarded nodes no longer
                ' call back into this window. Detaching a handler that was never attached has no
                ' effect.
                RemoveHandler radtviTemp.Selected, AddressOf Evt_radtreViewItem_Selected
            Next

            ' The old children are removed and then recreated by AddArchivMembersToTreeViewItem;
            ' the selection handlers are attached only to these new items.
            pradtviSelected.Items.Clear()

            ' alle Member aus dem ObservableCollection für den Tree hinzufügen
            AddArchivMembersToTreeViewItem(pArchivMember, pradtviSelected)

            ' Die Event-Handler in den Childrens tree hinzufügen
            For Each radtviTemp As RadTreeViewItem In pradtviSelected.Items
                ' Each new child is wired to Evt_radtreViewItem_Selected, so selecting it runs
                ' SetTreeViewData again for that child's GUID.
                AddHandler radtviTemp.Selected, AddressOf Evt_radtreViewItem_Selected
            Next

            ' Treeview erweitern
            pradtviSelected.IsSelected = True
            ' The Expanded handler is detached while IsExpanded is set from code, so this
            ' programmatic expansion does not trigger Evt_radtreitmParent_Expanded. It is
            ' reattached afterwards for user expansions.
            RemoveHandler pradtviSelected.Expanded, AddressOf Evt_radtreitmParent_Expanded
            pradtviSelected.IsExpanded = True
            AddHandler pradtviSelected.Expanded, AddressOf Evt_radtreitmParent_Expanded

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the history grid for a member from stored activities plus archive files in its
    ''' folder, sorted newest first. The wait cursor is reset in Finally, even when loading fails.
    ''' </summary>
    Private Sub SetVerlaufSource(pArchivMember As ArchivMember)
        Try
            Cursor = Cursors.Wait

            Dim strDokuTypLowered As String = pArchivMember.DokuTyp

            Dim mlstTätigkeiten As New List(Of Tätigkeit)

            ' The query depends on the member's flags. With neither project nor repair and no
            ' number, all activities of the current customer are loaded. A project with a number
            ' loads that project's activities and a repair with a number loads the repair's. Any
            ' other combination loads none, so only scanned files appear.
            If Not pArchivMember.Projekt And
               Not pArchivMember.Reparatur And
               IsNothing(pArchivMember.PrjRepNr) Then

                ' Each call receives mlstTätigkeiten as its target list and passes the customer
                ' number from AppSettings.Kunde. Only the two flags and the number differ between
                ' the branches.
                ProjektData.GetDataTätigkeiten(False, False, Nothing, mlstTätigkeiten, AppSettings.Kunde.KundenNr, "", "", -1, "")

            ElseIf pArchivMember.Projekt And
                   Not pArchivMember.Reparatur And
                   IsNothing(pArchivMember.PrjRepNr) = False Then

                ProjektData.GetDataTätigkeiten(True, False, Nothing, mlstTätigkeiten, AppSettings.Kunde.KundenNr, pArchivMember.PrjRepNr, "", -1, "")

            ElseIf Not pArchivMember.Projekt And
                   pArchivMember.Reparatur And
                   IsNothing(pArchivMember.PrjRepNr) = False Then

                ProjektData.GetDataTätigkeiten(False, True, Nothing, mlstTätigkeiten, AppSettings.Kunde.KundenNr, pArchivMember.PrjRepNr, "", -1, "")

            End If


            ' zu Archivieren Files in der Liste ergänzen


            Dim lstDocuInfo As New List(Of WinArchivData.DocuInfo)()
            ' das Datum Holen, gemeinsamer Code mit der aktualisierung des Navigators!
            Dim strPath As String = pArchivMember.FullPath
            Dim listFileInfo As List(Of FileInfo) = New List(Of FileInfo)()
            ' The whole folder tree of the member is scanned with BereichDetail.Alle, and the
            ' found files are collected in listFileInfo.
            ScanDirectories.StartScan(strPath, BereichDetail.Alle, listFileInfo, Nothing)

            For Each fi As FileInfo In listFileInfo

                ' Käsedatum vor den Firmenstichtag? 
                If AppSettings.EinstellungenFirma.Stichtag.HasValue AndAlso fi.LastWriteTime < AppSettings.EinstellungenFirma.Stichtag Then
                    Continue For
                End If
                Dim added As Boolean = False
                Dim Columnameh As String = String.Empty
                ' FileInfo.Extension includes the dot and is upper-cased, so "scan.jpg" is looked
                ' up as ".JPG". The first list that contains it wins, checked in the order
                ' Notizen, Bilder, Mails, Briefe, Sprachnotizen. Images and letters get an empty
                ' title, and files matching no list are dropped.
                If Array.IndexOf(GlobalSettings.ExtensionsNotizen, fi.Extension.ToUpper()) >= 0 Then
                    Columnameh = "Notizen"
                    added = True
                ElseIf Array.IndexOf(GlobalSettings.ExtensionsBilder, fi.Extension.ToUpper()) >= 0 Then
                    Columnameh = String.Empty
                    added = True
                ElseIf Array.IndexOf(GlobalSettings.ExtensionsMails, fi.Extension.ToUpper()) >= 0 Then
                    Columnameh = "Mail"
                    added = True
                ElseIf Array.IndexOf(GlobalSettings.ExtensionsBriefe, fi.Extension.ToUpper()) >= 0 Then
                    Columnameh = String.Empty
                    added = True

                ElseIf Array.IndexOf(GlobalSettings.ExtensionsSprachnotizen, fi.Extension.ToUpper()) >= 0 Then
                    Columnameh = "Sprachnotiz"
                    added = True
                End If

                If added Then

                    ' Each accepted file becomes an activity holding the full path and creation
                    ' time. Its employee is the fixed text "unbekannt".
                    mlstTätigkeiten.Add(New Tätigkeit With
                                             {
                                                 .Titel = Columnameh,
                                                 .DateiName = fi.FullName,
                                                 .Datum = fi.CreationTime,
                                                 .Mitarbeiter = "unbekannt"
                                             })

                End If

            Next
            ' Stored activities and files are merged in one order by date, newest first.
            ' OrderByDescending is stable, so at equal dates the stored activities stay ahead of
            ' the files.
            mlstTätigkeiten = mlstTätigkeiten.OrderByDescending(Function(t) t.Datum).ToList

            ' Each activity is wrapped in a VerlaufViewModel in the sorted order.
            Dim moblVerlaufViewModel = New ObservableCollection(Of VerlaufViewModel)
            mlstTätigkeiten.ForEach(Sub(tätig)

                                        ' The view model shows the activity itself (title, file, date, employee).
                                        Dim verlaufVM = New VerlaufViewModel(tätig)
                                        moblVerlaufViewModel.Add(verlaufVM)

                                    End Sub)

            ' The grid's ItemsSource is replaced as a whole, so earlier history entries are not
            ' kept.
            _VerlaufUserCtrl.radgrdVerlauf.ItemsSource = moblVerlaufViewModel

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        Finally
            Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Bereiche in der Verlauf anzeigeen, welche der Task-bereich entsprechen 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetVisibiltyProjektSubItems()
        ' Shows or hides the children of the area nodes according to the project or repair number
        ' stored in the selected overview node's Tag. Nothing happens without a selection or when
        ' the Tag is Nothing.
        Dim radtreviSelected As RadTreeViewItem
        Dim PrjRepNr As String
        Try
            ' got tree view item
            If (radtreÜbersicht.SelectedItems.Count > 0) Then
                radtreviSelected = CType(radtreÜbersicht.SelectedItem, RadTreeViewItem)
                If IsNothing(radtreviSelected.Tag) Then Return
                ' Get Projektnummer
                PrjRepNr = CType(radtreviSelected.Tag, String)

                ' Only these ten area nodes are filtered. Children of CAD, DokuApp and the
                ' category nodes keep their visibility.
                Dim ohne_ParentList As List(Of RadTreeViewItem) = New List(Of RadTreeViewItem)()
                ohne_ParentList.Add(radtreitmNotizen)
                ohne_ParentList.Add(radtreitmBilder)
                ohne_ParentList.Add(radtreitmMail)
                ohne_ParentList.Add(radtreitmBriefe)
                ohne_ParentList.Add(radtreitmBautagebücher)
                ohne_ParentList.Add(radtreitmTelefonNotizen)
                ohne_ParentList.Add(radtreitmBesuche)
                ohne_ParentList.Add(radtreitmSprachnotizen)
                ohne_ParentList.Add(radtreitmOP)
                ohne_ParentList.Add(radtreitmVerlauf)
                For Each radtviParent As RadTreeViewItem In ohne_ParentList

                    For Each radtviTemp As RadTreeViewItem In radtviParent.Items
                        ' The tag "*" shows every child, collapsed.
                        If PrjRepNr = "*" Then
                            radtviTemp.Visibility = Visibility.Visible
                            radtviTemp.IsExpanded = False
                        Else
                            ' Otherwise the child's GUID is looked up in ArchivMembers and the
                            ' first match decides: the same PrjRepNr shows it collapsed, anything
                            ' else hides it. For example, with "4711" selected a child of member
                            ' "4712" is collapsed. A child whose GUID matches no member keeps its
                            ' current visibility.
                            Dim strGuid As String = CType(radtviTemp.Tag, String)

                            For Each am As ArchivMember In AppSettings.ArchivMembers
                                If am.GUID = strGuid Then

                                    If am.PrjRepNr = PrjRepNr Then
                                        radtviTemp.Visibility = Visibility.Visible
                                        radtviTemp.IsExpanded = False
                                        ' Exit For leaves only the search through ArchivMembers;
                                        ' the loop over the children continues.
                                        Exit For
                                    Else
                                        radtviTemp.Visibility = Visibility.Collapsed
                                        Exit For
                                    End If

                                End If
                            Next

                        End If

                        ' GUID aus dem Child holen und nachschauen ob der PrjRep übereinstimmt

                    Next

                Next
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Runs the start action configured in AppSettings.StartAktion and returns a number. For a mail
    ''' import that is the count of imported mails, or the non-zero ErrorCode. It is 0 after the
    ''' folder dialog or for any other action, and -1 when an exception occurred.
    ''' </summary>
    Public Function StartAktionAusfuehren() As Integer
        Dim AnzNewMails As Integer = -1
        Try
            ' The stored setting is converted to the Aktionen enum. A value outside the named
            ' cases falls to Case Else and returns 0.
            Dim StartAktion As AppSettings.Aktionen = CType(AppSettings.StartAktion, AppSettings.Aktionen)
            Select Case StartAktion
                Case AppSettings.Aktionen.MailAutoImport
                    Dim mailOrdner As New MailAutoImportWinArchiv
                    Dim result As CommonWinArchiv.Classes.MailImportResult
                    ' Customer type and number, and project/repair prefix and default number, are
                    ' each joined without a separator before being passed to the import.
                    result = mailOrdner.Start(AppSettings.DataAccess, AppSettings.KundeLieferantInteressent & AppSettings.KundeLieferantInteressentNr, AppSettings.ProjektReparatur & AppSettings.DefaultPrjNr, AppSettings.MailUeberwachungBenutzerSpez)
                    ' Example: ErrorCode 0 with three imported mails returns 3.
                    If result.ErrorCode = 0 Then
                        AnzNewMails = result.ImportedMails.Count
                    Else
                        AnzNewMails = result.ErrorCode
                    End If
                Case AppSettings.Aktionen.MailOrdnerAuswahl
                    Dim mailOrdnerService As New CommonWinArchiv.Classes.MailOrdnerService(AppSettings.DataAccess, AppSettings.ComputerUser, AppSettings.MailUeberwachungBenutzerSpez)
                    Dim VmOutlookFolder As New CommonWinArchiv.ViewModels.OutlookPostfächerViewModel(mailOrdnerService)
                    VmOutlookFolder.AnzeigenSpalteAnzeigen = True
                    ' ShowDialog blocks until the mailbox window is closed. Its result is ignored
                    ' and the action returns 0.
                    Dim vOutlookPostfächer As New CommonWinArchiv.Views.OutlookPostfächer : vOutlookPostfächer.DataContext = VmOutlookFolder : vOutlookPostfächer.ShowDialog()
                    AnzNewMails = 0
                Case Else
                    AnzNewMails = 0
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
        Return AnzNewMails
    End Function

    ''' <summary>
    ''' Opens Windows Explorer on the folder of the archive member behind the selected child of the
    ''' active area's node. Any missing link in that chain ends the method silently.
    ''' </summary>
    Private Sub ToolbarExplorer()
        Try

            Dim radTviChild As RadTreeViewItem = Nothing
            Dim radTviParrent As RadTreeViewItem = Nothing

            ' Areas without a case here, such as OP, Verlauf, TelefonNotizen, Besuche or
            ' KategorienTaetigkeit, leave both nodes Nothing, so no folder is opened.
            Select Case AppSettings.ActitveBereich

                Case BereichDetail.Notizen
                    radTviParrent = radtreitmNotizen
                    radTviChild = GetSelectedTreeViewItem(radTviParrent)

                Case BereichDetail.Bilder
                    radTviParrent = radtreitmBilder
                    radTviChild = GetSelectedTreeViewItem(radTviParrent)

                Case BereichDetail.Briefe
                    radTviParrent = radtreitmBriefe
                    radTviChild = GetSelectedTreeViewItem(radTviParrent)

                Case BereichDetail.SprachNotizen
                    radTviParrent = radtreitmSprachnotizen
                    radTviChild = GetSelectedTreeViewItem(radTviParrent)


                Case BereichDetail.Mails
                    radTviParrent = radtreitmMail
                    radTviChild = GetSelectedTreeViewItem(radTviParrent)


                Case BereichDetail.Bautagebücher
                    radTviParrent = radtreitmBautagebücher
                    radTviChild = GetSelectedTreeViewItem(radTviParrent)


                Case BereichDetail.KategorienDokument

                    'Kategorien ohne SubItems im TreeView
                    radTviParrent = _KategorieSelectedTreeViewItem
                    ' Categories have no child nodes in the tree, so the remembered category node
                    ' serves as both parent and selected child.
                    radTviChild = _KategorieSelectedTreeViewItem

                Case BereichDetail.CAD
                    radTviParrent = radtreitmCAD
                    radTviChild = GetSelectedTreeViewItem(radTviParrent)

                Case BereichDetail.DokuApp
                    radTviParrent = radtreitmDokuApp
                    radTviChild = GetSelectedTreeViewItem(radTviParrent)

            End Select


            ' Explorer opens only when both the area node and a selected child were found.
            If IsNothing(radTviParrent) = False AndAlso IsNothing(radTviChild) = False Then


                Dim sSearchTag As String = CType(radTviChild.Tag, String)
                Dim sFolder As String

                ' A child without a GUID tag, or one whose GUID matches no ArchivMember, ends the
                ' method without a message.
                If String.IsNullOrEmpty(sSearchTag) Then Return
                Dim WhereClause As Func(Of ArchivMember, Boolean) = Function(am As ArchivMember) am.GUID = sSearchTag
                Dim AktiverArchivMember As ArchivMember = AppSettings.ArchivMembers.FirstOrDefault(WhereClause)

                ' ArchivMember mit strSelectedTag in der lstView suchen
                If IsNothing(AktiverArchivMember) Then Return
                sFolder = AktiverArchivMember.FullPath
                ' The folder is wrapped in quotes so that Explorer receives a path containing
                ' spaces as a single argument.
                System.Diagnostics.Process.Start("explorer", """" & sFolder & """")
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

#End Region

End Class
