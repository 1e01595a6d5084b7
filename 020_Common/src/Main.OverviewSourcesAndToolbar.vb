' Fills the detail views of the Main window and adjusts its menu toolbar to the area being shown.
' SetPrjRepÜbersichtSource reads a customer's activities for projects or repairs and groups them
' by internal document category. For each group it adds one tile and one tree node, and it records
' an ArchivMember in AppSettings.ArchivMembers. A fresh GUID in the Tag of the tile and the tree
' node, and in the ArchivMember, links the three. SetSprachnotizenSource and
' SetTelefonNotizenSource fill grids from a folder or from call-list data described by an
' ArchivMember. SetToolbar first shows or hides all top-level menu items and then collapses the
' ones each area does not use.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Telerik.Windows.Controls
Imports Common.VB.Dialogs
Imports WinArchivData

Partial Public Class Main
    Inherits Window

#Region "Declarations"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Builds the project or repair overview. pbolProjekt chooses which tree node (Prj or Rep) is
    ''' cleared and filled. pstrPrjRepNr is either empty or a number with a leading "P" or "R". The
    ''' wait cursor is set first and always reset in Finally, including on the early return.
    ''' </summary>
    Private Sub SetPrjRepÜbersichtSource(pbolProjekt As Boolean, pstrPrjRepNr As String)
        Try
            Me.Cursor = Cursors.Wait

            ' The document control is created once and reused. On later calls only its tiles are
            ' cleared, so repeated calls do not pile up tiles.
            If IsNothing(_DokumentUserCtrl) Then
                _DokumentUserCtrl = New DokumentUserCtrl
            Else
                _DokumentUserCtrl.radtivDokumente.Items.Clear()
            End If
            ' Empties the viewer and shrinks its column to zero star width, so no document from an
            ' earlier selection remains visible.
            _DokumentUserCtrl.ucDocuViewer.Document = ""
            _DokumentUserCtrl.colDocViewer.Width = New GridLength(0, GridUnitType.Star)

            If pbolProjekt Then
                radtreitmPrjÜbersicht.Items.Clear()
            Else
                radtreitmRepÜbersicht.Items.Clear()
            End If

            ' With no customer selected, the method returns after clearing. In that case neither
            ' the count texts nor the toolbar are updated.
            If IsNothing(AppSettings.Kunde) Then
                Return
            End If

            Dim lintKategorieArt As Integer
            ' All categories are read; the Preview\ filter below picks the ones that count.
            lintKategorieArt = ArchivKategorie.EnumKategorieArt.Alle

            Dim lstrSortierung As String = ""
            Dim llstArchivKategorien As List(Of ArchivKategorie) = ProjektData.GetArchivKategorien(lintKategorieArt, lstrSortierung)
            ' Only categories whose Dateiordner starts with "Preview\" supply the internal
            ' categories passed to the activity query as a filter.
            Dim llstArchivKategorienDocuInfos As List(Of ArchivKategorie) = llstArchivKategorien.Where(Function(k) k.Dateiordner.StartsWith("Preview\")).ToList
            Dim llstArchivKategorienInternDocuInfos As List(Of ArchivKategorie.EnumInterneKategorie) = llstArchivKategorienDocuInfos.Select(Function(k) k.InterneKategorie).ToList

            Dim llstTätigkeiten As New List(Of Tätigkeit)
            ' A "P" prefix queries projects only and an "R" prefix repairs only, each with the
            ' number minus its first character; for example, "R0815" becomes "0815". Any other
            ' prefix runs no query, so the list stays empty and no tiles appear. An empty number
            ' queries all projects or all repairs of the customer, as pbolProjekt selects.
            If Not String.IsNullOrEmpty(pstrPrjRepNr) Then
                If pstrPrjRepNr.StartsWith("P") Then
                    'Projekt
                    Dim pbolProjekte As Boolean = True
                    Dim pbolReparaturen As Boolean = False
                    ProjektData.GetDataTätigkeiten(pbolProjekte, pbolReparaturen, llstArchivKategorienInternDocuInfos, llstTätigkeiten, AppSettings.Kunde.KundenNr, pstrPrjRepNr.Substring(1), "", -1, "")
                ElseIf pstrPrjRepNr.StartsWith("R") Then
                    'Reparatur
                    Dim pbolProjekte As Boolean = False
                    Dim pbolReparaturen As Boolean = True
                    ProjektData.GetDataTätigkeiten(pbolProjekte, pbolReparaturen, llstArchivKategorienInternDocuInfos, llstTätigkeiten, AppSettings.Kunde.KundenNr, pstrPrjRepNr.Substring(1), "", -1, "")
                End If
            Else
                ProjektData.GetDataTätigkeiten(pbolProjekt, Not pbolProjekt, llstArchivKategorienInternDocuInfos, llstTätigkeiten, AppSettings.Kunde.KundenNr, "", "", -1, "")
            End If

            ' Sorts by the upper-cased enum name before grouping. GroupBy keeps the order of first
            ' occurrence, so tiles and tree nodes appear alphabetically by category name.
            llstTätigkeiten = llstTätigkeiten.OrderBy(Function(t) t.InterneKategorie.ToString.ToUpper).ToList
            Dim llstGroupedTätigkeiten = llstTätigkeiten.GroupBy(Function(t) t.InterneKategorie).ToList

            Dim lintCountKategorien As Integer = 0
            Dim lintCountTätigkeiten As Integer = 0
            For Each lgrpTätigkeit In llstGroupedTätigkeiten
                Dim lbytCurrKat As ArchivKategorie.EnumInterneKategorie = lgrpTätigkeit.Key
                Dim lstrDocuInfoArt As String = String.Empty

                ' Maps each shown category to its plural label. Any other category is skipped by
                ' Continue For: it adds nothing to either counter and gets no tile.
                Select Case lbytCurrKat
                    Case ArchivKategorie.EnumInterneKategorie.Angebot
                        lstrDocuInfoArt = "Angebote"
                    Case ArchivKategorie.EnumInterneKategorie.Auftragsbestätigung
                        lstrDocuInfoArt = "Auftragsbestätigungen"
                    Case ArchivKategorie.EnumInterneKategorie.Arbeitsauftrag
                        lstrDocuInfoArt = "Arbeitsaufträge"
                    Case ArchivKategorie.EnumInterneKategorie.Lieferschein
                        lstrDocuInfoArt = "Lieferscheine"
                    Case ArchivKategorie.EnumInterneKategorie.Rechnung
                        lstrDocuInfoArt = "Rechnungen"
                    Case ArchivKategorie.EnumInterneKategorie.Aufmaßergebnis
                        lstrDocuInfoArt = "Aufmaßergebnisse"
                    Case ArchivKategorie.EnumInterneKategorie.Aufmaßzählliste
                        lstrDocuInfoArt = "Aufmaßzähllisten"
                    Case ArchivKategorie.EnumInterneKategorie.Gutschrift
                        lstrDocuInfoArt = "Gutschriften"
                    Case ArchivKategorie.EnumInterneKategorie.Subunternehmer
                        lstrDocuInfoArt = "Subunternehmer"
                    Case ArchivKategorie.EnumInterneKategorie.OPMahnung
                        lstrDocuInfoArt = "Mahnungen"
                    Case ArchivKategorie.EnumInterneKategorie.Bestellung
                        lstrDocuInfoArt = "Bestellungen"
                    Case ArchivKategorie.EnumInterneKategorie.Kalkulation
                        lstrDocuInfoArt = "Kalkulationen"
                    Case ArchivKategorie.EnumInterneKategorie.Zeitvorgabeliste
                        lstrDocuInfoArt = "Zeitvorgabelisten"
                    Case ArchivKategorie.EnumInterneKategorie.Beteiligtenliste
                        lstrDocuInfoArt = "Beteiligtenlisten"
                    Case ArchivKategorie.EnumInterneKategorie.EFBPreisblatt
                        lstrDocuInfoArt = "EFB-Preisblätter"
                    Case ArchivKategorie.EnumInterneKategorie.Deckungsbeitrag
                        lstrDocuInfoArt = "Deckungsbeiträge"
                    Case ArchivKategorie.EnumInterneKategorie.Materialauszug
                        lstrDocuInfoArt = "Materialauszüge"
                    Case ArchivKategorie.EnumInterneKategorie.Einzelmaterialauflistung
                        lstrDocuInfoArt = "Einzelmaterialauflistungen"
                    Case Else
                        Continue For
                End Select

                ' Counts only displayed categories and feeds the Name of the tile and tree node.
                ' For example, the third shown project category is named "P3".
                lintCountKategorien += 1

                ' The group size goes into the header, so four invoices give "Rechnungen (4)". The
                ' total across all shown groups is displayed next to the tree node at the end.
                Dim lintCount As Integer = lgrpTätigkeit.Count
                lintCountTätigkeiten += lintCount

                Dim lstrGUID As String = Guid.NewGuid.ToString
                ' Looks the category up in the full category list, not just the Preview ones, and
                ' takes the first entry with this internal category.
                Dim lKategorie As ArchivKategorie = llstArchivKategorien.Find(Function(k) k.InterneKategorie = lbytCurrKat)
                Dim lstrKundeLiIntNr As String = AppSettings.KundeLieferantInteressent + AppSettings.KundeLieferantInteressentNr
                Dim lstrFullPath As String = Nothing
                ' FullPath is set only when the category has a folder; otherwise it stays Nothing.
                ' The path is the search path for the customer/supplier/prospect key and the
                ' prefixed number, plus "\" and the category folder.
                If Not String.IsNullOrEmpty(lKategorie.Dateiordner) Then
                    'Vorschau-Verzeichnis ermitteln
                    lstrFullPath = ProjektData.GetSearchPath(lstrKundeLiIntNr, pstrPrjRepNr, ArchivKategorie.EnumInterneKategorie.Keine) & "\" & lKategorie.Dateiordner
                End If
                ' PrjRepNr is stored without its prefix, for example "1234" for "P1234".
                ' SetTelefonNotizenSource prefixes it again from the Projekt and Reparatur flags.
                ' Entries are only added here.
                AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = lstrGUID, .BereichDetail = GlobalSettings.BereichDetail.PrjRepDokumente, .Projekt = pbolProjekt, .Reparatur = Not pbolProjekt, .PrjRepNr = Mid(pstrPrjRepNr, 2), .FullPath = lstrFullPath, .Kategorie = lKategorie})

                ' The tile takes the tile view's row height and column width. It gets the same
                ' GUID and the same "P"/"R" plus counter name as its tree node.
                Dim lRadTVItem As New RadTileViewItem With {.Header = lstrDocuInfoArt & " (" & lintCount.ToString & ")", .Height = _DokumentUserCtrl.radtivDokumente.RowHeight.Value, .Width = _DokumentUserCtrl.radtivDokumente.ColumnWidth.Value,
                                                           .Tag = lstrGUID, .IsTabStop = False, .Name = If(pbolProjekt, "P", "R") & lintCountKategorien.ToString}

                Dim lGrid As New Grid
                lGrid.Background = New SolidColorBrush(Colors.White)
                lGrid.HorizontalAlignment = Windows.HorizontalAlignment.Stretch
                lGrid.VerticalAlignment = Windows.VerticalAlignment.Stretch
                ' Double-clicking a tile is handled by the activity tile handler.
                AddHandler lRadTVItem.MouseDoubleClick, AddressOf Evt_radTileViewItemTätigkeit_MouseDoubleClick
                lRadTVItem.Content = lGrid
                ' A single fixed row 95 units high holds the document icon, loaded from a relative
                ' pack URI in the WinArchiv assembly.
                Dim lRowDefinition As New RowDefinition With {.Height = New GridLength(95)}
                lGrid.RowDefinitions.Add(lRowDefinition)
                Dim lImage As New Image With {.Source = New BitmapImage(New Uri("/WinArchiv;component/Graphics/document_64.png", UriKind.Relative)), .Stretch = Stretch.Uniform, .Margin = New Thickness(0, 3, 0, 0)}
                Grid.SetRow(lImage, 0)
                lGrid.Children.Add(lImage)
                _DokumentUserCtrl.radtivDokumente.Items.Add(lRadTVItem)

                ' The tree node mirrors the tile's header and Tag. Its Selected event is handled
                ' by the overview tree handler.
                Dim lRadTVItemTreeView As New RadTreeViewItem With {.Header = lRadTVItem.Header, .Tag = lstrGUID, .Name = If(pbolProjekt, "P", "R") & lintCountKategorien.ToString}
                AddHandler lRadTVItemTreeView.Selected, AddressOf Evt_radtreViewItemPrjRepÜbersicht_Selected
                If pbolProjekt Then
                    radtreitmPrjÜbersicht.Items.Add(lRadTVItemTreeView)
                Else
                    radtreitmRepÜbersicht.Items.Add(lRadTVItemTreeView)
                End If
            Next

            ' Shows the total number of activities across all displayed categories and leaves the
            ' node collapsed.
            If pbolProjekt Then
                txbradtreitmPrjÜbersichtAnzahl.Text = " (" & lintCountTätigkeiten.ToString & ")"
                radtreitmPrjÜbersicht.IsExpanded = False
            Else
                txbradtreitmRepÜbersichtAnzahl.Text = " (" & lintCountTätigkeiten.ToString & ")"
                radtreitmRepÜbersicht.IsExpanded = False
            End If

            SetToolbar(GlobalSettings.BereichDetail.PrjRepÜbersicht)

        Catch ex As Exception
            ' An exception shows an error box. Tiles and nodes already added before the failure
            ' stay in place.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Lists the voice-note files in pArchivMember.FullPath. Only the top level of the folder is
    ''' read. A missing folder is created, and the grid then receives an empty list.
    ''' </summary>
    Private Sub SetSprachnotizenSource(pArchivMember As ArchivMember)
        Try
            Me.Cursor = Cursors.Wait

            Dim llstDocuInfos As New List(Of DocuInfo)
            If Directory.Exists(pArchivMember.FullPath) Then
                Dim ldirKategorieOrder As New DirectoryInfo(pArchivMember.FullPath)
                For Each lfiFile As FileInfo In ldirKategorieOrder.GetFiles
                    ' FileInfo.Extension includes the leading dot and is upper-cased here, so
                    ' ExtensionsSprachnotizen has to hold upper-case entries with the dot to
                    ' match.
                    If Array.IndexOf(GlobalSettings.ExtensionsSprachnotizen, lfiFile.Extension.ToUpper) >= 0 Then
                        llstDocuInfos.Add(DocuInfo.CreateDocuInfo(GlobalSettings.BereichDetail.SprachNotizen, lfiFile.FullName))
                    End If
                Next
            Else
                Directory.CreateDirectory(pArchivMember.FullPath)
            End If

            _SprachnotizenUserCtrl.radgrdDocuInfos.ItemsSource = llstDocuInfos
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills the call grid for the ArchivMember in one of three cases. With neither project nor
    ''' repair and no number, calls are queried by AdressArt plus KundenNr. A project or repair with
    ''' a number is queried as "P" or "R" plus that number. Both queries apply the firm's
    ''' only-with-note setting and its Stichtag.
    ''' </summary>
    Private Sub SetTelefonNotizenSource(pArchivMember As ArchivMember)
        Try
            Me.Cursor = Cursors.Wait

            Dim lstrAdressSuche As String = ""
            Dim llst As New List(Of Common.VB.Data.Entities.Anrufliste)
            ' Any other flag combination matches no branch, and the grid is set to the empty list.
            If Not pArchivMember.Projekt And Not pArchivMember.Reparatur And IsNothing(pArchivMember.PrjRepNr) Then
                llst = ProjektData.GetDataAnrufliste(AppSettings.Kunde.AdressArt + AppSettings.Kunde.KundenNr, "", AppSettings.EinstellungenFirma.NurAnrufeMitNotizAnzeigen, AppSettings.EinstellungenFirma.Stichtag, lstrAdressSuche)
            ElseIf pArchivMember.Projekt And Not pArchivMember.Reparatur And Not IsNothing(pArchivMember.PrjRepNr) Then
                llst = ProjektData.GetDataAnrufliste("", "P" & pArchivMember.PrjRepNr, AppSettings.EinstellungenFirma.NurAnrufeMitNotizAnzeigen, AppSettings.EinstellungenFirma.Stichtag, lstrAdressSuche)
            ElseIf Not pArchivMember.Projekt And pArchivMember.Reparatur And Not IsNothing(pArchivMember.PrjRepNr) Then
                llst = ProjektData.GetDataAnrufliste("", "R" & pArchivMember.PrjRepNr, AppSettings.EinstellungenFirma.NurAnrufeMitNotizAnzeigen, AppSettings.EinstellungenFirma.Stichtag, lstrAdressSuche)
            End If

            _TelefonatUserCtrl.radgrdTelefonate.ItemsSource = llst
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            ' Return skips the grid assignment, but Finally still resets the cursor.
            Return
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adjusts menu visibility for an area value from GlobalSettings.BereichDetail. A value of 0
    ''' hides every top-level menu item. Any other value first makes them all visible and then
    ''' collapses per area. That order matters: without the reset, items hidden for the previous
    ''' area would stay hidden.
    ''' </summary>
    Private Sub SetToolbar(pintBereichSelected As Integer)
        Try
            ' The headline text appears only for the mail area, and only when module 1200 is
            ' licensed.
            If pintBereichSelected = GlobalSettings.BereichDetail.Mails Then
                If AppSettings.Lizenzierung.IstModulAktiviert(1200) Then
                    radmnuitmHeadline.Header = "Rechtssichere E-Mail-Archivierung"
                Else
                    radmnuitmHeadline.Header = String.Empty
                End If
            Else
                radmnuitmHeadline.Header = String.Empty
            End If

            ' Only RadMenuItem entries are toggled; other kinds of entries in the menu are left
            ' unchanged.
            For Each lItem In radmnuMain.Items
                If TypeOf lItem Is RadMenuItem Then
                    If pintBereichSelected = 0 Then
                        CType(lItem, RadMenuItem).Visibility = Visibility.Collapsed
                    Else
                        CType(lItem, RadMenuItem).Visibility = Visibility.Visible
                    End If
                End If
            Next

            Select Case pintBereichSelected
                Case GlobalSettings.BereichDetail.KategorienDokument
                    radmnuitmNeu.Visibility = Visibility.Collapsed
                    radmnuitmÄndern.Visibility = Visibility.Collapsed
                    radmnuitmPrint.Visibility = Visibility.Collapsed
                    ' The call-note checkbox is Hidden rather than Collapsed, so it keeps its
                    ' layout space. Only the phone-note area makes it visible.
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Hidden
                Case GlobalSettings.BereichDetail.KategorienTaetigkeit
                    radmnuitmZuordnen.Visibility = Visibility.Collapsed
                    radmnuitmExplorer.Visibility = Visibility.Collapsed
                    radmnuitmSelectAll.Visibility = Visibility.Collapsed
                    radmnuitmPrint.Visibility = Visibility.Collapsed
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Hidden
                Case GlobalSettings.BereichDetail.Bilder
                    radmnuitmNeu.Visibility = Visibility.Collapsed
                    radmnuitmÄndern.Visibility = Visibility.Collapsed
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Hidden
                Case GlobalSettings.BereichDetail.Briefe, GlobalSettings.BereichDetail.SprachNotizen
                    radmnuitmNeu.Visibility = Visibility.Collapsed
                    radmnuitmÄndern.Visibility = Visibility.Collapsed
                    radmnuitmPrint.Visibility = Visibility.Collapsed
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Hidden
                Case GlobalSettings.BereichDetail.Mails
                    radmnuitmZuordnen.Visibility = Visibility.Collapsed
                    radmnuitmNeu.Visibility = Visibility.Collapsed
                    radmnuitmÄndern.Visibility = Visibility.Collapsed
                    ' When module 1200 is licensed, delete, explorer and select-all are also
                    ' collapsed for mails.
                    radmnuitmLöschen.Visibility = If(AppSettings.Lizenzierung.IstModulAktiviert(1200), Visibility.Collapsed, Visibility.Visible)
                    radmnuitmExplorer.Visibility = If(AppSettings.Lizenzierung.IstModulAktiviert(1200), Visibility.Collapsed, Visibility.Visible)
                    radmnuitmSelectAll.Visibility = If(AppSettings.Lizenzierung.IstModulAktiviert(1200), Visibility.Collapsed, Visibility.Visible)
                    radmnuitmPrint.Visibility = Visibility.Collapsed
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Hidden
                Case GlobalSettings.BereichDetail.TelefonNotizen
                    radmnuitmZuordnen.Visibility = Visibility.Collapsed
                    radmnuitmExplorer.Visibility = Visibility.Collapsed
                    radmnuitmSelectAll.Visibility = Visibility.Collapsed
                    radmnuitmPrint.Visibility = Visibility.Collapsed
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Visible
                    ' Syncs the checkbox with the firm setting, which SetTelefonNotizenSource also
                    ' passes to its query.
                    chkNurAnrufeNotizAnzeigen.IsChecked = AppSettings.EinstellungenFirma.NurAnrufeMitNotizAnzeigen
                Case GlobalSettings.BereichDetail.Besuche
                    radmnuitmZuordnen.Visibility = Visibility.Collapsed
                    radmnuitmExplorer.Visibility = Visibility.Collapsed
                    radmnuitmSelectAll.Visibility = Visibility.Collapsed
                    radmnuitmPrint.Visibility = Visibility.Collapsed
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Hidden
                Case GlobalSettings.BereichDetail.Bautagebücher, GlobalSettings.BereichDetail.DokuApp
                    radmnuitmZuordnen.Visibility = Visibility.Collapsed
                    radmnuitmNeu.Visibility = Visibility.Collapsed
                    radmnuitmÄndern.Visibility = Visibility.Collapsed
                    radmnuitmLöschen.Visibility = Visibility.Collapsed
                    radmnuitmSelectAll.Visibility = Visibility.Collapsed
                    radmnuitmPrint.Visibility = Visibility.Collapsed
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Hidden
                Case GlobalSettings.BereichDetail.Notizen
                    radmnuitmNeu.Visibility = Visibility.Collapsed
                    radmnuitmÄndern.Visibility = Visibility.Collapsed
                    radmnuitmPrint.Visibility = Visibility.Collapsed
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Hidden
                ' Both overview-style areas collapse every item named in this method, leaving only
                ' other top-level items visible.
                Case GlobalSettings.BereichDetail.Verlauf, GlobalSettings.BereichDetail.PrjRepÜbersicht
                    radmnuitmZuordnen.Visibility = Visibility.Collapsed
                    radmnuitmExplorer.Visibility = Visibility.Collapsed
                    radmnuitmNeu.Visibility = Visibility.Collapsed
                    radmnuitmÄndern.Visibility = Visibility.Collapsed
                    radmnuitmLöschen.Visibility = Visibility.Collapsed
                    radmnuitmSelectAll.Visibility = Visibility.Collapsed
                    radmnuitmPrint.Visibility = Visibility.Collapsed
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Hidden
                Case GlobalSettings.BereichDetail.PrjRepDokumente
                    radmnuitmZuordnen.Visibility = Visibility.Collapsed
                    radmnuitmExplorer.Visibility = Visibility.Collapsed
                    radmnuitmNeu.Visibility = Visibility.Collapsed
                    radmnuitmÄndern.Visibility = Visibility.Collapsed
                    radmnuitmPrint.Visibility = Visibility.Collapsed
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Hidden
                Case GlobalSettings.BereichDetail.CAD
                    radmnuitmNeu.Visibility = Visibility.Collapsed
                    radmnuitmÄndern.Visibility = Visibility.Collapsed
                    radmnuitmPrint.Visibility = Visibility.Collapsed
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Hidden
                ' OP collapses every top-level RadMenuItem again, undoing the reset above. Areas
                ' not matched by any case keep all items visible.
                Case GlobalSettings.BereichDetail.OP
                    chkNurAnrufeNotizAnzeigen.Visibility = Visibility.Hidden
                    For Each lItem In radmnuMain.Items
                        If TypeOf lItem Is RadMenuItem Then
                            CType(lItem, RadMenuItem).Visibility = Visibility.Collapsed
                        End If
                    Next
            End Select

        Catch ex As Exception
            ' Errors are reported in a message box, and any visibility changes made before the
            ' failure remain.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

End Class
