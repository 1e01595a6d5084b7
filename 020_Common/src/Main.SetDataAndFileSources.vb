' Fills the main window's views for one archive member and sets up the window's header, tray icon
' and project/order data. The picture, letter, CAD and DokuApp methods each read the files in the
' member's FullPath directory and filter them by extension. Pictures and letters become DocuInfo
' objects bound to a view model or grid, while CAD and DokuApp files become RadTileViewItem tiles
' added to the document tile view. SetData loads project ("P") and order ("R") data for the
' current customer number and then rebuilds the overview tree items. SetHeaderData shows the
' customer's address and collapses the rows of empty fields. Each method catches its own
' exceptions and reports them through CdMsgBox.ShowErr, and any method that sets the wait cursor
' resets it in Finally.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports MsgReader
Imports LabelTemplateFrx
Imports Common.VB
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls
Imports System.Xaml
Imports System.Linq
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports WinArchivData
Imports Common.VB.FileIO
Imports TXTextControl.Zip
Imports System.ComponentModel

Partial Public Class Main
    Inherits Window

    ''' <summary>
    ''' Lists the member's image files, newest first, into a new PhotoViewerViewModel. That view
    ''' model replaces the photo viewer's DataContext, so earlier photos are never mixed in.
    ''' </summary>
    Private Sub SetBilderSource(ByVal pArchivMember As ArchivMember)
        Try

            ' The DirectoryInfo is built before the folder may exist; this works because GetFiles
            ' reads the disk only when it is called below.
            Dim dirInfoParent As DirectoryInfo = New DirectoryInfo(pArchivMember.FullPath)

            ' The folder is created first so GetFiles cannot fail on a missing directory; a
            ' freshly created folder simply gives an empty photo list.
            If Not Directory.Exists(pArchivMember.FullPath) Then
                Directory.CreateDirectory(pArchivMember.FullPath)
            End If

            Dim listBildfiles As List(Of FileInfo)
            Dim listBildfilesSorted As List(Of FileInfo)

            ' Matching uses the upper-cased extension with its dot, e.g. "Foto.jpg" gives ".JPG",
            ' so ExtensionsBilder must hold upper-case entries to match.
            listBildfiles = dirInfoParent.GetFiles.Where(Function(fi) GlobalSettings.ExtensionsBilder.Contains(fi.Extension.ToUpper)).ToList
            ' CreationTime descending puts the most recently created file at index 0 of the
            ' viewer's Photos.
            listBildfilesSorted = listBildfiles.OrderByDescending(Function(fi) fi.CreationTime).ToList

            Dim viewModel As ViewModels.PhotoViewerViewModel = New ViewModels.PhotoViewerViewModel

            For Each fi As FileInfo In listBildfilesSorted
                Dim photoDocuInfo As WinArchivData.DocuInfo
                photoDocuInfo = WinArchivData.DocuInfo.CreateDocuInfo(GlobalSettings.BereichDetail.Bilder, fi.FullName)
                viewModel.Photos.Add(photoDocuInfo)
            Next
            ' Assigned only after every DocuInfo was built, so if listing or creation throws, the
            ' viewer keeps its previous DataContext.
            _PhotoViewer.DataContext = viewModel
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the letter list from two sources: files with a letter extension in the member's
    ''' folder, plus activity entries that ProjektData appends to the same list. The result is bound
    ''' to the letters grid.
    ''' </summary>
    Private Sub SetBriefeSource(ByVal pArchivMember As ArchivMember)
        Try
            Me.Cursor = Cursors.Wait

            Dim listDocuInfos = New List(Of WinArchivData.DocuInfo)

            ' A missing folder is created, and the file scan is skipped because the new folder has
            ' no files yet; activities are still added below.
            If Directory.Exists(pArchivMember.FullPath) Then

                Dim dirInfoParent As DirectoryInfo = New DirectoryInfo(pArchivMember.FullPath)
                Dim fileinfos As FileInfo() = dirInfoParent.GetFiles()

                For Each fi As FileInfo In fileinfos
                    ' ExtensionsBriefe is searched with the upper-cased extension, so the same
                    ' upper-case rule as for pictures applies.
                    If Array.IndexOf(GlobalSettings.ExtensionsBriefe, fi.Extension.ToUpper) >= 0 Then
                        listDocuInfos.Add(WinArchivData.DocuInfo.CreateDocuInfo(GlobalSettings.BereichDetail.Briefe, fi.FullName))
                    End If
                Next
            Else
                Directory.CreateDirectory(pArchivMember.FullPath)
            End If

            'Tätigkeiten (nicht in extra MemberType):
            If Not pArchivMember.Projekt AndAlso IsNothing(pArchivMember.PrjRepNr) Then
                ' A member that is neither a project nor has a PrjRepNr gets the customer-level
                ' activities, passed with empty number filters.
                ProjektData.GetDataBriefeTätigkeiten(listDocuInfos, AppSettings.Kunde.KundenNr, "", "")
            ElseIf pArchivMember.Projekt AndAlso Not IsNothing(pArchivMember.PrjRepNr) Then
                ' A project member with a PrjRepNr gets only that number's activities. A project
                ' without a number, or a non-project with one, gets no activities at all.
                ProjektData.GetDataBriefeTätigkeiten(listDocuInfos, AppSettings.Kunde.KundenNr, pArchivMember.PrjRepNr, "")
            End If

            ' The list is bound after all additions are made; as a plain List it raises no change
            ' notifications, so the grid shows the state at this point.
            _BriefeUserCtrl.radgrdDocuInfos.ItemsSource = listDocuInfos

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Setting Cursor to Nothing removes the window-level override and returns to the
            ' default cursor.
            Me.Cursor = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Appends one tile per .CDC or .CAD file to the document tile view. Each tile's header shows
    ''' the roof type and last write time, and its body shows an icon for that roof type. Existing
    ''' tiles are not cleared here.
    ''' </summary>
    Private Sub SetCADSource(ByVal pArchivMember As ArchivMember, ByVal pradtviSelected As RadTreeViewItem)
        Try
            Me.Cursor = Cursors.Wait

            Dim dirInfoParent As DirectoryInfo = New DirectoryInfo(pArchivMember.FullPath)

            If Not Directory.Exists(pArchivMember.FullPath) Then
                Directory.CreateDirectory(pArchivMember.FullPath)
            End If

            Dim fileinfos As FileInfo() = dirInfoParent.GetFiles()

            If fileinfos.Length > 0 Then
                For Each fi As FileInfo In fileinfos
                    ' Only these two extensions count; the comparison is upper-cased, so
                    ' "plan.cdc" matches too.
                    If fi.Extension.ToUpper = ".CDC" Or fi.Extension.ToUpper = ".CAD" Then
                        Dim strTypeOfDach As String
                        ' GetCADType yields a type-name string for the file. The Select below maps
                        ' each known name to a German label and an .ico resource name.
                        Dim strCADtyp = GlobalFunctions.GetCADType(fi.FullName)
                        Dim strDachtyp = String.Empty
                        Dim strPng = String.Empty

                        Select Case strCADtyp
                            Case "clsDachFlach"
                                strDachtyp = "Flachdach"
                                strPng = "CAD_Flachdach.ico"
                            Case "clsDachSattel"
                                strDachtyp = "Satteldach"
                                strPng = "CAD_Satteldach.ico"

                            Case "clsDachWalm"
                                strDachtyp = "Walmdach"
                                strPng = "CAD_Walmdach.ico"
                            Case "clsDachKrueppelwalm"
                                strDachtyp = "Krüppelwalm-Dach"
                                strPng = "CAD_Krüppelwalmdach.ico"

                            Case "clsDachMansard"
                                strDachtyp = "Mansarddach"
                                strPng = "CAD_Mansarddach.ico"
                            Case "clsDachPult"
                                strDachtyp = "Pultdach"
                                strPng = "CAD_Pultdach.ico"

                            Case "clsDachLSattel"
                                strDachtyp = "Sattel-L-Bau"
                                strPng = "CAD_SatteldachLBau.ico"
                            Case "clsDachLWalm"
                                strDachtyp = "Walm-L-Bau"
                                strPng = "CAD_WalmdachLBau.ico"
                            Case "clsDachLKrueppelWalm"
                                strDachtyp = "Krüppelwalm-L-Bau"
                                strPng = "CAD_KrüppelwalmdachLBau.ico"

                            Case "clsDachWalmHalf"
                                strDachtyp = "halbes Walmdach"
                                strPng = "CAD_WalmdachHalbR.ico"
                            Case "clsDachKrueppelWalmHalf"
                                strDachtyp = "halbes Krüppelwalmdach"
                                strPng = "CAD_KrüppelwalmdachHalbR.ico"

                            ' Unknown types get a generic label, with a second line for ".CAD"
                            ' files; strPng stays empty, so no image is added and the 70-unit row
                            ' stays blank.
                            Case Else
                                strDachtyp = "CAD-Zeichnung "
                                If fi.Extension.ToUpper = ".CAD" Then
                                    strDachtyp += vbNewLine & "altes Format (CAD)"
                                End If
                                strPng = ""
                        End Select
                        ' The header has two lines: the label, then the last write time as
                        ' day.month.year and 24-hour hours:minutes, e.g. "Pultdach" over
                        ' "dd.MM.yyyy HH:mm". For an old-format unknown file it has three lines.
                        strTypeOfDach = strDachtyp & vbNewLine & fi.LastWriteTime.ToString("dd.MM.yyyy HH:mm")
                        ' Tile size is taken from the tile view's row height and column width so
                        ' new tiles fit its layout; both Tag and ToolTip carry the full file path.
                        Dim newRadTileViewItem As New RadTileViewItem() With {
                        .Header = strTypeOfDach,
                        .Height = _DokumentUserCtrl.radtivDokumente.RowHeight.Value,
                        .Width = _DokumentUserCtrl.radtivDokumente.ColumnWidth.Value,
                        .Tag = fi.FullName,
                        .IsTabStop = False,
                        .ToolTip = fi.FullName}

                        ' A white grid stretched over the tile forms the tile's content, so tiles
                        ' without an icon still show a white body.
                        Dim Grid As Grid = New Grid
                        Grid.Background = New SolidColorBrush(Colors.White)
                        Grid.HorizontalAlignment = HorizontalAlignment.Stretch
                        Grid.VerticalAlignment = VerticalAlignment.Stretch

                        ' Double-click goes to the same handler used by the DokuApp tiles.
                        AddHandler newRadTileViewItem.MouseDoubleClick, AddressOf Evt_radTileViewItemDokument_MouseDoubleClick
                        newRadTileViewItem.Content = Grid

                        ' A single 70-unit row holds the icon; the label lives in the tile header,
                        ' not in the grid.
                        Dim newRowdefinition = New RowDefinition With {.Height = New GridLength(70)}
                        Grid.RowDefinitions.Add(newRowdefinition)

                        If Not String.IsNullOrEmpty(strPng) Then
                            ' The icon is loaded as a relative pack URI from the WinArchiv
                            ' assembly's Graphics folder; the top margin of 2 keeps it off the
                            ' header.
                            Dim newImage = New Image() With {.Source = New BitmapImage(New Uri("/WinArchiv;component/Graphics/" & strPng, UriKind.Relative)), .Stretch = System.Windows.Media.Stretch.Uniform, .Margin = New Thickness(0, 2, 0, 0)}
                            Grid.SetRow(newImage, 0)
                            Grid.Children.Add(newImage)
                        End If

                        ' Tiles accumulate in the tile view; calling this twice for the same
                        ' folder would add each file twice.
                        _DokumentUserCtrl.radtivDokumente.Items.Add(newRadTileViewItem)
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
    ''' Creates a WinForms tray icon whose context menu offers start, categories, documents,
    ''' activities, search, version info and shutdown. Every item is wired to
    ''' Evt_tolstripmnuitm_Click; apart from Text, the Name value is the only thing set that tells
    ''' the items apart.
    ''' </summary>
    Private Sub SetContextMenuStrip()
        Try
            ' Only the first program instance creates a tray icon; later instances leave here
            ' without one.
            If Not IsFirstProgramInstance Then
                Exit Sub
            End If
            Dim oMenuStripItem As Forms.ToolStripMenuItem
            Dim oContextMenuStrip As New Forms.ContextMenuStrip

            oMenuStripItem = New System.Windows.Forms.ToolStripMenuItem With {
                .Text = "WinArchiv starten...",
                .Name = "tolstripmnuitmActivate"
            }
            AddHandler oMenuStripItem.Click, AddressOf Evt_tolstripmnuitm_Click
            oContextMenuStrip.Items.Add(oMenuStripItem)

            ' Separators split the menu into groups: start, data entry, lookup/info, and shutdown.
            oContextMenuStrip.Items.Add(New Forms.ToolStripSeparator)

            oMenuStripItem = New System.Windows.Forms.ToolStripMenuItem With {
                .Text = "Kategorien verwalten...",
                .Name = "tolstripmnuitmKategorien"
            }
            AddHandler oMenuStripItem.Click, AddressOf Evt_tolstripmnuitm_Click
            oContextMenuStrip.Items.Add(oMenuStripItem)

            oMenuStripItem = New System.Windows.Forms.ToolStripMenuItem With {
                .Text = "Dokumente hinterlegen...",
                .Name = "tolstripmnuitmDokumente"
            }
            AddHandler oMenuStripItem.Click, AddressOf Evt_tolstripmnuitm_Click
            oContextMenuStrip.Items.Add(oMenuStripItem)

            oMenuStripItem = New System.Windows.Forms.ToolStripMenuItem With {
                .Text = "Tätigkeiten erfassen...",
                .Name = "tolstripmnuitmTätigkeiten"
            }
            AddHandler oMenuStripItem.Click, AddressOf Evt_tolstripmnuitm_Click
            oContextMenuStrip.Items.Add(oMenuStripItem)

            oContextMenuStrip.Items.Add(New Forms.ToolStripSeparator)

            oMenuStripItem = New System.Windows.Forms.ToolStripMenuItem With {
                .Text = "Dokument suchen...",
                .Name = "tolstripmnuitmDokuSuche"
            }
            AddHandler oMenuStripItem.Click, AddressOf Evt_tolstripmnuitm_Click
            oContextMenuStrip.Items.Add(oMenuStripItem)

            oMenuStripItem = New System.Windows.Forms.ToolStripMenuItem With {
                .Text = "Versionsinformationen...",
                .Name = "tolstripmnuitmVersionInfo"
            }
            AddHandler oMenuStripItem.Click, AddressOf Evt_tolstripmnuitm_Click
            oContextMenuStrip.Items.Add(oMenuStripItem)

            oContextMenuStrip.Items.Add(New Forms.ToolStripSeparator)

            oMenuStripItem = New System.Windows.Forms.ToolStripMenuItem With {
                .Text = "WinArchiv beenden...",
                .Name = "tolstripmnuitmShutDown"
            }
            AddHandler oMenuStripItem.Click, AddressOf Evt_tolstripmnuitm_Click
            oContextMenuStrip.Items.Add(oMenuStripItem)

            ' The icon comes from the WPF resource stream. The stream stays open until application
            ' exit, where it is disposed together with the icon.
            Dim icoStream = System.Windows.Application.GetResourceStream(New Uri("Graphics\WinArchiv.ico", UriKind.Relative)).Stream
            ' The NotifyIcon is shown immediately. After this method ends, the Exit handler
            ' closure below holds the only reference to it in this code.
            Dim ni = New Forms.NotifyIcon With {
                .Text = "WinArchiv...",
                .Icon = New System.Drawing.Icon(icoStream),
                .ContextMenuStrip = oContextMenuStrip,
                .Visible = True
            }
            ' Double-clicking the tray icon itself goes to a separate handler from the menu items.
            AddHandler ni.MouseDoubleClick, AddressOf Evt_ToolStripMenuItem_MouseDoubleClick
            ' On application exit the icon is hidden before disposal so it does not linger in the
            ' tray; then the Icon, the NotifyIcon and the resource stream are released.
            AddHandler System.Windows.Application.Current.Exit, Sub(s, e)
                                                                    ni.Visible = False
                                                                    ni.Icon.Dispose()
                                                                    ni.Dispose()
                                                                    icoStream.Dispose()
                                                                End Sub
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try
    End Sub
    ''' <summary>
    ''' Loads project and order data for the current customer number and refreshes the overview tree
    ''' items. An empty pstrPrjRepNr loads both kinds using the default project number. Otherwise
    ''' the first letter picks the kind and the rest is the number: "P1234" sets PrjRepNr to "1234"
    ''' and IsProjekt to True, while LoadProjekte still receives the full "P1234".
    ''' </summary>
    Private Sub SetData(Optional pstrPrjRepNr As String = "")
        Try
            ' This Exit Sub is inside Try, so Finally still runs and resets the cursor and
            ' InfoPanel even though nothing was loaded.
            If AppSettings.KundeLieferantInteressentNr = String.Empty Then Exit Sub

            InfoPanel("Bitte etwas Geduld...", True)
            Me.Cursor = Cursors.Wait

            ' The member list is replaced with an empty one at the start of every load.
            AppSettings.ArchivMembers = New List(Of ArchivMember)

            If pstrPrjRepNr = String.Empty Then
                PrjRepÜbersichtHelper.IsProjekt = True
                PrjRepÜbersichtHelper.PrjRepNr = AppSettings.DefaultPrjNr
                ' Each progress message is appended to the text already in txbInfoText, so the
                ' panel shows a growing log.
                InfoPanel(txbInfoText.Text + vbNewLine & "Lade Projektdaten...", True)
                LoadProjekte("P", pstrPrjRepNr, True, True)

                InfoPanel(txbInfoText.Text + vbNewLine & "Lade Auftragsdaten...", True)
                ' Order data is loaded with both flags False, unlike the project call above and
                ' the single-kind calls below.
                LoadProjekte("R", pstrPrjRepNr, False, False)

            Else
                ' Substring(1) removes only the one-letter prefix. A value starting with any
                ' letter other than P or R still sets PrjRepNr but loads nothing, and no case of
                ' the Select below matches it.
                PrjRepÜbersichtHelper.PrjRepNr = pstrPrjRepNr.Substring(1)
                If pstrPrjRepNr.StartsWith("P") Then
                    PrjRepÜbersichtHelper.IsProjekt = True
                    InfoPanel(txbInfoText.Text + vbNewLine & "Lade Projektdaten...", True)
                    LoadProjekte("P", pstrPrjRepNr, True, True)
                ElseIf pstrPrjRepNr.StartsWith("R") Then
                    PrjRepÜbersichtHelper.IsProjekt = False
                    InfoPanel(txbInfoText.Text + vbNewLine & "Lade Auftragsdaten...", True)
                    LoadProjekte("R", pstrPrjRepNr, True, True)
                End If
            End If
            ProjektReparaturProÜbersicht()

            InfoPanel(txbInfoText.Text + vbNewLine & "aktualisiere Ansicht...", True)

            ' Select Case True runs the first case whose expression is True. An empty string never
            ' starts with "P" or "R", so it reaches only the third case.
            Select Case True
                Case pstrPrjRepNr.StartsWith("P")
                    ' IsProjekt is set again right before SetPrjRepÜbersichtSource so it agrees
                    ' with the Boolean passed to it.
                    PrjRepÜbersichtHelper.IsProjekt = True
                    SetPrjRepÜbersichtSource(True, pstrPrjRepNr)
                    radtreitmPrjÜbersicht.Visibility = Visibility.Visible
                    radtreitmRepÜbersicht.Visibility = Visibility.Collapsed

                Case pstrPrjRepNr.StartsWith("R")
                    PrjRepÜbersichtHelper.IsProjekt = False
                    SetPrjRepÜbersichtSource(False, pstrPrjRepNr)
                    radtreitmPrjÜbersicht.Visibility = Visibility.Collapsed
                    radtreitmRepÜbersicht.Visibility = Visibility.Visible

                ' With no number, the order overview is built first and then the project overview,
                ' each with the helper reset to the default number; both tree items are shown, and
                ' IsProjekt ends as True.
                Case pstrPrjRepNr = String.Empty
                    PrjRepÜbersichtHelper.IsProjekt = False
                    PrjRepÜbersichtHelper.PrjRepNr = AppSettings.DefaultPrjNr
                    SetPrjRepÜbersichtSource(False, pstrPrjRepNr)

                    PrjRepÜbersichtHelper.IsProjekt = True
                    PrjRepÜbersichtHelper.PrjRepNr = AppSettings.DefaultPrjNr
                    SetPrjRepÜbersichtSource(True, pstrPrjRepNr)

                    radtreitmPrjÜbersicht.Visibility = Visibility.Visible
                    radtreitmRepÜbersicht.Visibility = Visibility.Visible
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Runs on every path, including the early exit above, clearing the info panel and the
            ' wait cursor.
            Me.Cursor = Nothing
            InfoPanel(String.Empty, False)
        End Try
    End Sub
    ''' <summary>
    ''' Adds one tile per PDF in the member's folder, each with the DokuApp icon and the file name.
    ''' Unlike the other source methods, a missing folder is not created; the method just returns.
    ''' These tiles react to both double-click and left mouse button down.
    ''' </summary>
    Private Sub SetDokuAppSource(ByVal pArchivMember As ArchivMember, ByVal pradtviSelected As RadTreeViewItem)
        Try
            ' Returning here, before the wait cursor is set, leaves the cursor untouched; Finally
            ' still sets it to Nothing.
            If Not Directory.Exists(pArchivMember.FullPath) Then Exit Sub

            Me.Cursor = Cursors.Wait

            Dim dirInfoParent As DirectoryInfo = New DirectoryInfo(pArchivMember.FullPath)
            Dim fileinfos As FileInfo() = dirInfoParent.GetFiles()

            If fileinfos.Length > 0 Then
                For Each fi As FileInfo In fileinfos
                    ' Only ".PDF" counts, compared upper-cased.
                    If fi.Extension.ToUpper = ".PDF" Then
                        Dim newRadTileViewItem As New RadTileViewItem() With {
                            .Header = "DokuApp",
                            .Height = _DokumentUserCtrl.radtivDokumente.RowHeight.Value,
                            .Width = _DokumentUserCtrl.radtivDokumente.ColumnWidth.Value,
                            .Tag = fi.FullName,
                            .IsTabStop = False
                        }
                        Dim Grid As Grid = New Grid
                        Grid.Background = New SolidColorBrush(Colors.White)
                        Grid.HorizontalAlignment = HorizontalAlignment.Stretch
                        Grid.VerticalAlignment = VerticalAlignment.Stretch

                        AddHandler newRadTileViewItem.MouseDoubleClick, AddressOf Evt_radTileViewItemDokument_MouseDoubleClick
                        AddHandler newRadTileViewItem.MouseLeftButtonDown, AddressOf Evt_radTileViewItemDokument_MouseLeftButtonDown
                        newRadTileViewItem.Content = Grid

                        ' Two rows: 70 units for the icon and 35 for the file name centered below
                        ' it.
                        Dim newRowdefinition = New RowDefinition With {.Height = New GridLength(70)}
                        Dim newRowdefinition1 = New RowDefinition With {.Height = New GridLength(35)}
                        Grid.RowDefinitions.Add(newRowdefinition)
                        Grid.RowDefinitions.Add(newRowdefinition1)

                        Dim newImage = New Image() With {.Source = New BitmapImage(New Uri("/WinArchiv;component/Graphics/" & "DokuApp_60.png", UriKind.Relative)), .Stretch = System.Windows.Media.Stretch.Uniform}
                        Dim newTextblock = New TextBlock() With {.Text = fi.Name, .VerticalAlignment = VerticalAlignment.Center, .HorizontalAlignment = HorizontalAlignment.Center}
                        Grid.SetRow(newImage, 0)
                        Grid.SetRow(newTextblock, 1)
                        Grid.Children.Add(newImage)
                        Grid.Children.Add(newTextblock)

                        _DokumentUserCtrl.radtivDokumente.Items.Add(newRadTileViewItem)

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
    ''' Fills the header with the category label, number, salutation, names, street, town and phone.
    ''' Each empty field collapses its 15-unit row and subtracts 15 from a height budget that starts
    ''' at _intDisplayHeight. The remaining budget becomes rowAdresse's height. For example, a
    ''' budget of 120 with salutation, Name3 and Name4 empty gives 120 - 45 = 75.
    ''' </summary>
    Private Sub SetHeaderData()
        Try
            Dim intAeussereHöhe As Integer = _intDisplayHeight
            Dim strAdresse As String
            Dim strTelefon As String

            ' An unknown category letter leaves txbBereich showing whatever it had before.
            Select Case AppSettings.KundeLieferantInteressent
                Case "K" : txbBereich.Text = "Kunde:"
                Case "L" : txbBereich.Text = "Lieferant:"
                Case "I" : txbBereich.Text = "Interessent:"
                Case "A" : txbBereich.Text = "Architekt:"
                Case "S" : txbBereich.Text = "Sonstige:"
            End Select

            ' A Nothing or empty number is shown as an empty string.
            txbNummer.Text = If(String.IsNullOrEmpty(AppSettings.Kunde.KundenNr), "", AppSettings.Kunde.KundenNr)

            If String.IsNullOrEmpty(AppSettings.Kunde.AdressAnrede) Then
                txbAnrede.Text = ""
                intAeussereHöhe -= 15
                rowAnrede.Height = New GridLength(0)
            Else
                txbAnrede.Text = AppSettings.Kunde.AdressAnrede
                rowAnrede.Height = New GridLength(15)
            End If

            If String.IsNullOrEmpty(AppSettings.Kunde.Name1) Then
                txbName1.Text = ""
                intAeussereHöhe -= 15
                rowName1.Height = New GridLength(0)
            Else
                txbName1.Text = AppSettings.Kunde.Name1
                rowName1.Height = New GridLength(15)
            End If
            If String.IsNullOrEmpty(AppSettings.Kunde.Name2) Then
                txbName2.Text = ""
                intAeussereHöhe -= 15
                rowName2.Height = New GridLength(0)
            Else
                txbName2.Text = AppSettings.Kunde.Name2
                rowName2.Height = New GridLength(15)
            End If
            If String.IsNullOrEmpty(AppSettings.Kunde.Name3) Then
                txbName3.Text = ""
                intAeussereHöhe -= 15
                rowName3.Height = New GridLength(0)
            Else
                txbName3.Text = AppSettings.Kunde.Name3
                rowName3.Height = New GridLength(15)
            End If
            If String.IsNullOrEmpty(AppSettings.Kunde.Name4) Then
                txbName4.Text = ""
                intAeussereHöhe -= 15
                rowName4.Height = New GridLength(0)
            Else
                txbName4.Text = AppSettings.Kunde.Name4
                rowName4.Height = New GridLength(15)
            End If

            If String.IsNullOrEmpty(AppSettings.Kunde.Straße) Then
                txbStraße.Text = ""
                intAeussereHöhe -= 15
                rowStraße.Height = New GridLength(0)
            Else
                txbStraße.Text = AppSettings.Kunde.Straße
                rowStraße.Height = New GridLength(15)
            End If

            ' Ort:
            strAdresse = ""
            ' The map button is enabled only when a postal code exists; a town alone does not
            ' enable it.
            If Not String.IsNullOrEmpty(AppSettings.Kunde.PLZ1) Then
                strAdresse = AppSettings.Kunde.PLZ1
                radbtnMap.IsEnabled = True
            Else
                radbtnMap.IsEnabled = False
            End If
            If Not String.IsNullOrEmpty(AppSettings.Kunde.Ort) Then
                ' PLZ1 "12345" with Ort "Musterstadt" gives "12345 Musterstadt". A town without a
                ' postal code gives " Musterstadt" with a leading space, which still counts as
                ' non-empty, so the row is shown.
                strAdresse += " " & AppSettings.Kunde.Ort
            End If
            txbOrt.Text = strAdresse
            If String.IsNullOrEmpty(strAdresse) Then
                rowOrt.Height = New GridLength(0)
                intAeussereHöhe -= 15
            Else
                rowOrt.Height = New GridLength(15)
            End If

            ' Telefon:
            strTelefon = ""
            If Not String.IsNullOrEmpty(AppSettings.Kunde.Telefon1) Then
                strTelefon = AppSettings.Kunde.Telefon1
            End If
            If Not String.IsNullOrEmpty(AppSettings.Kunde.Telefon2) Then
                ' The second number is joined with " / " only if a first exists, so the result is
                ' "A / B", "A" or "B".
                strTelefon += If(String.IsNullOrEmpty(strTelefon), "", " / ") & AppSettings.Kunde.Telefon2
            End If
            txbTelefon.Text = strTelefon
            If String.IsNullOrEmpty(strTelefon) Then
                rowTelefon.Height = New GridLength(0)
                intAeussereHöhe -= 15
            Else
                rowTelefon.Height = New GridLength(15)
            End If
            ' Math.Max keeps the height at 0 or above, since GridLength rejects negative values;
            ' e.g. a budget of 90 with all eight rows empty gives -30, which becomes 0.
            rowAdresse.Height = New GridLength(CDbl(Math.Max(0, intAeussereHöhe)))
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
