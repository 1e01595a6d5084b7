' Fills the main window's detail views from archive folders and from data queried through
' ProjektData. SetKategorien rebuilds the user category nodes in the tree view. It keeps them in
' _TreeViewItemsKategorien so the next call can remove them first. Each Set…Source method takes
' the selected ArchivMember and loads one view: a document or activity grid for a category, a mail
' grid filtered by ExtensionsMails, a grid of open items, or tiles for journal notes, dunning
' entries or project and repair documents. Every method reports exceptions through
' CdMsgBox.ShowErr and resets its wait cursor or info panel in Finally. The tile methods only
' append to radtivDokumente and never clear it.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading
Imports Common.VB.Dialogs
Imports Common.VB.Helpers
Imports Common.WPF
Imports Common.WPF.Controls
Imports Common.WPF.Dialogs
Imports MsgReader
Imports MsgReader.Outlook
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports WinArchivData

Partial Public Class Main
    Inherits Window

#Region "Members"

#Region "TreeViewItems"

#End Region ' TreeViewItems

#End Region ' Members

#Region "Public Methods"


#End Region ' Public Methods

#Region "Private Methods"


#Region "TreeView Node Source"

    ''' <summary>
    ''' Rebuilds the category nodes: it removes the nodes added by the previous call, then adds one
    ''' node per category of kind EnumKategorieArt.Eigene, queried with an empty filter string.
    ''' </summary>
    Private Sub SetKategorien()

        Try

            ' On the first call the list is still Nothing, so there is nothing to remove.
            If Not IsNothing(_TreeViewItemsKategorien) AndAlso _TreeViewItemsKategorien.Count > 0 Then
                For Each RadTreeViewItem In _TreeViewItemsKategorien
                    Me.radtreDetails.Items.Remove(RadTreeViewItem)
                Next
            End If

            ' A new list is created so that only the nodes added in this pass are tracked for the
            ' next rebuild.
            _TreeViewItemsKategorien = New List(Of RadTreeViewItem)

            Dim i As Int32 = 0
            Dim ArchivKategorien As List(Of ArchivKategorie) = ProjektData.GetArchivKategorien(ArchivKategorie.EnumKategorieArt.Eigene, "")
            For Each ArchivKategorie In ArchivKategorien
                i += 1
                ' The node name comes from a 1-based counter padded to two digits, so the third
                ' category gets "Kategorie_03" and the 100th gets "Kategorie_100". Tag holds the
                ' same Bezeichnung as the header.
                Dim RadTreeViewItem As New RadTreeViewItem() With {
                    .Name = "Kategorie_" & i.ToString("00"),
                    .Header = ArchivKategorie.Bezeichnung,
                    .FontSize = 13,
                    .DefaultImageSrc = ArchivKategorie.IconPath,
                    .Tag = ArchivKategorie.Bezeichnung
                }

                ' Removing the handler before adding it keeps a node from being subscribed twice.
                ' On a brand-new item the removal does nothing.
                RemoveHandler RadTreeViewItem.Expanded, AddressOf Evt_radtreitmParent_Expanded
                AddHandler RadTreeViewItem.Expanded, AddressOf Evt_radtreitmParent_Expanded

                _TreeViewItemsKategorien.Add(RadTreeViewItem)
                ' Inserting at Count - 1 places each node in front of the tree's last item, so the
                ' categories keep their query order and stay above that last node. On an empty
                ' tree the index is -1, Insert throws, and the Catch shows the error while the
                ' nodes added so far remain.
                Me.radtreDetails.Items.Insert(Me.radtreDetails.Items.Count - 1, RadTreeViewItem)
            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the view for a category node. Document categories list the category folder's files in
    ''' a grid, and activity categories list activities filtered by the category's Bezeichnung.
    ''' </summary>
    Private Sub SetKategorienSource(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)

        Try
            Me.Cursor = Cursors.Wait

            ' A missing folder is created first, so GetFiles returns an empty array and the grid
            ' shows an empty list.
            If pArchivMember.Kategorie.KategorieTyp = ArchivKategorie.EnumKategorieTyp.Dokument Then
                If Not Directory.Exists(pArchivMember.FullPath) Then
                    Directory.CreateDirectory(pArchivMember.FullPath)
                End If
                Dim di As DirectoryInfo = New DirectoryInfo(pArchivMember.FullPath)
                ' GetFiles reads only the top level of the folder and takes every file whatever
                ' its extension.
                Dim fileInfos As FileInfo() = di.GetFiles()
                Dim Docuinfos As List(Of DocuInfo) = New List(Of DocuInfo)()

                For Each fi As FileInfo In fileInfos
                    Docuinfos.Add(DocuInfo.CreateDocuInfo(BereichDetail.KategorienDokument, fi.FullName))
                Next

                ' Assigning a new list replaces the grid's previous rows.
                _KategorieDokUserCtrl.radgrdDocuInfos.ItemsSource = Docuinfos

            ElseIf pArchivMember.Kategorie.KategorieTyp = ArchivKategorie.EnumKategorieTyp.Taetigkeit Then

                Dim Tätigkeiten As List(Of Tätigkeit) = New List(Of Tätigkeit)()

                ' There are three accepted cases: neither project nor repair and no number gives
                ' the customer-wide query, project plus a number gives the project query, and
                ' repair plus a number gives the repair query. Any other combination runs no query
                ' and leaves the grid empty.
                If Not pArchivMember.Projekt And Not pArchivMember.Reparatur And IsNothing(pArchivMember.PrjRepNr) Then
                    ProjektData.GetDataTätigkeiten(False, False, Nothing, Tätigkeiten, AppSettings.Kunde.KundenNr, "", "", -1, pArchivMember.Kategorie.Bezeichnung)
                ElseIf pArchivMember.Projekt And Not pArchivMember.Reparatur And Not IsNothing(pArchivMember.PrjRepNr) Then
                    ProjektData.GetDataTätigkeiten(True, False, Nothing, Tätigkeiten, AppSettings.Kunde.KundenNr, pArchivMember.PrjRepNr, "", -1, pArchivMember.Kategorie.Bezeichnung)
                ElseIf Not pArchivMember.Projekt And pArchivMember.Reparatur And Not IsNothing(pArchivMember.PrjRepNr) Then
                    ProjektData.GetDataTätigkeiten(False, True, Nothing, Tätigkeiten, AppSettings.Kunde.KundenNr, pArchivMember.PrjRepNr, "", -1, pArchivMember.Kategorie.Bezeichnung)
                End If

                ' The list is assigned even when no query ran, which clears the grid.
                _KategorieTatUserCtrl.radgrdKategorieTat.ItemsSource = Tätigkeiten
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Setting Cursor to Nothing removes the local override, so the window's default cursor
            ' applies again.
            Me.Cursor = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Lists the mail files of the member's folder in the mail grid. It clears the preview and
    ''' tries to keep the previously selected row.
    ''' </summary>
    Private Sub SetMailsSource(pArchivMember As ArchivMember)

        Try
            Me.Cursor = Cursors.Wait
            Dim docuInfos As List(Of DocuInfo) = New List(Of DocuInfo)()

            If Directory.Exists(pArchivMember.FullPath) Then
                Dim di As DirectoryInfo = New DirectoryInfo(pArchivMember.FullPath)
                Dim fileInfos As FileInfo() = di.GetFiles()

                For Each fi As FileInfo In fileInfos
                    ' FileInfo.Extension includes the leading dot and is uppercased, so a file
                    ' "a.msg" is compared as ".MSG" and kept only if ExtensionsMails holds exactly
                    ' that string.
                    If Array.IndexOf(ExtensionsMails, fi.Extension.ToUpper()) >= 0 Then
                        docuInfos.Add(DocuInfo.CreateDocuInfo(BereichDetail.Mails, fi.FullName))
                    End If
                Next
            Else
                ' A missing folder is created so later calls find it; the grid then shows an empty
                ' list.
                Directory.CreateDirectory(pArchivMember.FullPath)
            End If

            _MailUserCtrl.ClearMsgFilePreview()

            ' Das ausgewählte DocuInfo-Objekt setzen, anhand der Info wird dann das passende Element im Grid vorausgewählt.
            Dim selectedDocuInfo As DocuInfo = Nothing
            ' When several rows are selected, only the last entry of SelectedItems is remembered.
            If _MailUserCtrl.radgrdMails.SelectedItems.Count > 0 Then
                selectedDocuInfo = TryCast(_MailUserCtrl.radgrdMails.SelectedItems(_MailUserCtrl.radgrdMails.SelectedItems.Count - 1), DocuInfo)
            End If

            _MailUserCtrl.radgrdMails.ItemsSource = docuInfos
            _MailUserCtrl.radgrdMails.Rebind()
            ' The selection is cleared explicitly after rebinding, so no stale row stays selected
            ' if the lookup below finds nothing.
            _MailUserCtrl.radgrdMails.SelectedItem = Nothing

            If Not IsNothing(selectedDocuInfo) Then
                ' The lookup compares references, so the row is reselected only if docuInfos
                ' contains that very object. Otherwise FirstOrDefault returns Nothing and the grid
                ' stays without a selection.
                _MailUserCtrl.radgrdMails.SelectedItem = docuInfos.FirstOrDefault(Function(x) (x Is selectedDocuInfo))
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds one tile per note file with extension .ANT, .ONE or .JNT found in the member's folder.
    ''' </summary>
    Private Sub SetNotizenSource(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)

        'Notizen haben noch einen reservierten Bereich im Dokumentenordner,
        'da Notizen Projektorientiert angelegt werden!

        Try
            Me.Cursor = Cursors.Wait

            ' GetFiles queries the disk when it is called, so creating the folder after building
            ' the DirectoryInfo still works and yields an empty array.
            Dim di As DirectoryInfo = New DirectoryInfo(pArchivMember.FullPath)
            If Not Directory.Exists(pArchivMember.FullPath) Then
                Directory.CreateDirectory(pArchivMember.FullPath)
            End If
            Dim fileInfos As FileInfo() = di.GetFiles()

            If fileInfos.Length > 0 Then
                For Each FileInf As FileInfo In fileInfos
                    ' The header has three lines: "Journal", the last write time formatted as
                    ' day.month.year hours:minutes, and the file name.
                    If FileInf.Extension.ToUpper = ".ANT" Or FileInf.Extension.ToUpper = ".ONE" Or FileInf.Extension.ToUpper = ".JNT" Then
                        Dim Datei As String = "Journal" & vbNewLine & FileInf.LastWriteTime.ToString("dd.MM.yyyy HH:mm") & vbNewLine & FileInf.Name
                        ' The tile size follows the tile view's RowHeight and ColumnWidth, and Tag
                        ' carries the file's full path.
                        Dim RadTileViewItem As New RadTileViewItem With {.Header = Datei, .Height = _DokumentUserCtrl.radtivDokumente.RowHeight.Value,
                                                                         .Width = _DokumentUserCtrl.radtivDokumente.ColumnWidth.Value, .Tag = FileInf.FullName, .IsTabStop = False}

                        ' Each tile's content is a white grid with a 70-pixel row for the icon and
                        ' a 35-pixel row for the file name.
                        Dim g As New Grid()
                        g.Background = New SolidColorBrush(Colors.White)
                        g.HorizontalAlignment = HorizontalAlignment.Stretch
                        g.VerticalAlignment = VerticalAlignment.Stretch
                        ' The handler is attached to each newly created tile, so every tile is
                        ' subscribed once.
                        AddHandler RadTileViewItem.MouseDoubleClick, AddressOf Evt_radTileViewItemDokument_MouseDoubleClick

                        RadTileViewItem.Content = g

                        Dim rowDef1 As New RowDefinition() With {
                         .Height = New GridLength(70)
                         }

                        Dim rowDef2 As New RowDefinition() With {
                             .Height = New GridLength(35)
                             }

                        g.RowDefinitions.Add(rowDef1)
                        g.RowDefinitions.Add(rowDef2)

                        Dim i As New Image()
                        ' The relative pack URI loads the icon from the WinArchiv assembly's
                        ' resources.
                        i.Source = New BitmapImage(New Uri("/WinArchiv;component/Graphics/document_64.png", UriKind.Relative))
                        i.Stretch = Stretch.Uniform
                        i.Margin = New Thickness(0, 2, 0, 0)
                        Grid.SetRow(i, 0)
                        g.Children.Add(i)

                        Dim t As New TextBlock()
                        t.Text = FileInf.Name
                        t.VerticalAlignment = VerticalAlignment.Center
                        t.HorizontalAlignment = HorizontalAlignment.Center
                        Grid.SetRow(t, 1)
                        g.Children.Add(t)

                        _DokumentUserCtrl.radtivDokumente.Items.Add(RadTileViewItem)
                    End If
                Next
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Adds one tile per dunning activity (internal category OPMahnung) for the customer, project
    ''' or repair. It uses the same three-case selection as SetKategorienSource with no category
    ''' name.
    ''' </summary>
    Private Sub SetOPDokumenteSource(pArchivMember As ArchivMember)

        Try
            Me.Cursor = Cursors.Wait

            Dim interneKatList As New List(Of ArchivKategorie.EnumInterneKategorie)
            interneKatList.Add(ArchivKategorie.EnumInterneKategorie.OPMahnung)

            Dim TätigkeitenListe As List(Of Tätigkeit) = New List(Of Tätigkeit)()

            If Not pArchivMember.Projekt And Not pArchivMember.Reparatur And IsNothing(pArchivMember.PrjRepNr) Then
                ProjektData.GetDataTätigkeiten(False, False, interneKatList, TätigkeitenListe, AppSettings.Kunde.KundenNr, "", "", -1, "")
            ElseIf pArchivMember.Projekt And Not pArchivMember.Reparatur And Not IsNothing(pArchivMember.PrjRepNr) Then
                ProjektData.GetDataTätigkeiten(True, False, interneKatList, TätigkeitenListe, AppSettings.Kunde.KundenNr, pArchivMember.PrjRepNr, "", -1, "")
            ElseIf Not pArchivMember.Projekt And pArchivMember.Reparatur And Not IsNothing(pArchivMember.PrjRepNr) Then
                ProjektData.GetDataTätigkeiten(False, True, interneKatList, TätigkeitenListe, AppSettings.Kunde.KundenNr, pArchivMember.PrjRepNr, "", -1, "")
            End If

            For Each Taetigkeit In TätigkeitenListe

                ' "OP-Mahnung" remains the header when ZusatzInfo has no "RECHNUNGSNR".
                Dim Datei As String = "OP-Mahnung"

                ' The search is case-insensitive because it runs on the uppercased text, but the
                ' header keeps the original casing from the marker to the end. For "Text
                ' Rechnungsnr 4711 Mahnstufe 2" the header becomes "Rechnungsnr 4711 " and
                ' "Mahnstufe 2" on a second line, with the split at index 17. A ZusatzInfo of
                ' Nothing throws here and stops the remaining tiles.
                If Taetigkeit.ZusatzInfo.ToUpper.Contains("RECHNUNGSNR") Then
                    Datei = Taetigkeit.ZusatzInfo.Substring(Taetigkeit.ZusatzInfo.ToUpper.IndexOf("RECHNUNGSNR"))
                    Dim intMahnsturufe As Int32 = Datei.ToUpper.IndexOf("MAHNSTUFE")
                    If intMahnsturufe >= 0 Then Datei = Datei.Substring(0, intMahnsturufe) & vbNewLine & Datei.Substring(intMahnsturufe)
                End If

                ' File.Exists returns False for missing, empty or Nothing paths, and such tiles
                ' get a LightSalmon background instead of white.
                Dim fileExists As Boolean = File.Exists(Taetigkeit.DateiName)
                Dim RadTileViewItem As New RadTileViewItem With {.Header = Datei, .Height = _DokumentUserCtrl.radtivDokumente.RowHeight.Value,
                                                                     .Width = _DokumentUserCtrl.radtivDokumente.ColumnWidth.Value, .Tag = Taetigkeit.DateiName, .IsTabStop = False}
                ' The name encodes the activity's record number, so each tile can be matched back
                ' to its record.
                RadTileViewItem.Name = "RecNr" & Taetigkeit.RecordNr.ToString()

                Dim g As New Grid()
                g.Background = New SolidColorBrush(If(fileExists, Colors.White, Colors.LightSalmon))
                g.HorizontalAlignment = HorizontalAlignment.Stretch
                g.VerticalAlignment = VerticalAlignment.Stretch
                AddHandler RadTileViewItem.MouseDoubleClick, AddressOf Evt_radTileViewItemDokument_MouseDoubleClick
                ' Unlike note tiles, dunning tiles also react to a single left click.
                AddHandler RadTileViewItem.MouseLeftButtonDown, AddressOf Evt_radTileViewItemDokument_MouseLeftButtonDown

                RadTileViewItem.Content = g

                Dim rowDef1 As New RowDefinition() With {
                .Height = New GridLength(70)
            }

                Dim rowDef2 As New RowDefinition() With {
                    .Height = New GridLength(35)
                }

                g.RowDefinitions.Add(rowDef1)
                g.RowDefinitions.Add(rowDef2)

                Dim i As New Image()
                i.Source = New BitmapImage(New Uri("/WinArchiv;component/Graphics/document_64.png", UriKind.Relative))
                i.Stretch = Stretch.Uniform
                i.Margin = New Thickness(0, 3, 0, 0)
                Grid.SetRow(i, 0)
                g.Children.Add(i)

                Dim t As New TextBlock()
                ' The footer shows the activity's date, not the file's time stamp.
                t.Text = "Datum: " & Taetigkeit.Datum.ToString("dd.MM.yyyy HH:mm") & " Uhr"
                t.VerticalAlignment = VerticalAlignment.Center
                t.HorizontalAlignment = HorizontalAlignment.Center
                Grid.SetRow(t, 1)
                g.Children.Add(t)

                _DokumentUserCtrl.radtivDokumente.Items.Add(RadTileViewItem)

            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Fills the open-items grid for the member's DokuTyp. It uses the same three cases as the
    ''' activity queries, and any other combination leaves the grid empty.
    ''' </summary>
    Private Sub SetOPSource(pArchivMember As ArchivMember)


        Try
            Me.Cursor = Cursors.Wait

            Dim OPList As New List(Of OPInfo)

            If Not pArchivMember.Projekt And Not pArchivMember.Reparatur And IsNothing(pArchivMember.PrjRepNr) Then
                ProjektData.GetDataOP(False, False, OPList, AppSettings.Kunde.KundenNr, pArchivMember.DokuTyp, "", "", -1)
            ElseIf pArchivMember.Projekt And Not pArchivMember.Reparatur And Not IsNothing(pArchivMember.PrjRepNr) Then
                ProjektData.GetDataOP(True, False, OPList, AppSettings.Kunde.KundenNr, pArchivMember.DokuTyp, pArchivMember.PrjRepNr, "", -1)
            ElseIf Not pArchivMember.Projekt And pArchivMember.Reparatur And Not IsNothing(pArchivMember.PrjRepNr) Then
                ProjektData.GetDataOP(False, True, OPList, AppSettings.Kunde.KundenNr, pArchivMember.DokuTyp, pArchivMember.PrjRepNr, "", -1)
            End If

            _OPUserCtrl.radgrdOP.ItemsSource = OPList

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Adds one tile per activity of the category's internal category. Project or repair and the
    ''' number come from PrjRepÜbersichtHelper, not from the member's flags.
    ''' </summary>
    Private Sub SetPrjRepDokumenteSource(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)
        'Kategorie-Dok Source to View

        Try
            ' The info panel stands in for a wait cursor here and is hidden again in Finally.
            InfoPanel("Bitte etwas Geduld, Dokumente werden geprüft... ", True)

            'Katgeorie holen
            Dim Kategorie As ArchivKategorie = pArchivMember.Kategorie

            ' 'Source aufbauen mit zugehörigen Angeboten, Rechnungen, ÖPs, Gutuschriften
            Dim Tätigkeiten As List(Of Tätigkeit) = New List(Of Tätigkeit)()

            Dim intKats As New List(Of ArchivKategorie.EnumInterneKategorie) From {Kategorie.InterneKategorie}

            ' The two flags are always opposite: IsProjekt True runs the project query, and False
            ' runs the repair query.
            ProjektData.GetDataTätigkeiten(PrjRepÜbersichtHelper.IsProjekt, Not PrjRepÜbersichtHelper.IsProjekt, intKats, Tätigkeiten, AppSettings.Kunde.KundenNr, PrjRepÜbersichtHelper.PrjRepNr, "", -1, "")

            Dim strBezeichnung As String = String.Empty
            For Each Taetigkeit In Tätigkeiten
                strBezeichnung = String.Empty
                ' The category's display name is the default header for every internal category.
                strBezeichnung = Kategorie.BezeichnungAnzeigeName

                Select Case Kategorie.InterneKategorie
                    Case ArchivKategorie.EnumInterneKategorie.Angebot
                        ' For offers the number is appended in parentheses, so display name "X"
                        ' and PrjRepNr "123" give "X (123)".
                        strBezeichnung = strBezeichnung & " (" & Taetigkeit.PrjRepNr & ")"

                    Case ArchivKategorie.EnumInterneKategorie.OPMahnung, ArchivKategorie.EnumInterneKategorie.Rechnung
                        'geändert am 15.05.2020
                        If Taetigkeit.ZusatzInfo.ToUpper.Contains("RECHNUNGSNR") Then
                            ' "RECHNUNGSNR" is checked first, and "GUTSCHRIFTSNR" only when it is
                            ' absent. The header runs from the marker to the end without a line
                            ' break, and when neither marker is present the display name stays.
                            strBezeichnung = Taetigkeit.ZusatzInfo.Substring(Taetigkeit.ZusatzInfo.ToUpper.IndexOf("RECHNUNGSNR"))
                        ElseIf Taetigkeit.ZusatzInfo.ToUpper.Contains("GUTSCHRIFTSNR") Then
                            strBezeichnung = Taetigkeit.ZusatzInfo.Substring(Taetigkeit.ZusatzInfo.ToUpper.IndexOf("GUTSCHRIFTSNR"))
                        End If
                End Select

                Dim RadTileViewItem As New RadTileViewItem With {.Header = strBezeichnung, .Height = _DokumentUserCtrl.radtivDokumente.RowHeight.Value,
                                                                     .Width = _DokumentUserCtrl.radtivDokumente.ColumnWidth.Value, .Tag = Taetigkeit.DateiName, .IsTabStop = False}
                RadTileViewItem.Name = "RecNr" & Taetigkeit.RecordNr.ToString()
                ' The tooltip shows the complete ZusatzInfo, because the header may be only its
                ' tail.
                RadTileViewItem.ToolTip = Taetigkeit.ZusatzInfo

                ' Tiles whose file is missing get a LightSalmon background, as in
                ' SetOPDokumenteSource.
                Dim fileExists As Boolean = File.Exists(Taetigkeit.DateiName)
                Dim g As New Grid()
                g.Background = New SolidColorBrush(If(fileExists, Colors.White, Colors.LightSalmon))
                g.HorizontalAlignment = HorizontalAlignment.Stretch
                g.VerticalAlignment = VerticalAlignment.Stretch
                AddHandler RadTileViewItem.MouseDoubleClick, AddressOf Evt_radTileViewItemDokument_MouseDoubleClick
                AddHandler RadTileViewItem.MouseLeftButtonDown, AddressOf Evt_radTileViewItemDokument_MouseLeftButtonDown

                RadTileViewItem.Content = g

                Dim rowDef1 As New RowDefinition() With {
                                 .Height = New GridLength(70)
                                 }

                Dim rowDef2 As New RowDefinition() With {
                                     .Height = New GridLength(35)
                                     }

                g.RowDefinitions.Add(rowDef1)
                g.RowDefinitions.Add(rowDef2)


                Dim i As New Image()
                With i
                    .Stretch = Stretch.Uniform
                    .Margin = New Thickness(0, 3, 0, 0)
                    If Taetigkeit.DokuQuelle = "K" Then
                        ' Dokumente, die über die KundenApp hinzugefügt wurden
                        .Source = New BitmapImage(New Uri("/WinArchiv;component/Graphics/DokuApp_60.png", UriKind.Relative))
                    Else
                        ' Standard-Dokument-Icon
                        .Source = New BitmapImage(New Uri("/WinArchiv;component/Graphics/document_64.png", UriKind.Relative))
                    End If
                End With
                Grid.SetRow(i, 0)
                g.Children.Add(i)

                Dim t As New TextBlock()
                t.Text = "Datum: " & Taetigkeit.Datum.ToString("dd.MM.yyyy HH:mm") & " Uhr"
                t.VerticalAlignment = VerticalAlignment.Center
                t.HorizontalAlignment = HorizontalAlignment.Center
                Grid.SetRow(t, 1)
                g.Children.Add(t)

                _DokumentUserCtrl.radtivDokumente.Items.Add(RadTileViewItem)
            Next
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' The panel is hidden even when an exception was shown.
            InfoPanel(String.Empty, False)
        End Try
    End Sub

#End Region ' TreeView Node Source

#End Region ' Private Methods

End Class
