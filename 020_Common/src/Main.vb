' Builds the archive tree for the logged-in customer, filling the fixed category parents (notes,
' phone notes, voice notes, pictures, mails, letters, site diaries, visits, open items, CAD, app
' documents, history) and the user-defined category items in _TreeViewItemsKategorien.
' LoadProjekte first clears the overview list and, if asked, every category parent. It then adds
' one "without project" child per category and one child per project or repair order. Counts come
' from folder scans, database reads or an in-memory activity list. Each child gets a fresh GUID in
' its Tag and an ArchivMember with the same GUID in AppSettings.ArchivMembers, which is how a
' selected node is tied to its path and category. Running totals live in Static locals and survive
' between calls until pbolResetTotal resets them; at the end they are written into the parents'
' headers.
Imports System.Windows
Imports Common.Const
Imports Common.Const.Standard
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports Common.VB.Dialogs.CdMsgBox
Imports Common.VB.Tools
Imports MsgReader.Outlook
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports WinArchivData

Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' Lade eine Liste von Projekte/Aufträge in die TreeViewItems
    ''' </summary>
    ''' <param name="pstrSelect">P = Projekte, R =Reparaturen </param>
    ''' <param name="pstrPrjRepNr">nur einen bestimmten Projekt/Auftrag laden (optional)</param>
    Private Sub LoadProjekte(ByVal pstrSelect As String, ByVal pstrPrjRepNr As String, pbolResetTotal As Boolean, Optional pbolClear As Boolean = True)
        ' Collects error text from the data calls. It is checked after the phone-note reads and
        ' again after the project list is loaded, and it is cleared before that load so an earlier
        ' phone-note error does not stop the project part.
        Dim strErrorMessage As String = ""

        ' Working items shared by the sections below. Each section assigns a new RadTreeViewItem
        ' before filling it, so one item instance never ends up under two parents.
        Dim radtreitmPrjRep = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmPrjRep2 = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmNotizen2 = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmBilder2 = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmBriefe2 = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmBautagebücher2 = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmBesuche2 = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmMail2 = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmSprachnotizen2 = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmTelefonNotizen2 = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmOP2 = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmCAD2 = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmDokuApp2 = New RadTreeViewItem With {.FontSize = 13}
        Dim radtreitmVerlauf2 = New RadTreeViewItem With {.FontSize = 13}

        ' Static locals in an instance method keep their values per window instance across calls.
        ' A call with pbolResetTotal False adds to what earlier calls counted. For example, a "P"
        ' call that finds 3 notes and then an "R" call that finds 2 leaves intTotalNotiz at 5, and
        ' 5 is what the Notizen parent shows.
        Static intTotalNotiz As Integer = 0
        Static intTotalMail As Integer = 0
        Static intTotalBilder As Integer = 0
        Static intTotalTelefonnotizen As Integer = 0
        Static intTotalSprachnotizen As Integer = 0
        Static intTotalBriefe As Integer = 0
        Static intTotalBautagebücher As Integer = 0
        Static intTotalBesuche As Integer = 0
        Static intTotalCADs As Integer = 0
        Static intTotalOPs As Integer = 0
        Static intTotalDokuApp As Integer = 0

        Try
            ' Resetting is the only place where the counters go back to zero. Callers that load
            ' projects and then repair orders into the same tree must reset only on the first of
            ' the two calls, or the first set of totals is lost.
            If pbolResetTotal Then
                intTotalNotiz = 0
                intTotalMail = 0
                intTotalBilder = 0
                intTotalTelefonnotizen = 0
                intTotalSprachnotizen = 0
                intTotalBriefe = 0
                intTotalBautagebücher = 0
                intTotalBesuche = 0
                intTotalCADs = 0
                intTotalOPs = 0
                intTotalDokuApp = 0

                ' Rebuilds the per-category helper list with one zero entry per user-defined
                ' category item, matched by the item's Name. Without a reset the existing list is
                ' kept and its totals keep growing, the same as the Static counters.
                listTreeViewItemsKategorienHelper = New List(Of TreeViewItemsKategorienHelper) ' liste refresh
                For Each radtreeitm As RadTreeViewItem In _TreeViewItemsKategorien
                    listTreeViewItemsKategorienHelper.Add(New TreeViewItemsKategorienHelper With {.TreeViewItemName = radtreeitm.Name, .Total = 0})
                Next
            End If

            ' Only the overview list for the requested kind is emptied: "P" clears the project
            ' overview, "R" clears the order overview. The other list stays as it is, so both
            ' lists can be filled by separate calls.
            If pstrSelect = "P" Then
                radtreitmÜbersichtProjekte.Items.Clear() ' Liste leeren
            ElseIf pstrSelect = "R" Then
                radtreitmÜbersichtAufträge.Items.Clear() ' Liste leeren
            End If

            ' With pbolClear False the category parents keep their children, and the children
            ' added below are appended to the existing ones. The non-project section, the history
            ' item and the user-category "without project" items are also skipped in that case,
            ' because they are only built inside the pbolClear branches.
            If pbolClear Then
                'alle Parents-Items clearens, wenn es Parent sind
                radtreitmNotizen.Items.Clear()
                radtreitmTelefonNotizen.Items.Clear()
                radtreitmSprachnotizen.Items.Clear()
                radtreitmOP.Items.Clear()
                radtreitmBilder.Items.Clear()
                radtreitmMail.Items.Clear()
                radtreitmBriefe.Items.Clear()
                radtreitmBautagebücher.Items.Clear()
                radtreitmBesuche.Items.Clear()
                radtreitmCAD.Items.Clear()
                radtreitmDokuApp.Items.Clear()
                radtreitmVerlauf.Items.Clear()

                ' The user-defined category parents are emptied the same way as the fixed ones, so
                ' the per-project items added later start from an empty list.
                For Each radtreeitm As RadTreeViewItem In _TreeViewItemsKategorien
                    radtreeitm.Items.Clear()
                Next

            End If

            ' Shared count variable reused by most sections. Each section overwrites it before
            ' reading it, so a value never carries over from one category to the next.
            Dim intFilesFound As Integer = 0
            ' danach nicht projektbezogene einfügen
            Dim strKundeNrNPE As String = AppSettings.KundeLieferantInteressent & AppSettings.KundeLieferantInteressentNr

            'alle TreeViewItemsKategorien nach Dateien mit diesem Bereichdetail durchsuchen
            'TreeView definiert: Query, oder /Query|Subn/ oder /Query/subn
            Dim eKategorieArt = ArchivKategorie.EnumKategorieArt.Alle ' Liste der Projektkategorien laden
            ' All archive categories, of every kind, are read once here. Each section then picks
            ' its category with FirstOrDefault, either by internal category or by the tree item
            ' GUID.
            Dim listArchivKategorien As List(Of ArchivKategorie) = ProjektData.GetArchivKategorien(eKategorieArt, "")

            ' The non-project items are only built when the tree was cleared. Otherwise a second
            ' call would add another "ohne Projektzuordnung" child to each parent.
            If pbolClear Then
                ' The "without project" entries are only added when no single project or order was
                ' requested. A targeted reload therefore leaves them out.
                If pstrPrjRepNr = String.Empty Then

                    '#### Notizen ohne Projektzuordnung ####
                    radtreitmNotizen2 = New RadTreeViewItem
                    With radtreitmNotizen2
                        ' The new GUID goes both into the item's Tag and into the ArchivMember
                        ' below. That shared string is the only link between the visible node and
                        ' its path, category and area data.
                        Dim radtreitmNotizGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                        .Tag = radtreitmNotizGuid.ToString ' G-u-i-d in Tag speichern!
                        ' FirstOrDefault returns Nothing when no category has the Notiz internal
                        ' kind. The ArchivMember is then stored with a Nothing Kategorie, unlike
                        ' the user-category items further down, which fall back to a new empty
                        ' ArchivKategorie.
                        Dim radtreitmNotizArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Notiz)
                        ' An empty project argument gives the customer's notes folder without a
                        ' project part, as the trailing comment shows. The per-project sections
                        ' pass the P/R prefix plus the project number instead.
                        Dim radtreitmNotizPath = ProjektData.GetSearchPath(strKundeNrNPE, "",
                            ArchivKategorie.EnumInterneKategorie.Notiz) ' "JOB\AAA\NPEJOB0 - XXXXXXX\Notizen\"
                        ' The number of files found in that folder becomes both the count shown in
                        ' the header and the amount added to the running total for the Notizen
                        ' parent.
                        intFilesFound = ScanDirectories.StartScan(radtreitmNotizPath, GlobalSettings.BereichDetail.Notizen,
                            Nothing, Nothing)
                        ' Only positive results are added to the total, so a zero or negative
                        ' return from the scan leaves the total unchanged.
                        If intFilesFound > 0 Then intTotalNotiz += intFilesFound
                        Dim lstTätigkeitenNotizen = New List(Of Tätigkeit)
                        ' The header shows this item's own count in square brackets, for example
                        ' "ohne Projektzuordnung [4]". The parent's total is set separately at the
                        ' end of the method.
                        .Header = "ohne Projektzuordnung [" & intFilesFound.ToString & "]"
                        ' Projekt and Reparatur are both False and PrjRepNr is Nothing. This is
                        ' what marks the entry as the customer-level, non-project view of that
                        ' area.
                        AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmNotizGuid.ToString,
                                                      .BereichDetail = GlobalSettings.BereichDetail.Notizen, .Projekt = False,
                                                      .Reparatur = False, .PrjRepNr = Nothing, .FullPath = radtreitmNotizPath, .Kategorie = radtreitmNotizArchivKategorieType})
                        .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                        .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                    End With
                    'Notizen Eintrag definieren
                    AddHandler radtreitmNotizen2.Selected, AddressOf Evt_radtreViewItem_Selected
                    ' The item is attached to the fixed Notizen parent only after its member
                    ' record exists, so the selection handler never sees a node whose GUID has no
                    ' ArchivMember.
                    radtreitmNotizen.Items.Add(radtreitmNotizen2)


                    '#### Telefonnotiz von Kunde alle ####
                    radtreitmTelefonNotizen2 = New RadTreeViewItem
                    With radtreitmTelefonNotizen2
                        Dim radtreitmTelefonNotizGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                        .Tag = radtreitmTelefonNotizGuid.ToString ' G-u-i-d in Tag speichern!
                        ' Phone notes come from the database, not from a folder. Their path
                        ' therefore stays Nothing and the count is the number of call-list rows
                        ' returned.
                        Dim radtreitmAnruflistArchivKategorieType As ArchivKategorie =
                                listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Telefonnotiz)
                        Dim radtreitmAnruflistPath As String = Nothing
                        'Telefonnotiz aus Datenbank lesen: 0
                        Dim listAnruflisten As List(Of Anrufliste) = ProjektData.GetDataAnrufliste(AppSettings.Kunde.AdressArt & AppSettings.Kunde.KundenNr, "",
                                                                                                   AppSettings.EinstellungenFirma.NurAnrufeMitNotizAnzeigen, AppSettings.EinstellungenFirma.Stichtag, strErrorMessage)
                        ' A read error is shown in a dialog, but processing continues. The header
                        ' then shows whatever count the returned list holds.
                        If Not String.IsNullOrEmpty(strErrorMessage) Then
                            Dim strErr As String = "Fehler beim Lesen der Anruf-Notizen aus der Datenbank"
                            CdMsgBox.ShowMsg(strErr, "Fehlermeldung", strErr & vbCrLf & vbCrLf & strErrorMessage, "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                        End If
                        ' The customer-level read passes the address kind plus the customer number
                        ' and an empty project, filtered by the company settings for "only calls
                        ' with a note" and the cut-off date.
                        Dim intFilesFound3 = listAnruflisten.Count

                        If intFilesFound3 > 0 Then intTotalTelefonnotizen += intFilesFound3
                        .Header = "ohne Projektzuordnung [" & intFilesFound3.ToString & "]"
                        ' FullPath is Nothing for phone notes because there is no folder to
                        ' browse. The member still records the Telefonnotiz category found above.
                        AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmTelefonNotizGuid.ToString,
                                                      .BereichDetail = GlobalSettings.BereichDetail.TelefonNotizen, .Projekt = False,
                                                      .Reparatur = False, .PrjRepNr = Nothing, .FullPath = radtreitmAnruflistPath, .Kategorie = radtreitmAnruflistArchivKategorieType})
                        .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                        .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                    End With
                    'Telefonnotizen Eintrag definieren
                    AddHandler radtreitmTelefonNotizen2.Selected, AddressOf Evt_radtreViewItem_Selected
                    radtreitmTelefonNotizen.Items.Add(radtreitmTelefonNotizen2)

                    '#### OP von Kunde alle ####
                    '[Neu OPs und Allgemein-Zahlungen laden]
                    radtreitmOP2 = New RadTreeViewItem
                    With radtreitmOP2
                        Dim radtreitmOPGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                        .Tag = radtreitmOPGuid.ToString ' G-u-i-d in Tag speichern!
                        ' Open items use an empty new ArchivKategorie rather than a lookup from
                        ' the category list, so this member carries no configured category data.
                        Dim radtreitmOPArchivKategorieType As ArchivKategorie = New ArchivKategorie
                        Dim listOpInfos = New List(Of OPInfo)
                        Dim intFilesFound6 = 0
                        ' Both flags False and empty project arguments request every booking of
                        ' the customer. The count comes back in intFilesFound6, which the header
                        ' and the OP total then use.
                        ProjektData.GetDataOP(False, False, listOpInfos, AppSettings.Kunde.KundenNr, "", "", "", intFilesFound6)
                        If intFilesFound6 > 0 Then intTotalOPs += intFilesFound6
                        ' The header reads "alle Buchungen" instead of "ohne Projektzuordnung"
                        ' because this node lists every booking of the customer, not only those
                        ' without a project.
                        .Header = "alle Buchungen [" & intFilesFound6.ToString & "]"

                        AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmOPGuid.ToString,
                                                      .BereichDetail = GlobalSettings.BereichDetail.OP, .Projekt = False,
                                                      .Reparatur = False, .PrjRepNr = Nothing, .FullPath = Nothing, .Kategorie = radtreitmOPArchivKategorieType})
                        .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                        .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                    End With
                    'OP Eintrag definieren
                    AddHandler radtreitmOP2.Selected, AddressOf Evt_radtreViewItem_Selected
                    radtreitmOP.Items.Add(radtreitmOP2)

                    '#### Bilder: allgemeines [RepNr99999]  ####
                    radtreitmBilder2 = New RadTreeViewItem
                    With radtreitmBilder2
                        Dim radtreitmBilderGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                        .Tag = radtreitmBilderGuid.ToString ' G-u-i-d in Tag speichern!
                        ' Pictures follow the same steps as notes: look up the category, build the
                        ' non-project folder path, scan it, then show and total the count.
                        Dim radtreitmBilderArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Bild)
                        Dim radtreitmBilderPath = ProjektData.GetSearchPath(strKundeNrNPE, "",
                            ArchivKategorie.EnumInterneKategorie.Bild) ' "JOB\AAA\NPEJOB0 - XXXXXXX\Bilder\"
                        intFilesFound = ScanDirectories.StartScan(radtreitmBilderPath, GlobalSettings.BereichDetail.Bilder,
                            Nothing, Nothing)
                        If intFilesFound > 0 Then intTotalBilder += intFilesFound
                        .Header = "ohne Projektzuordnung [" & intFilesFound.ToString & "]"

                        AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmBilderGuid.ToString,
                                                      .BereichDetail = GlobalSettings.BereichDetail.Bilder, .Projekt = False,
                                                      .Reparatur = False, .PrjRepNr = Nothing, .FullPath = radtreitmBilderPath, .Kategorie = radtreitmBilderArchivKategorieType})
                        .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                        .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                    End With
                    'Bilder Eintrag definieren
                    AddHandler radtreitmBilder2.Selected, AddressOf Evt_radtreViewItem_Selected
                    radtreitmBilder.Items.Add(radtreitmBilder2)

                    '#### Mails allgemeines [RepNr99999] ####
                    radtreitmMail2 = New RadTreeViewItem
                    With radtreitmMail2
                        Dim radtreitmMailGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                        .Tag = radtreitmMailGuid.ToString ' G-u-i-d in Tag speichern!
                        Dim radtreitmMailArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Mail)
                        Dim radtreitmMailPath = ProjektData.GetSearchPath(strKundeNrNPE, "",
                            ArchivKategorie.EnumInterneKategorie.Mail) ' "JOB\AAA\NPEJOB0 - XXXXXXX\Mails\"
                        ' Mail files are scanned under the area value for mails. That value is
                        ' also stored as BereichDetail in the member so the viewer knows how to
                        ' treat the files.
                        intFilesFound = ScanDirectories.StartScan(radtreitmMailPath, GlobalSettings.BereichDetail.Mails,
                            Nothing, Nothing)
                        If intFilesFound > 0 Then intTotalMail += intFilesFound
                        .Header = "ohne Projektzuordnung [" & intFilesFound.ToString & "]"

                        AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmMailGuid.ToString,
                                                      .BereichDetail = GlobalSettings.BereichDetail.Mails, .Projekt = False,
                                                      .Reparatur = False, .PrjRepNr = Nothing, .FullPath = radtreitmMailPath, .Kategorie = radtreitmMailArchivKategorieType})
                        .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                        .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                    End With
                    'Mail Eintrag definieren
                    AddHandler radtreitmMail2.Selected, AddressOf Evt_radtreViewItem_Selected
                    radtreitmMail.Items.Add(radtreitmMail2)

                    '#### Sprachnotizen von Kunde alle ####
                    radtreitmSprachnotizen2 = New RadTreeViewItem
                    With radtreitmSprachnotizen2
                        Dim radtreitmSprachnotizenGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                        .Tag = radtreitmSprachnotizenGuid.ToString ' G-u-i-d in Tag speichern!
                        Dim radtreitmSprachnotizArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Sprachnotiz)
                        Dim radtreitmSprachnotizPath = ProjektData.GetSearchPath(strKundeNrNPE, "",
                            ArchivKategorie.EnumInterneKategorie.Sprachnotiz) ' "JOB\AAA\NPEJOB0 - XXXXXXX\Sprachnotizen\"
                        ' Voice notes are also counted from a folder scan, unlike phone notes,
                        ' which are read from the database.
                        intFilesFound = ScanDirectories.StartScan(radtreitmSprachnotizPath, GlobalSettings.BereichDetail.SprachNotizen,
                            Nothing, Nothing)
                        If intFilesFound > 0 Then intTotalSprachnotizen += intFilesFound
                        .Header = "ohne Projektzuordnung [" & intFilesFound.ToString & "]"

                        AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmSprachnotizenGuid.ToString,
                                                      .BereichDetail = GlobalSettings.BereichDetail.SprachNotizen, .Projekt = False,
                                                      .Reparatur = False, .PrjRepNr = Nothing, .FullPath = radtreitmSprachnotizPath, .Kategorie = radtreitmSprachnotizArchivKategorieType})
                        .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                        .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                    End With
                    'Sprachnotizen Eintrag definieren
                    AddHandler radtreitmSprachnotizen2.Selected, AddressOf Evt_radtreViewItem_Selected
                    radtreitmSprachnotizen.Items.Add(radtreitmSprachnotizen2)

                    '#### Brief allgemeines [RepNr99999] ####
                    radtreitmBriefe2 = New RadTreeViewItem
                    With radtreitmBriefe2
                        Dim radtreitmBriefGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                        .Tag = radtreitmBriefGuid.ToString ' G-u-i-d in Tag speichern!
                        Dim radtreitmBriefArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Brief)
                        Dim radtreitmBriefPath = ProjektData.GetSearchPath(strKundeNrNPE, "",
                            ArchivKategorie.EnumInterneKategorie.Brief) ' "JOB\AAA\NPEJOB0 - XXXXXXX\Briefe\"
                        ' Letters without a project are scanned in the customer-level letters
                        ' folder. The result feeds intTotalBriefe just as the per-project letters
                        ' do later.
                        intFilesFound = ScanDirectories.StartScan(radtreitmBriefPath, GlobalSettings.BereichDetail.Briefe,
                            Nothing, Nothing)
                        If intFilesFound > 0 Then intTotalBriefe += intFilesFound
                        .Header = "ohne Projektzuordnung [" & intFilesFound.ToString & "]"

                        AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmBriefGuid.ToString,
                                                      .BereichDetail = GlobalSettings.BereichDetail.Briefe, .Projekt = False,
                                                      .Reparatur = False, .PrjRepNr = Nothing, .FullPath = radtreitmBriefPath, .Kategorie = radtreitmBriefArchivKategorieType})
                        .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                        .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                    End With
                    'Briefe Eintrag definieren
                    AddHandler radtreitmBriefe2.Selected, AddressOf Evt_radtreViewItem_Selected
                    radtreitmBriefe.Items.Add(radtreitmBriefe2)

                    '#### Besuchsberichte allgemeines [RepNr99999] ####
                    radtreitmBesuche2 = New RadTreeViewItem
                    With radtreitmBesuche2
                        Dim radtreitmBesucheGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                        .Tag = radtreitmBesucheGuid.ToString ' G-u-i-d in Tag speichern!
                        Dim radtreitmBesucheArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Besuch)
                        ' Visits have no folder. They are counted from activity records, so the
                        ' member's FullPath stays Nothing.
                        Dim radtreitmBesuchePath As String = Nothing
                        ' gibt es nicht!
                        Dim listTätigkeit = New List(Of Tätigkeit)
                        ' The code reads intFilesFound2 after GetDataTätigkeiten returns and uses
                        ' it as the visit count for the header and the total.
                        Dim intFilesFound2 As Integer = 0

                        'vergleiche Englisch: Besuch | Besichtigung; Besuch = alle Tätigkeiten
                        'Lesen aus Tabelle Tätigkeit
                        Dim arrCategoryTypes As New List(Of ArchivKategorie.EnumInterneKategorie) From {
                                                                ArchivKategorie.EnumInterneKategorie.Besuch}

                        ' Tätigkeiten ohne Projektzuordnung
                        If Not String.IsNullOrEmpty(pstrPrjRepNr) Then
                            If pstrPrjRepNr.StartsWith("P") Then
                                ProjektData.GetDataTätigkeiten(True, False, arrCategoryTypes, listTätigkeit, AppSettings.Kunde.KundenNr, pstrPrjRepNr.Substring(1), "", intFilesFound2, "")
                            ElseIf pstrPrjRepNr.StartsWith("R") Then
                                ProjektData.GetDataTätigkeiten(False, True, arrCategoryTypes, listTätigkeit, AppSettings.Kunde.KundenNr, pstrPrjRepNr.Substring(1), "", intFilesFound2, "")
                            End If
                        Else
                            ' With no project number, both project and repair flags are False and
                            ' the project argument is empty. The activity query is limited to the
                            ' Besuch internal category through arrCategoryTypes.
                            ProjektData.GetDataTätigkeiten(False, False, arrCategoryTypes, listTätigkeit, AppSettings.Kunde.KundenNr, "", "", intFilesFound2, "")
                        End If
                        ' As with the file counts, only a positive visit count is added to
                        ' intTotalBesuche.
                        If intFilesFound2 > 0 Then
                            intTotalBesuche += intFilesFound2
                        End If
                        .Header = "ohne Projektzuordnung [" & intFilesFound2.ToString & "]"
                        AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmBesucheGuid.ToString,
                                                      .BereichDetail = GlobalSettings.BereichDetail.Besuche, .Projekt = False,
                                                      .Reparatur = False, .PrjRepNr = Nothing, .FullPath = radtreitmBesuchePath, .Kategorie = radtreitmBesucheArchivKategorieType})
                        .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                        .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                    End With
                    'Besuche Eintrag definieren
                    AddHandler radtreitmBesuche2.Selected, AddressOf Evt_radtreViewItem_Selected
                    radtreitmBesuche.Items.Add(radtreitmBesuche2)


                    '#### CAD allgemeines [RepNr99999] ####
                    radtreitmCAD2 = New RadTreeViewItem
                    With radtreitmCAD2
                        Dim radtreitmCADGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                        .Tag = radtreitmCADGuid.ToString ' G-u-i-d in Tag speichern!
                        ' CAD drawings without a project are scanned like the other folder-based
                        ' areas. Their count goes into intTotalCADs.
                        Dim radtreitmCADArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.CAD)
                        Dim radtreitmCADPath = ProjektData.GetSearchPath(strKundeNrNPE, "",
                                                                         ArchivKategorie.EnumInterneKategorie.CAD) ' "JOB\AAA\NPEJOB0 - XXXXXXX\CAD\"
                        intFilesFound = ScanDirectories.StartScan(radtreitmCADPath, GlobalSettings.BereichDetail.CAD,
                            Nothing, Nothing)
                        If intFilesFound > 0 Then intTotalCADs += intFilesFound
                        .Header = "ohne Projektzuordnung [" & intFilesFound.ToString & "]"

                        AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmCADGuid.ToString,
                                                      .BereichDetail = GlobalSettings.BereichDetail.CAD, .Projekt = False,
                                                      .Reparatur = False, .PrjRepNr = Nothing, .FullPath = radtreitmCADPath, .Kategorie = radtreitmCADArchivKategorieType})
                        .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                        .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                    End With
                    'CADs Eintrag definieren
                    AddHandler radtreitmCAD2.Selected, AddressOf Evt_radtreViewItem_Selected
                    radtreitmCAD.Items.Add(radtreitmCAD2)

                End If

                ' Jetzt noch Menüpunkt Verlauf einfügen!
                '#### Verlauf allgemeines [RepNr99999] ####
                radtreitmVerlauf2 = New RadTreeViewItem
                ' The history item is built whenever the tree was cleared, even for a
                ' single-project reload. It has a fixed header with no count and adds nothing to
                ' any total.
                With radtreitmVerlauf2
                    Dim radtreitmVerlaufGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                    .Tag = radtreitmVerlaufGuid.ToString ' G-u-i-d in Tag speichern!
                    .Header = "kompletter Verlauf"
                    Dim radtreitmVerlaufArchivKategorieType As ArchivKategorie = New ArchivKategorie
                    ' EnumInterneKategorie.Keine gives the customer's base folder with no category
                    ' subfolder. The history view therefore gets the root path and an empty
                    ' category.
                    Dim radtreitmVerlaufPath = ProjektData.GetSearchPath(strKundeNrNPE, "", ArchivKategorie.EnumInterneKategorie.Keine)

                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmVerlaufGuid.ToString,
                                                  .BereichDetail = GlobalSettings.BereichDetail.Verlauf, .Projekt = False,
                                                  .Reparatur = False, .PrjRepNr = Nothing, .FullPath = radtreitmVerlaufPath, .Kategorie = radtreitmVerlaufArchivKategorieType})
                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                End With
                'Verlauf Eintrag definieren
                AddHandler radtreitmVerlauf2.Selected, AddressOf Evt_radtreViewItem_Selected
                radtreitmVerlauf.Items.Add(radtreitmVerlauf2)


                '#### alle weiteren Kundenkategorien ohne Projektzuordnung [RepNr99999] ####
                For Each radtreeitm As RadTreeViewItem In _TreeViewItemsKategorien
                    ' One "without project" child is created for each user-defined category item,
                    ' under that item. These children are added even for a single-project reload,
                    ' as long as pbolClear is set.
                    Dim radtreitmKategorie = New RadTreeViewItem
                    With radtreitmKategorie
                        Dim radtreitmGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                        .Tag = radtreitmGuid.ToString ' G-u-i-d in Tag speichern!
                        ' The parent item's Tag holds the category's tree item GUID. That GUID is
                        ' matched against TreeViewItemGUID to find the configured category behind
                        ' the item.
                        Dim strKundenKategorieTag As String = CStr(radtreeitm.Tag)
                        Dim radtreitmBilderArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.TreeViewItemGUID = strKundenKategorieTag)

                        Dim radtreitmBilderPath As String = String.Empty
                        intFilesFound = 0
                        ' If no category matches, the count stays 0 and the path stays empty. The
                        ' child is still shown, with "[0]" and an empty category.
                        If Not IsNothing(radtreitmBilderArchivKategorieType) Then
                            If radtreitmBilderArchivKategorieType.KategorieTyp = ArchivKategorie.EnumKategorieTyp.Taetigkeit Then
                                Dim lstDataTaetigkeiten = New List(Of Tätigkeit)
                                ' Activity-type categories are counted in the database by the
                                ' category's Bezeichnung, across the customer with both project
                                ' and repair flags False.
                                ProjektData.GetDataTätigkeiten(False, False, Nothing, lstDataTaetigkeiten, AppSettings.Kunde.KundenNr, "", "", intFilesFound, radtreitmBilderArchivKategorieType.Bezeichnung)
                            ElseIf radtreitmBilderArchivKategorieType.KategorieTyp = ArchivKategorie.EnumKategorieTyp.Dokument Then
                                ' Document-type categories live in a subfolder of the base folder.
                                ' For example, a Dateiordner of "Prüfberichte" gives the base path
                                ' plus "\Prüfberichte", which is then scanned.
                                radtreitmBilderPath = ProjektData.GetSearchPath(strKundeNrNPE, "", ArchivKategorie.EnumInterneKategorie.Keine)
                                radtreitmBilderPath &= "\" & radtreitmBilderArchivKategorieType.Dateiordner
                                intFilesFound = ScanDirectories.StartScan(radtreitmBilderPath, GlobalSettings.BereichDetail.KategorienDokument,
                                Nothing, Nothing)
                            End If
                        End If
                        ' A positive count is added to the helper entry for that parent's Name. If
                        ' the entry is missing, for example because the list was not reset after
                        ' the item was added, it is created with this count.
                        If intFilesFound > 0 Then
                            Dim strTreeViewItemName As String = radtreeitm.Name
                            Dim foundHostTreeViewItem As TreeViewItemsKategorienHelper = listTreeViewItemsKategorienHelper.Find(Function(t) t.TreeViewItemName = strTreeViewItemName)
                            If IsNothing(foundHostTreeViewItem) Then
                                listTreeViewItemsKategorienHelper.Add(New TreeViewItemsKategorienHelper With {.TreeViewItemName = strTreeViewItemName, .Total = intFilesFound})
                            Else
                                foundHostTreeViewItem.Total += intFilesFound
                            End If
                        End If

                        .Header = "ohne Projektzuordnung [" & intFilesFound.ToString & "]"

                        ' The area value tells activity categories and document categories apart.
                        ' It defaults to documents when no category was found.
                        Dim BereichDetail = GlobalSettings.BereichDetail.KategorienDokument
                        If Not IsNothing(radtreitmBilderArchivKategorieType) AndAlso radtreitmBilderArchivKategorieType.KategorieTyp = ArchivKategorie.EnumKategorieTyp.Taetigkeit Then
                            BereichDetail = GlobalSettings.BereichDetail.KategorienTaetigkeit
                        End If
                        ' When the lookup failed, a new empty ArchivKategorie is stored instead of
                        ' Nothing, so the member always has a Kategorie object.
                        AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmGuid.ToString,
                            .BereichDetail = BereichDetail, .Projekt = False,
                            .Reparatur = False, .PrjRepNr = Nothing, .FullPath = radtreitmBilderPath, .Kategorie = If(IsNothing(radtreitmBilderArchivKategorieType), New ArchivKategorie, radtreitmBilderArchivKategorieType)})
                        .IsExpanded = False
                        .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                        .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                    End With
                    AddHandler radtreitmKategorie.Selected, AddressOf Evt_radtreViewItem_Selected
                    ' The child goes under the user-defined category item itself, not under one of
                    ' the fixed parents.
                    radtreeitm.Items.Add(radtreitmKategorie)
                Next

            End If

            ' Cleared here so that only an error from the project or order query below decides
            ' whether the project part runs.
            strErrorMessage = String.Empty

            '#### alle projektbezogenen einfügen ####
            Dim listProjektInfo As List(Of KundeProjekte) = Nothing
            ' 1. alle Projekte/Aufträge des eingelogten Kunden finden und auflisten!
            If pstrSelect = "P" Then
                ' Dateien zu Projektnr suchen.
                listProjektInfo = ProjektData.GetDataProjekteKundeLieferantInteressent(AppSettings.Kunde.KundenNr, AppSettings.KundeLieferantInteressent, strErrorMessage)
            ElseIf pstrSelect = "R" Then
                ' Repair orders are read with the same customer key as projects. They come back as
                ' the same KundeProjekte records, so the loop below treats both kinds alike.
                listProjektInfo = ProjektData.GetDataReparaturKunde(AppSettings.Kunde.KundenNr, AppSettings.KundeLieferantInteressent, strErrorMessage)
            Else
                ' Any value other than "P" or "R" is reported through the same error dialog as a
                ' data failure, and no project or order items are built.
                strErrorMessage = "LoadProjekte: Ungültiges Funktions-Argument: pstrSelect=" & pstrSelect
            End If
            ' On an error, the customer's Name1 and the message are shown and the loop is skipped.
            ' The final header updates still run with the current totals.
            If Not String.IsNullOrEmpty(strErrorMessage) Then
                MessageBox.Show("Projekte des Kunden: " & AppSettings.Kunde.Name1 & " konnten nicht geladen werden." &
               vbCrLf & "Fehler: " & strErrorMessage, "Fehler beim Datenzugriff...", MessageBoxButton.OK, MessageBoxImage.Error)
            Else
                ' alle möglichen Tätigkeiten aus Datenbank lesen: Galerie, Besichtigungen
                Dim allTätigkeiten As New List(Of Tätigkeit)
                ' All activities of the customer are loaded once, first for projects, then for
                ' repairs. Per-project counts for visits and activity categories are then taken
                ' from this list in memory.
                ProjektData.GetDataTätigkeiten(True, False, Nothing, allTätigkeiten, AppSettings.Kunde.KundenNr, "", "", -1, "")
                Dim allRepTätigkeiten As New List(Of Tätigkeit)
                ProjektData.GetDataTätigkeiten(False, True, Nothing, allRepTätigkeiten, AppSettings.Kunde.KundenNr, "", "", -1, "")
                Dim allOpprtunities As New List(Of Tätigkeit)
                allOpprtunities.AddRange(allTätigkeiten)
                ' The combined list keeps each activity's Projekt flag. The later filters on
                ' Projekt separate project activities from repair activities that share a project
                ' number.
                allOpprtunities.AddRange(allRepTätigkeiten)

                ' 2. alle Kategorien für je einen Projekt/Auftrag eintragen!
                ' Anzahl Projekte/Aufträge für prgressbar
                Dim intCountPrjRep As Integer = listProjektInfo.Count
                ' One pass per project or order. Inside it the user-category children come first,
                ' then the project's overview node, then its children under each fixed category.
                For Each recPrjRep As KundeProjekte In listProjektInfo

                    Dim boolShowRepOrPrj = True ' alle
                    ' Matching is exact, and pstrPrjRepNr may carry the P/R prefix: "P001"
                    ' still matches PrjNr "001". An empty value shows every project.
                    If pstrPrjRepNr <> String.Empty Then
                        If Not (pstrPrjRepNr = recPrjRep.PrjNr OrElse pstrPrjRepNr = pstrSelect & recPrjRep.PrjNr) Then
                            boolShowRepOrPrj = False ' kein Füllen des Inhaltes
                        End If
                    End If

                    ' Project-specific children of the user-defined categories, built the same way
                    ' as the "without project" ones but limited to this project number.
                    If boolShowRepOrPrj Then
                        '#### alle weiteren Kundenkategorien mit Projektzuordnung ####
                        For Each radtreeitmKategorie As RadTreeViewItem In _TreeViewItemsKategorien
                            ' A fresh GUID per category and project, so each of these children
                            ' maps to its own ArchivMember.
                            Dim strKategorieGuid As String = Guid.NewGuid().ToString ' G-u-i-d erzeugen
                            Dim radtreitmKategoriePrjRep = New RadTreeViewItem With {.FontSize = 13}
                            intFilesFound = 0
                            Dim strKategorieTag As String = CStr(radtreeitmKategorie.Tag)
                            Dim radtreitmKategorieArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.TreeViewItemGUID = strKategorieTag)
                            Dim radtreitmKategoriePath As String = String.Empty
                            If Not IsNothing(radtreitmKategorieArchivKategorieType) Then
                                If radtreitmKategorieArchivKategorieType.KategorieTyp = ArchivKategorie.EnumKategorieTyp.Taetigkeit Then
                                    ' Counting is done on the in-memory list. For example, with
                                    ' pstrSelect "P" and project "001", an activity counts only if
                                    ' it has Projekt True, PrjRepNr "001" and a Kategorie equal to
                                    ' the category's Bezeichnung.
                                    Dim bolKategorieProjekt As Boolean = pstrSelect = "P"
                                    Dim strKategoriePrjNr As String = recPrjRep.PrjNr
                                    intFilesFound = allOpprtunities.FindAll(Function(tät) tät.Projekt = bolKategorieProjekt AndAlso
                                                                                tät.PrjRepNr = strKategoriePrjNr AndAlso
                                                                                tät.Kategorie = radtreitmKategorieArchivKategorieType.Bezeichnung).Count
                                ElseIf radtreitmKategorieArchivKategorieType.KategorieTyp = ArchivKategorie.EnumKategorieTyp.Dokument Then
                                    ' The project part of the path is the P/R prefix plus the
                                    ' number, for example "P001". The category's subfolder is then
                                    ' appended just as in the non-project case.
                                    radtreitmKategoriePath = ProjektData.GetSearchPath(strKundeNrNPE, pstrSelect & recPrjRep.PrjNr, ArchivKategorie.EnumInterneKategorie.Keine)
                                    radtreitmKategoriePath &= "\" & radtreitmKategorieArchivKategorieType.Dateiordner
                                    intFilesFound = ScanDirectories.StartScan(radtreitmKategoriePath, GlobalSettings.BereichDetail.KategorienDokument,
                                        Nothing, Nothing)
                                End If
                            End If
                            ' A child is added if it has content or if a single project was
                            ' requested. A targeted reload therefore shows every category for that
                            ' project, including "[0]" ones.
                            If intFilesFound > 0 Or pstrPrjRepNr <> String.Empty Then
                                Dim strTreeViewItemName As String = radtreeitmKategorie.Name
                                Dim foundHostTreeViewItem As TreeViewItemsKategorienHelper = listTreeViewItemsKategorienHelper.Find(Function(t) t.TreeViewItemName = strTreeViewItemName)
                                If IsNothing(foundHostTreeViewItem) Then
                                    listTreeViewItemsKategorienHelper.Add(New TreeViewItemsKategorienHelper With {.TreeViewItemName = strTreeViewItemName, .Total = intFilesFound})
                                Else
                                    foundHostTreeViewItem.Total += intFilesFound
                                End If

                                Dim intBereichDetail = GlobalSettings.BereichDetail.KategorienDokument
                                If Not IsNothing(radtreitmKategorieArchivKategorieType) AndAlso radtreitmKategorieArchivKategorieType.KategorieTyp = ArchivKategorie.EnumKategorieTyp.Taetigkeit Then
                                    intBereichDetail = GlobalSettings.BereichDetail.KategorienTaetigkeit
                                End If
                                With radtreitmKategoriePrjRep
                                    .ToolTip = recPrjRep.PrjSuchbegriff
                                    .Tag = strKategorieGuid ' G-u-i-d in Tag speichern!
                                    ' Label form is "Projekt: 001 [3]" for projects and "Auftrag:
                                    ' 001 [3]" for orders. It shows this project's count only.
                                    .Header = If(pstrSelect = "P", "Projekt: ", "Auftrag: ") &
                                        recPrjRep.PrjNr & " [" & intFilesFound.ToString & "]"
                                    ' Projekt and Reparatur are derived from pstrSelect, and
                                    ' PrjRepNr holds the number without the prefix.
                                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = strKategorieGuid,
                                        .BereichDetail = intBereichDetail, .Projekt = pstrSelect = "P",
                                        .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                        .FullPath = radtreitmKategoriePath, .Kategorie = If(IsNothing(radtreitmKategorieArchivKategorieType), New ArchivKategorie, radtreitmKategorieArchivKategorieType)})
                                    .IsExpanded = False
                                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                                    AddHandler radtreitmKategoriePrjRep.Selected, AddressOf Evt_radtreViewItem_Selected
                                End With
                                radtreeitmKategorie.Items.Add(radtreitmKategoriePrjRep)
                            End If
                        Next
                    End If

                    ' Annahme: es ist kein reines reset, daher immer auch den Projekt/Auftragstitel setzen!
                    If boolShowRepOrPrj Then
                        ' Liste aller Projekte/Aufträge, Schleife durch!
                        ' Create Projekt Or Auftrag list with a provisional count value
                        ' danach erst die einzelnen Elemente eintragen
                        radtreitmPrjRep = New RadTreeViewItem With {.FontSize = 13}
                        ' New instances for every project are needed. Each is added to a parent
                        ' below, and reusing the previous project's instance would attach the same
                        ' element a second time.
                        radtreitmPrjRep2 = New RadTreeViewItem With {.FontSize = 13}
                        radtreitmNotizen2 = New RadTreeViewItem With {.FontSize = 13}
                        radtreitmBilder2 = New RadTreeViewItem With {.FontSize = 13}
                        radtreitmTelefonNotizen2 = New RadTreeViewItem With {.FontSize = 13}
                        radtreitmSprachnotizen2 = New RadTreeViewItem With {.FontSize = 13}
                        radtreitmBriefe2 = New RadTreeViewItem With {.FontSize = 13}
                        radtreitmBautagebücher2 = New RadTreeViewItem With {.FontSize = 13}
                        radtreitmBesuche2 = New RadTreeViewItem With {.FontSize = 13}
                        radtreitmOP2 = New RadTreeViewItem With {.FontSize = 13}
                        radtreitmVerlauf2 = New RadTreeViewItem With {.FontSize = 13}
                        radtreitmMail2 = New RadTreeViewItem With {.FontSize = 13}
                        radtreitmCAD2 = New RadTreeViewItem With {.FontSize = 13}
                        radtreitmDokuApp2 = New RadTreeViewItem With {.FontSize = 13}

                        'jeden Kunden "ProjektBeschriftung" geben, z.B. "Projekt: 001 - Hausbau"
                        ' Hätte es eine Projektnummer, dann mit Bezeichnung anzeigen und ohne Bezeichnung
                        Dim strSearchBegriff As String = recPrjRep.PrjNr
                        ' PrjSuchbegriff is normalized in the record itself: Nothing becomes empty
                        ' and line breaks become spaces. The tooltips set later then show a single
                        ' line.
                        If IsNothing(recPrjRep.PrjSuchbegriff) Then
                            recPrjRep.PrjSuchbegriff = ""
                        ElseIf recPrjRep.PrjSuchbegriff.IndexOf(vbCrLf) >= 0 Then
                            recPrjRep.PrjSuchbegriff = recPrjRep.PrjSuchbegriff.Replace(vbCrLf, " ")
                        End If
                        ' An empty search term leaves the label as the project number alone.
                        If recPrjRep.PrjSuchbegriff.Length > 0 Then
                            strSearchBegriff = recPrjRep.PrjNr & " - " & recPrjRep.PrjSuchbegriff
                        End If

                        ' C0 Parent dynamisch erzeugen, mit Projekt/Auftrag-Nr. als Beschriftung
                        Dim boolSelected As Boolean = pstrPrjRepNr.Contains(recPrjRep.PrjNr)
                        ' The overview node shows the number and search term, with the longer
                        ' description as its tooltip.
                        radtreitmPrjRep.Header = strSearchBegriff
                        radtreitmPrjRep.ToolTip = recPrjRep.PrjBezeichnung
                        ' Unlike the category children, this node's Tag holds the project number,
                        ' not a GUID. Its Uid holds the prefixed form, for example "P001".
                        radtreitmPrjRep.Tag = recPrjRep.PrjNr
                        radtreitmPrjRep.Uid = pstrSelect & recPrjRep.PrjNr
                        ' Selection uses containment: the node is selected when pstrPrjRepNr
                        ' contains the project number, so "P001" selects the node for "001". An
                        ' empty pstrPrjRepNr selects none.
                        radtreitmPrjRep.IsSelected = boolSelected
                        ' Overview nodes use their own selection handler, not the one shared by
                        ' the category children.
                        AddHandler radtreitmPrjRep.Selected, AddressOf Evt_radtreitmPrjRep_Selected
                        ' Projects and orders go to separate overview parents, matching the parent
                        ' that was cleared at the start.
                        If pstrSelect = "P" Then
                            radtreitmÜbersichtProjekte.Items.Add(radtreitmPrjRep)
                        ElseIf pstrSelect = "R" Then
                            radtreitmÜbersichtAufträge.Items.Add(radtreitmPrjRep)
                        End If

                        ' The fixed-category children are filled only for projects whose number
                        ' appears in pstrPrjRepNr, or for every project when it is empty.
                        Dim boolShowContent = True
                        If pstrPrjRepNr <> String.Empty Then
                            If Not pstrPrjRepNr.Contains(recPrjRep.PrjNr) Then
                                boolShowContent = False ' kein Füllen des Inhaltes
                            End If
                        End If

                        If boolShowContent Then

                            '##################################################################################
                            '#### Notizen Sub-Kategorie des Projekts / Reparaturauftrag dynamisch erzeugen ####
                            '##################################################################################
                            With radtreitmNotizen2
                                .ToolTip = recPrjRep.PrjSuchbegriff
                                Dim radtreitmPrjRepNotizenGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                                .Tag = radtreitmPrjRepNotizenGuid.ToString ' G-u-i-d in Tag speichern!
                                ' Per-project notes use the Notiz category and the folder built
                                ' from the prefixed project number, as shown in the trailing
                                ' comment.
                                Dim radtreitmPrjRepNotizenArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Notiz)
                                Dim radtreitmPrjRepNotizenPath = ProjektData.GetSearchPath(strKundeNrNPE, pstrSelect & recPrjRep.PrjNr,
                                                                                           ArchivKategorie.EnumInterneKategorie.Notiz) '"JOB\AAA\NPEJOB0 - pstrSelectXXXXXXX\Notizen\"
                                ' The scan result sets both this child's count and its
                                ' contribution to intTotalNotiz.
                                intFilesFound = ScanDirectories.StartScan(radtreitmPrjRepNotizenPath, GlobalSettings.BereichDetail.Notizen,
                                        Nothing, Nothing)

                                ' Same rule as the user categories: add the child when it has
                                ' files or when a single project was requested. Otherwise the
                                ' freshly created item is simply not attached.
                                If intFilesFound > 0 Or pstrPrjRepNr <> String.Empty Then
                                    intTotalNotiz += intFilesFound
                                    ' Dies entspricht dem "Radtreeview.Header, also den sichtbaren Text im Sub-Knoten!"
                                    .Header = If(pstrSelect = "P",
                                        "Projekt: ",
                                        "Auftrag: ") &
                                        recPrjRep.PrjNr & " [" &
                                        intFilesFound.ToString & "]"

                                    ' The member records the project number without its prefix,
                                    ' while FullPath already contains the prefixed folder.
                                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmPrjRepNotizenGuid.ToString,
                                        .BereichDetail = GlobalSettings.BereichDetail.Notizen, .Projekt = pstrSelect = "P",
                                        .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                        .FullPath = radtreitmPrjRepNotizenPath, .Kategorie = radtreitmPrjRepNotizenArchivKategorieType})
                                    .IsExpanded = False
                                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                                    'Notizen Eintrag definieren
                                    AddHandler radtreitmNotizen2.Selected, AddressOf Evt_radtreViewItem_Selected
                                    radtreitmNotizen.Items.Add(radtreitmNotizen2)
                                End If
                            End With


                            '##################################################################################
                            '#### Bilder Sub-Kategorie des Projekts / Reparaturauftrag dynamisch erzeugen ####
                            '##################################################################################
                            With radtreitmBilder2
                                .ToolTip = recPrjRep.PrjSuchbegriff
                                Dim radtreitmPrjRepBilderGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                                .Tag = radtreitmPrjRepBilderGuid.ToString ' G-u-i-d in Tag speichern!
                                ' Per-project pictures follow the notes pattern, using the Bild
                                ' category and its folder under the project.
                                Dim radtreitmPrjRepBilderArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Bild)
                                Dim radtreitmPrjRepBilderPath = ProjektData.GetSearchPath(strKundeNrNPE, pstrSelect & recPrjRep.PrjNr,
                                                                                          ArchivKategorie.EnumInterneKategorie.Bild) '"JOB\AAA\NPEJOB0 - pstrSelectXXXXXXX\Bilder\"
                                intFilesFound = ScanDirectories.StartScan(radtreitmPrjRepBilderPath, GlobalSettings.BereichDetail.Bilder,
                                        Nothing, Nothing)

                                If intFilesFound > 0 Or pstrPrjRepNr <> String.Empty Then
                                    intTotalBilder += intFilesFound
                                    ' Dies entspricht dem "Radtreeview.Header, also den sichtbaren Text im Sub-Knoten!"
                                    .Header =
                                        If(pstrSelect = "P",
                                           "Projekt: ",
                                           "Auftrag: ") &
                                        recPrjRep.PrjNr & " [" &
                                        intFilesFound.ToString & "]"

                                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmPrjRepBilderGuid.ToString,
                                        .BereichDetail = GlobalSettings.BereichDetail.Bilder, .Projekt = pstrSelect = "P",
                                        .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                            .FullPath = radtreitmPrjRepBilderPath, .Kategorie = radtreitmPrjRepBilderArchivKategorieType})
                                    .IsExpanded = False
                                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                                    'Bilder Eintrag definieren
                                    AddHandler radtreitmBilder2.Selected, AddressOf Evt_radtreViewItem_Selected
                                    radtreitmBilder.Items.Add(radtreitmBilder2)
                                End If
                            End With


                            '##################################################################################
                            '#### Mails Sub-Kategorie des Projekts / Reparaturauftrag dynamisch erzeugen ####
                            '##################################################################################
                            With radtreitmMail2
                                .ToolTip = recPrjRep.PrjSuchbegriff
                                Dim radtreitmPrjRepMailGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                                .Tag = radtreitmPrjRepMailGuid.ToString ' G-u-i-d in Tag speichern!
                                ' Per-project mails are scanned in the project's mail folder and
                                ' added to intTotalMail.
                                Dim radtreitmPrjRepMailArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Mail)
                                Dim radtreitmPrjRepMailPath = ProjektData.GetSearchPath(strKundeNrNPE, pstrSelect & recPrjRep.PrjNr,
                                                                                        ArchivKategorie.EnumInterneKategorie.Mail) '"JOB\AAA\NPEJOB0 - pstrSelectXXXXXXX\Mails\"
                                intFilesFound = ScanDirectories.StartScan(radtreitmPrjRepMailPath, GlobalSettings.BereichDetail.Mails,
                                        Nothing, Nothing)

                                If intFilesFound > 0 Or pstrPrjRepNr <> String.Empty Then
                                    intTotalMail += intFilesFound
                                    ' Dies entspricht dem "Radtreeview.Header, also den sichtbaren Text im Sub-Knoten!"
                                    .Header =
                                        If(pstrSelect = "P",
                                           "Projekt: ",
                                           "Auftrag: ") &
                                        recPrjRep.PrjNr & " [" &
                                        intFilesFound.ToString & "]"

                                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmPrjRepMailGuid.ToString,
                                        .BereichDetail = GlobalSettings.BereichDetail.Mails, .Projekt = pstrSelect = "P",
                                        .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                            .FullPath = radtreitmPrjRepMailPath, .Kategorie = radtreitmPrjRepMailArchivKategorieType})
                                    .IsExpanded = False
                                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                                    'Mail Eintrag definieren
                                    AddHandler radtreitmMail2.Selected, AddressOf Evt_radtreViewItem_Selected
                                    radtreitmMail.Items.Add(radtreitmMail2)
                                End If
                            End With


                            '##################################################################################
                            '#### Briefe Sub-Kategorie des Projekts / Reparaturauftrag dynamisch erzeugen ####
                            '##################################################################################
                            With radtreitmBriefe2
                                .ToolTip = recPrjRep.PrjSuchbegriff
                                Dim radtreitmPrjRepBriefGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                                .Tag = radtreitmPrjRepBriefGuid.ToString ' G-u-i-d in Tag speichern!
                                ' Per-project letters use the Brief category. Their totals join
                                ' those of the non-project letters on the same parent.
                                Dim radtreitmPrjRepBriefArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Brief)
                                Dim radtreitmPrjRepBriefPath = ProjektData.GetSearchPath(strKundeNrNPE, pstrSelect & recPrjRep.PrjNr,
                                                                                         ArchivKategorie.EnumInterneKategorie.Brief) '"JOB\AAA\NPEJOB0 - pstrSelectXXXXXXX\Briefe\"
                                intFilesFound = ScanDirectories.StartScan(radtreitmPrjRepBriefPath, GlobalSettings.BereichDetail.Briefe,
                                        Nothing, Nothing)

                                If intFilesFound > 0 Or pstrPrjRepNr <> String.Empty Then
                                    intTotalBriefe += intFilesFound
                                    ' Dies entspricht dem "Radtreeview.Header, also den sichtbaren Text im Sub-Knoten!"
                                    .Header =
                                        If(pstrSelect = "P",
                                           "Projekt: ",
                                           "Auftrag: ") &
                                        recPrjRep.PrjNr & " [" &
                                        intFilesFound.ToString & "]"

                                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmPrjRepBriefGuid.ToString,
                                        .BereichDetail = GlobalSettings.BereichDetail.Briefe, .Projekt = pstrSelect = "P",
                                        .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                            .FullPath = radtreitmPrjRepBriefPath, .Kategorie = radtreitmPrjRepBriefArchivKategorieType})
                                    .IsExpanded = False
                                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                                    'Brief Eintrag definieren
                                    AddHandler radtreitmBriefe2.Selected, AddressOf Evt_radtreViewItem_Selected
                                    radtreitmBriefe.Items.Add(radtreitmBriefe2)
                                End If
                            End With


                            '##################################################################################
                            '#### Bautagebücher Sub-Kategorie des Projekts / Reparaturauftrag dynamisch erzeugen ####
                            '##################################################################################
                            With radtreitmBautagebücher2
                                .ToolTip = recPrjRep.PrjSuchbegriff
                                Dim radtreitmPrjRepBautagebuchGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                                .Tag = radtreitmPrjRepBautagebuchGuid.ToString ' G-u-i-d in Tag speichern!
                                ' Site diaries exist only per project; there is no non-project
                                ' diary section. intTotalBautagebücher therefore counts project
                                ' and order diaries only.
                                Dim radtreitmPrjRepBautagebuchArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Bautagebuch)
                                Dim radtreitmPrjRepBautagebuchPath = ProjektData.GetSearchPath(strKundeNrNPE, pstrSelect & recPrjRep.PrjNr,
                                ArchivKategorie.EnumInterneKategorie.Bautagebuch) '"JOB\AAA\NPEJOB0 - pstrSelectXXXXXXX\Bautagebücher\"
                                intFilesFound = ScanDirectories.StartScan(radtreitmPrjRepBautagebuchPath, GlobalSettings.BereichDetail.Bautagebücher,
                                        Nothing, Nothing)

                                If intFilesFound > 0 Or pstrPrjRepNr <> String.Empty Then
                                    intTotalBautagebücher += intFilesFound
                                    ' Dies entspricht dem "Radtreeview.Header, also den sichtbaren Text im Sub-Knoten!"
                                    .Header =
                                        If(pstrSelect = "P",
                                           "Projekt: ",
                                           "Auftrag: ") &
                                        recPrjRep.PrjNr & " [" &
                                        intFilesFound.ToString & "]"

                                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmPrjRepBautagebuchGuid.ToString,
                                        .BereichDetail = GlobalSettings.BereichDetail.Bautagebücher, .Projekt = pstrSelect = "P",
                                        .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                            .FullPath = radtreitmPrjRepBautagebuchPath, .Kategorie = radtreitmPrjRepBautagebuchArchivKategorieType})
                                    .IsExpanded = False
                                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                                    'Bautagebuch Eintrag definieren
                                    AddHandler radtreitmBautagebücher2.Selected, AddressOf Evt_radtreViewItem_Selected
                                    radtreitmBautagebücher.Items.Add(radtreitmBautagebücher2)
                                End If
                            End With


                            '##################################################################################
                            '#### Telefon Sub-Kategorie des Projekts / Reparaturauftrag dynamisch erzeugen ####
                            '##################################################################################
                            With radtreitmTelefonNotizen2
                                ' The header is set here without a count and overwritten with the
                                ' counted form below. If the child is not added, this first header
                                ' has no effect.
                                .Header =
                                        If(pstrSelect = "P",
                                           "Projekt: ",
                                           "Auftrag: ") &
                                        recPrjRep.PrjNr
                                .ToolTip = recPrjRep.PrjSuchbegriff
                                Dim radtreitmPrjRepTelefonNotizenGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                                .Tag = radtreitmPrjRepTelefonNotizenGuid.ToString ' G-u-i-d in Tag speichern!
                                Dim radtreitmPrjRepTelefonNotizenArchivKategorieType As ArchivKategorie =
                                        listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Telefonnotiz)
                                ' gibt es nicht !
                                Dim radtreitmPrjRepTelefonNotizenPath As String = Nothing
                                'Telefonnotiz Sub-Kategorie aus Datenbank lesen: 0
                                Dim listAnruflisten As List(Of Anrufliste) = ProjektData.GetDataAnrufliste("", pstrSelect & recPrjRep.PrjNr, AppSettings.EinstellungenFirma.NurAnrufeMitNotizAnzeigen, AppSettings.EinstellungenFirma.Stichtag, strErrorMessage)
                                ' Errors from the per-project call-list read are shown once per
                                ' affected project, and the loop continues.
                                If Not String.IsNullOrEmpty(strErrorMessage) Then
                                    Dim strErr As String = "Fehler beim Lesen der Anruf-Notizen aus der Datenbank"
                                    CdMsgBox.ShowMsg(strErr, "Fehlermeldung", strErr & vbCrLf & vbCrLf & strErrorMessage, "Details:", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                                End If
                                ' The count is the number of call-list rows for the prefixed
                                ' project number. The customer argument is left empty for this
                                ' read.
                                Dim intFilesFound3 As Integer = listAnruflisten.Count
                                ' wenn anrufliste vorhanden, dann immer laden
                                If intFilesFound3 > 0 Or pstrPrjRepNr <> String.Empty Then
                                    intTotalTelefonnotizen += intFilesFound3
                                    ' Dies entspricht dem "Radtreeview.Header, also den sichtbaren Text im Sub-Knoten!"
                                    .Header =
                                        If(pstrSelect = "P",
                                           "Projekt: ",
                                           "Auftrag: ") &
                                        recPrjRep.PrjNr & " [" &
                                        intFilesFound3.ToString & "]"

                                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmPrjRepTelefonNotizenGuid.ToString,
                                                                  .BereichDetail = GlobalSettings.BereichDetail.TelefonNotizen, .Projekt = pstrSelect = "P",
                                                                  .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                                                  .FullPath = radtreitmPrjRepTelefonNotizenPath, .Kategorie = radtreitmPrjRepTelefonNotizenArchivKategorieType})
                                    .IsExpanded = False
                                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                                    'TelefonNotizen Eintrag definieren
                                    AddHandler radtreitmTelefonNotizen2.Selected, AddressOf Evt_radtreViewItem_Selected
                                    radtreitmTelefonNotizen.Items.Add(radtreitmTelefonNotizen2)
                                End If
                            End With


                            '##################################################################################
                            '#### Sprachnotiz Sub-Kategorie des Projekts / Reparaturauftrag dynamisch erzeugen ####
                            '##################################################################################
                            With radtreitmSprachnotizen2
                                .ToolTip = recPrjRep.PrjSuchbegriff
                                Dim radtreitmPrjRepSprachnotizGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                                .Tag = radtreitmPrjRepSprachnotizGuid.ToString ' G-u-i-d in Tag speichern!
                                Dim radtreitmPrjRepSprachnotizArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Sprachnotiz)
                                Dim radtreitmPrjRepSprachnotizPath = ProjektData.GetSearchPath(strKundeNrNPE, pstrSelect & recPrjRep.PrjNr,
                                                                                               ArchivKategorie.EnumInterneKategorie.Sprachnotiz) '"JOB\AAA\NPEJOB0 - pstrSelectXXXXXXX\Sprachnotizen\"
                                intFilesFound = ScanDirectories.StartScan(radtreitmPrjRepSprachnotizPath, GlobalSettings.BereichDetail.SprachNotizen,
                                        Nothing, Nothing)

                                If intFilesFound > 0 Or pstrPrjRepNr <> String.Empty Then
                                    intTotalSprachnotizen += intFilesFound
                                    ' Dies entspricht dem "Radtreeview.Header, also den sichtbaren Text im Sub-Knoten!"
                                    .Header =
                                        If(pstrSelect = "P",
                                           "Projekt: ",
                                           "Auftrag: ") &
                                        recPrjRep.PrjNr & " [" &
                                        intFilesFound.ToString & "]"

                                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmPrjRepSprachnotizGuid.ToString,
                                        .BereichDetail = GlobalSettings.BereichDetail.SprachNotizen, .Projekt = pstrSelect = "P",
                                        .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                            .FullPath = radtreitmPrjRepSprachnotizPath, .Kategorie = radtreitmPrjRepSprachnotizArchivKategorieType})
                                    .IsExpanded = False
                                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                                    'Sprachnotizen Eintrag definieren
                                    AddHandler radtreitmSprachnotizen2.Selected, AddressOf Evt_radtreViewItem_Selected
                                    radtreitmSprachnotizen.Items.Add(radtreitmSprachnotizen2)
                                End If
                            End With


                            '##################################################################################
                            '#### Besuche Sub-Kategorie des Projekts / Reparaturauftrag dynamisch erzeugen ####
                            '##################################################################################
                            With radtreitmBesuche2
                                .ToolTip = recPrjRep.PrjSuchbegriff
                                Dim radtreitmPrjRepBesuchGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                                .Tag = radtreitmPrjRepBesuchGuid.ToString ' G-u-i-d in Tag speichern!
                                Dim radtreitmPrjRepBesucheArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Besuch)
                                ' gibt es nicht!
                                Dim radtreitmPrjRepBesuchPath As String = Nothing

                                'Liste zählt, wie viel Daten vorhanden sind, wenn 0, werden sie auch nicht angezeigt (spart platz und ist übersichtlich)
                                Dim bolBesuchProjekt As Boolean = pstrSelect = "P"
                                Dim strBesuchPrjNr As String = recPrjRep.PrjNr
                                ' Visits are counted from the in-memory activity list by Projekt
                                ' flag, project number and the Besuch internal category, with no
                                ' further database read per project.
                                Dim intFilesFound2 As Integer = allOpprtunities.FindAll(Function(tät) tät.Projekt = bolBesuchProjekt AndAlso
                                                                                             tät.PrjRepNr = strBesuchPrjNr AndAlso
                                                                                             tät.InterneKategorie = ArchivKategorie.EnumInterneKategorie.Besuch).Count

                                If intFilesFound2 > 0 Or pstrPrjRepNr <> String.Empty Then
                                    intTotalBesuche += intFilesFound2
                                    ' Dies entspricht dem "Radtreeview.Header, also den sichtbaren Text im Sub-Knoten!"
                                    .Header =
                                        If(pstrSelect = "P",
                                           "Projekt: ",
                                           "Auftrag: ") &
                                        recPrjRep.PrjNr & " [" &
                                        intFilesFound2.ToString & "]"

                                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmPrjRepBesuchGuid.ToString,
                                        .BereichDetail = GlobalSettings.BereichDetail.Besuche, .Projekt = pstrSelect = "P",
                                        .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                        .FullPath = radtreitmPrjRepBesuchPath, .Kategorie = radtreitmPrjRepBesucheArchivKategorieType})
                                    .IsExpanded = False
                                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                                    'Besuche Eintrag definieren
                                    AddHandler radtreitmBesuche2.Selected, AddressOf Evt_radtreViewItem_Selected
                                    radtreitmBesuche.Items.Add(radtreitmBesuche2)
                                End If
                            End With


                            '##################################################################################
                            '#### CAD Sub-Kategorie des Projekts / Reparaturauftrag dynamisch erzeugen ####
                            '##################################################################################
                            With radtreitmCAD2
                                .ToolTip = recPrjRep.PrjSuchbegriff
                                Dim radtreitmPrjRepCADGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                                .Tag = radtreitmPrjRepCADGuid.ToString ' G-u-i-d in Tag speichern!
                                ' Per-project CAD drawings are scanned in the project's CAD folder
                                ' and added to intTotalCADs.
                                Dim radtreitmPrjRepCADArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.CAD)
                                Dim radtreitmPrjRepCADPath = ProjektData.GetSearchPath(strKundeNrNPE, pstrSelect & recPrjRep.PrjNr,
                                                                                       ArchivKategorie.EnumInterneKategorie.CAD) '"JOB\AAA\NPEJOB0 - pstrSelectXXXXXXX\CAD\"
                                intFilesFound = ScanDirectories.StartScan(radtreitmPrjRepCADPath, GlobalSettings.BereichDetail.CAD,
                                        Nothing, Nothing)

                                If intFilesFound > 0 Or pstrPrjRepNr <> String.Empty Then
                                    intTotalCADs += intFilesFound
                                    ' Dies entspricht dem "Radtreeview.Header, also den sichtbaren Text im Sub-Knoten!"
                                    .Header =
                                        If(pstrSelect = "P",
                                           "Projekt: ",
                                           "Auftrag: ") &
                                        recPrjRep.PrjNr & " [" &
                                        intFilesFound.ToString & "]"

                                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmPrjRepCADGuid.ToString,
                                        .BereichDetail = GlobalSettings.BereichDetail.CAD, .Projekt = pstrSelect = "P",
                                        .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                            .FullPath = radtreitmPrjRepCADPath, .Kategorie = radtreitmPrjRepCADArchivKategorieType})
                                    .IsExpanded = False
                                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                                    'CAD's Eintrag definieren
                                    AddHandler radtreitmCAD2.Selected, AddressOf Evt_radtreViewItem_Selected
                                    radtreitmCAD.Items.Add(radtreitmCAD2)
                                End If
                            End With


                            '##################################################################################
                            '#### DokuApp Sub-Kategorie des Projekts / Reparaturauftrag dynamisch erzeugen ####
                            '##################################################################################
                            With radtreitmDokuApp2
                                .ToolTip = recPrjRep.PrjSuchbegriff
                                Dim radtreitmPrjRepDokuAppGuid = Guid.NewGuid() ' G-u-i-d erzeugen
                                .Tag = radtreitmPrjRepDokuAppGuid.ToString ' G-u-i-d in Tag speichern!
                                ' Documents from the documentation app exist only per project.
                                ' Their count goes to intTotalDokuApp and the DokuApp parent.
                                Dim radtreitmPrjRepDokuAppArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.DokumentAusDokuApp)
                                Dim radtreitmPrjRepDokuAppPath = ProjektData.GetSearchPath(strKundeNrNPE, pstrSelect & recPrjRep.PrjNr,
                                                                                           ArchivKategorie.EnumInterneKategorie.DokumentAusDokuApp)
                                intFilesFound = ScanDirectories.StartScan(radtreitmPrjRepDokuAppPath, GlobalSettings.BereichDetail.DokuApp,
                                        Nothing, Nothing)

                                If intFilesFound > 0 Or pstrPrjRepNr <> String.Empty Then
                                    intTotalDokuApp += intFilesFound
                                    ' Dies entspricht dem "Radtreeview.Header, also den sichtbaren Text im Sub-Knoten!"
                                    .Header =
                                        If(pstrSelect = "P",
                                           "Projekt: ",
                                           "Auftrag: ") &
                                        recPrjRep.PrjNr & " [" &
                                        intFilesFound.ToString & "]"

                                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = radtreitmPrjRepDokuAppGuid.ToString,
                                        .BereichDetail = GlobalSettings.BereichDetail.DokuApp, .Projekt = pstrSelect = "P",
                                        .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                            .FullPath = radtreitmPrjRepDokuAppPath, .Kategorie = radtreitmPrjRepDokuAppArchivKategorieType})
                                    .IsExpanded = False
                                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                                    'DokuApp-Dateien Eintrag definieren
                                    AddHandler radtreitmDokuApp2.Selected, AddressOf Evt_radtreViewItem_Selected
                                    radtreitmDokuApp.Items.Add(radtreitmDokuApp2)
                                End If
                            End With


                            '##################################################################################
                            '#### OP Sub-Kategorie des Projekts / Reparaturauftrag dynamisch erzeugen ####
                            '##################################################################################
                            With radtreitmOP2
                                .ToolTip = recPrjRep.PrjSuchbegriff
                                Dim strPrjRepOPGuid As String = Guid.NewGuid().ToString ' G-u-i-d erzeugen
                                .Tag = strPrjRepOPGuid ' G-u-i-d in Tag speichern!
                                ' The OP child itself carries an empty category. Only the dunning
                                ' subfolder below gets the configured OPMahnung category.
                                Dim radtreitmPrjRepOPArchivKategorieType As ArchivKategorie = New ArchivKategorie
                                ' OP/Mahnung
                                Dim radtreitmPrjRepOPMahnungArchivKategorieType As ArchivKategorie = listArchivKategorien.FirstOrDefault(Function(k) k.InterneKategorie = ArchivKategorie.EnumInterneKategorie.OPMahnung)
                                Dim radtreitmPrjRepOPPath As String = Nothing

                                Dim listOpInfos = New List(Of OPInfo)
                                Dim intFilesFound6 = 0
                                ' The project or repair flag decides which bookings are read for
                                ' this number. The booking count comes back in intFilesFound6.
                                If pstrSelect = "P" Then
                                    ProjektData.GetDataOP(True, False, listOpInfos, AppSettings.Kunde.KundenNr,
                                                      Nothing, recPrjRep.PrjNr, "", intFilesFound6)
                                ElseIf pstrSelect = "R" Then
                                    ProjektData.GetDataOP(False, True, listOpInfos, AppSettings.Kunde.KundenNr,
                                                      Nothing, recPrjRep.PrjNr, "", intFilesFound6)
                                End If

                                ' The same show rule as the other sections, using the booking
                                ' count.
                                If intFilesFound6 > 0 Or pstrPrjRepNr <> String.Empty Then
                                    intTotalOPs += intFilesFound6
                                    ' Dies entspricht dem "Radtreeview.Header, also den sichtbaren Text im Sub-Knoten!"
                                    .Header = If(pstrSelect = "P",
                                           "Projekt: ",
                                           "Auftrag: ") &
                                       recPrjRep.PrjNr & " [" & intFilesFound6.ToString & "]"

                                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = strPrjRepOPGuid,
                                        .BereichDetail = GlobalSettings.BereichDetail.OP, .Projekt = pstrSelect = "P",
                                        .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                            .FullPath = radtreitmPrjRepOPPath, .Kategorie = radtreitmPrjRepOPArchivKategorieType})

                                    .IsExpanded = False
                                    .DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                                    .SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                                    AddHandler radtreitmOP2.Selected, AddressOf Evt_radtreViewItem_Selected

                                    ' die Verzeichnisstruktur von Angebot /Auftrags gibt es nicht als DokuTyp. Werden jedoch auf OP-Dokuordner abgebildet  ("Ausg")
                                    For Each strOPOrdner As String In GlobalSettings.OPOrdner
                                        ' The variable is reused for each subfolder's own GUID.
                                        ' The parent OP child's member was already stored with the
                                        ' earlier value, so reassigning it here leaves the
                                        ' parent's link intact.
                                        strPrjRepOPGuid = Guid.NewGuid().ToString ' G-u-i-d erzeugen
                                        Dim radtreeviewitemOP = New RadTreeViewItem With {.Header = strOPOrdner, .FontSize = 13, .Tag = strPrjRepOPGuid}
                                        AddHandler radtreeviewitemOP.Selected, AddressOf Evt_radtreViewItem_Selected
                                        'OP's Eintrag definieren
                                        radtreitmOP2.Items.Add(radtreeviewitemOP)

                                        ' Each subfolder node gets a member with its folder name
                                        ' in DokuTyp. The entry at index 3 of
                                        ' GlobalSettings.OPOrdner gets the OPMahnung category; all
                                        ' other entries get the empty category.
                                        AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = strPrjRepOPGuid,
                                            .BereichDetail = GlobalSettings.BereichDetail.OP, .Projekt = pstrSelect = "P",
                                            .Reparatur = pstrSelect = "R", .PrjRepNr = recPrjRep.PrjNr,
                                            .FullPath = radtreitmPrjRepOPPath, .DokuTyp = strOPOrdner,
                                            .Kategorie = If(strOPOrdner = GlobalSettings.OPOrdner(3), radtreitmPrjRepOPMahnungArchivKategorieType, radtreitmPrjRepOPArchivKategorieType)})
                                    Next

                                    ' The OP child is attached only after its subfolder nodes have
                                    ' been built, so it reaches its parent complete.
                                    radtreitmOP.Items.Add(radtreitmOP2)
                                End If
                            End With

                        End If
                    End If

                Next
            End If

            ' The fixed parents get their accumulated totals, covering the non-project and project
            ' children of this call plus earlier calls since the last reset. The history parent
            ' has no counter and is not updated.
            SetTreeViewItemObjectsCount(radtreitmBilder, intTotalBilder)
            SetTreeViewItemObjectsCount(radtreitmMail, intTotalMail)
            SetTreeViewItemObjectsCount(radtreitmNotizen, intTotalNotiz)
            SetTreeViewItemObjectsCount(radtreitmTelefonNotizen, intTotalTelefonnotizen)
            SetTreeViewItemObjectsCount(radtreitmSprachnotizen, intTotalSprachnotizen)
            SetTreeViewItemObjectsCount(radtreitmBriefe, intTotalBriefe)
            SetTreeViewItemObjectsCount(radtreitmBautagebücher, intTotalBautagebücher)
            SetTreeViewItemObjectsCount(radtreitmBesuche, intTotalBesuche)
            SetTreeViewItemObjectsCount(radtreitmOP, intTotalOPs)
            SetTreeViewItemObjectsCount(radtreitmCAD, intTotalCADs)
            SetTreeViewItemObjectsCount(radtreitmDokuApp, intTotalDokuApp)

            ' User-defined category headers are updated from the helper list. Entries whose Name
            ' matches no current item are skipped.
            For Each treeViewItemsKategorienHelper As TreeViewItemsKategorienHelper In listTreeViewItemsKategorienHelper
                Dim treeViewItemName As String = treeViewItemsKategorienHelper.TreeViewItemName
                Dim treeVIewItem As RadTreeViewItem = _TreeViewItemsKategorien.Find(Function(t) t.Name = treeViewItemName)
                If Not IsNothing(treeVIewItem) Then
                    Dim strTVIHeader As String = treeVIewItem.Header.ToString
                    ' Any old count is cut off before the new one is added. For "Rechnungen (5)",
                    ' IndexOf("(") is 11 and Substring(0, 10) keeps "Rechnungen" without the
                    ' space; appending " (7)" then gives "Rechnungen (7)".
                    If strTVIHeader.Contains("(") AndAlso strTVIHeader.Contains(")") Then strTVIHeader = strTVIHeader.Substring(0, (strTVIHeader.IndexOf("(")) - 1)

                    strTVIHeader &= " (" & treeViewItemsKategorienHelper.Total.ToString & ")"
                    treeVIewItem.Header = strTVIHeader
                End If

            Next

        Catch ex As Exception
            ' Any exception ends the load and is shown in the error dialog. Items and members
            ' added before the failure stay in the tree and in ArchivMembers.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


End Class
