' Code for the main window that swaps the control shown in borContent to match the archive branch
' the user picks, and keeps the archive folder tree in step with the disk. Most Action methods
' follow the same order. They create their user control on first use and keep it in a field, clear
' the old data, and call a Set…Source method to load the member's data. They then set
' AppSettings.ActiveMember and place the control in borContent. Tree items and ArchivMember
' objects are linked by a GUID that is stored in the item's Tag and looked up in
' AppSettings.ArchivMembers. AddArchivMembersToTreeViewItem and CreateNewFolder add to that list,
' and CopyCAD and CreateNewFolder read from it.
Imports System.IO
Imports System.Windows
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports WinArchivData

Partial Public Class Main
    Inherits System.Windows.Window

#Region "Controls"

#End Region

#Region "Private Properties"

#Region "User Controls"

#End Region

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Branches on the category type: Dokument uses _KategorieDokUserCtrl and Taetigkeit uses
    ''' _KategorieTatUserCtrl. Any other type does nothing and leaves borContent unchanged. Only the
    ''' Dokument branch stores the selected tree item, which CreateNewFolder later uses as the
    ''' parent for the KategorienDokument area.
    ''' </summary>
    Private Sub ActionKategorien(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)

        Try
            If pArchivMember.Kategorie.KategorieTyp = ArchivKategorie.EnumKategorieTyp.Dokument Then
                'Documente anzeigen
                If Not IsNothing(Me._KategorieDokUserCtrl) Then
                    ' Clears the viewer so the document from the previous selection is not shown
                    ' while the new source loads.
                    Me._KategorieDokUserCtrl.ucDocuViewer.Document = Nothing
                Else
                    ' The control is built once and kept in the field, so later selections reuse
                    ' the same instance.
                    Me._KategorieDokUserCtrl = New DocuInfoUserCtrl() With {.HorizontalAlignment = HorizontalAlignment.Stretch,
                                                                                  .VerticalAlignment = VerticalAlignment.Stretch,
                                                                                  .HorizontalContentAlignment = HorizontalAlignment.Stretch,
                                                                                  .VerticalContentAlignment = VerticalAlignment.Stretch}
                End If
                'SourceList setzen
                Me.SetKategorienSource(pArchivMember, pradtviSelected)
                ' ActiveMember is set only after the source loaded. If SetKategorienSource throws,
                ' the previous active member and the previous content stay in place.
                AppSettings.ActiveMember = pArchivMember
                'Anzeige zuweisen
                Me.borContent.Child = Me._KategorieDokUserCtrl
                'Verweis auf selektiertes TreeView-Item
                Me._KategorieSelectedTreeViewItem = pradtviSelected
            ElseIf pArchivMember.Kategorie.KategorieTyp = ArchivKategorie.EnumKategorieTyp.Taetigkeit Then
                'Tätigkeiten anzeigen
                If Not IsNothing(Me._KategorieTatUserCtrl) Then
                    ' Detaches the grid from the old list before SetKategorienSource assigns the
                    ' new one.
                    Me._KategorieTatUserCtrl.radgrdKategorieTat.ItemsSource = Nothing
                Else
                    Me._KategorieTatUserCtrl = New KategorieTatUserCtrl
                    ' Handlers are attached only when the control is created, so each event is
                    ' bound once. Attaching them on every call would run the handler once per call
                    ' made so far.
                    AddHandler EventTätigkeitKategorieTatAddNew, AddressOf Me._KategorieTatUserCtrl.Evt_StartTätigkeitKategorieTatAddNew
                    AddHandler EventTätigkeitKategorieTatEdit, AddressOf Me._KategorieTatUserCtrl.Evt_StartTätigkeitKategorieTatEdit
                    Me._KategorieTatUserCtrl.HorizontalAlignment = HorizontalAlignment.Stretch
                    Me._KategorieTatUserCtrl.VerticalAlignment = VerticalAlignment.Stretch
                    Me._KategorieTatUserCtrl.HorizontalContentAlignment = HorizontalAlignment.Stretch
                    Me._KategorieTatUserCtrl.VerticalContentAlignment = VerticalAlignment.Stretch
                End If
                'Übergabe ArchivMember
                Me._KategorieTatUserCtrl.ArchivMember = pArchivMember
                'SourceList setzen
                Me.SetKategorienSource(pArchivMember, pradtviSelected)
                AppSettings.ActiveMember = pArchivMember
                'Anzeige zuweisen
                Me.borContent.Child = Me._KategorieTatUserCtrl
            End If
        Catch ex As Exception
            ' Any failure shows the error dialog, and borContent keeps showing whatever it showed
            ' before.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' The mail control is reused without clearing its old list here, because SetMailsSource
    ''' supplies the new one. stpInfo is collapsed on every call, whatever state a previous use left
    ''' it in.
    ''' </summary>
    Private Sub ActionMails(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)

        Try
            If IsNothing(Me._MailUserCtrl) Then
                Me._MailUserCtrl = New MailUserCtrl With {.HorizontalAlignment = HorizontalAlignment.Stretch,
                                                          .VerticalAlignment = VerticalAlignment.Stretch,
                                                          .HorizontalContentAlignment = HorizontalAlignment.Stretch,
                                                          .VerticalContentAlignment = VerticalAlignment.Stretch}
            End If
            Me._MailUserCtrl.stpInfo.Visibility = Visibility.Collapsed
            Me._MailUserCtrl.ArchivMember = pArchivMember
            'SourceList setzen
            Me.SetMailsSource(pArchivMember)
            AppSettings.ActiveMember = pArchivMember
            'Anzeige zuweisen
            Me.borContent.Child = Me._MailUserCtrl
            'Mails aus dem Überwachungsordner importieren
            If Not AppSettings.MailAutoImportDeaktiviert And Not String.IsNullOrEmpty(pArchivMember.PrjRepNr) And AppSettings.Lizenzierung.IstModulAktiviert(EnumModul.WinMail) Then
                ' The hint is shown before the blocking Start call, so the user sees it while the
                ' watched folders are checked.
                Me.InfoPanel("Bitte etwas Geduld, Überwachungsordner werden geprüft...", True)
                'Mail-Autoimport-Klasse starten
                AppSettings.MailAutoImport.Start(AppSettings.DataAccess,
                                                 AppSettings.KundeLieferantInteressent & AppSettings.KundeLieferantInteressentNr,
                                                 If(pArchivMember.Reparatur, "R", "P") & pArchivMember.PrjRepNr,
                                                 AppSettings.MailUeberwachungBenutzerSpez)
                Me.InfoPanel(String.Empty, False)
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Runs on both success and failure, so the hint is removed even when Start throws.
            Me.InfoPanel(String.Empty, False)
        End Try

    End Sub

    ''' <summary>
    ''' Shares _DokumentUserCtrl with the other document views, so each method sets the column
    ''' widths it needs itself.
    ''' </summary>
    Private Sub ActionNotizen(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)

        Try
            If Not IsNothing(Me._DokumentUserCtrl) Then
                Me._DokumentUserCtrl.radtivDokumente.Items.Clear()
            Else
                Me._DokumentUserCtrl = New DokumentUserCtrl With {.HorizontalAlignment = HorizontalAlignment.Stretch,
                                                                   .VerticalAlignment = VerticalAlignment.Stretch,
                                                                   .HorizontalContentAlignment = HorizontalAlignment.Stretch,
                                                                   .VerticalContentAlignment = VerticalAlignment.Stretch}
            End If
            ' A width of 0 star collapses the viewer column. ActionOPDokumente and
            ' ActionPrjRepDokumente set it back to 1 star.
            Me._DokumentUserCtrl.colDocViewer.Width = New GridLength(0, GridUnitType.Star)
            ' Resets the viewer so no document from the previous view remains.
            Me._DokumentUserCtrl.ucDocuViewer.Document = ""
            'SourceList setzen
            Me.SetNotizenSource(pArchivMember, pradtviSelected)
            AppSettings.ActiveMember = pArchivMember
            'Anzeige zuweisen
            Me.borContent.Child = Me._DokumentUserCtrl
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Shows open items for the member. The selected tree item is not used here; SetOPSource needs
    ''' only the member.
    ''' </summary>
    Private Sub ActionOP(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)

        Try
            If Not IsNothing(Me._OPUserCtrl) Then
                Me._OPUserCtrl.radgrdOP.ItemsSource = Nothing
            Else
                Me._OPUserCtrl = New OPUserCtrl With {.HorizontalAlignment = HorizontalAlignment.Stretch,
                                                          .VerticalAlignment = VerticalAlignment.Stretch,
                                                          .HorizontalContentAlignment = HorizontalAlignment.Stretch,
                                                          .VerticalContentAlignment = VerticalAlignment.Stretch}
            End If
            'SourceList setzen
            Me.SetOPSource(pArchivMember)
            AppSettings.ActiveMember = pArchivMember
            'Anzeige zuweisen
            Me.borContent.Child = Me._OPUserCtrl
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Both columns get 1 star, so the tile list and the viewer each take half of the available
    ''' width.
    ''' </summary>
    Private Sub ActionOPDokumente(ByVal pArchivMember As ArchivMember, ByVal pradtviSelected As RadTreeViewItem)

        Try
            If Not IsNothing(Me._DokumentUserCtrl) Then
                Me._DokumentUserCtrl.radtivDokumente.Items.Clear()
            Else
                Me._DokumentUserCtrl = New DokumentUserCtrl With {.HorizontalAlignment = HorizontalAlignment.Stretch,
                                                                   .VerticalAlignment = VerticalAlignment.Stretch,
                                                                   .HorizontalContentAlignment = HorizontalAlignment.Stretch,
                                                                   .VerticalContentAlignment = VerticalAlignment.Stretch}
            End If
            Me._DokumentUserCtrl.colTileView.Width = New GridLength(1, GridUnitType.Star)
            Me._DokumentUserCtrl.colDocViewer.Width = New GridLength(1, GridUnitType.Star)
            Me._DokumentUserCtrl.ucDocuViewer.Document = ""
            'SourceList setzen
            Me.SetOPDokumenteSource(pArchivMember)
            AppSettings.ActiveMember = pArchivMember
            'Anzeige zuweisen
            Me.borContent.Child = Me._DokumentUserCtrl
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Same split view as ActionOPDokumente. When the control already exists, its tree items and
    ''' viewer are cleared first, and the viewer is then reset again before loading.
    ''' </summary>
    Private Sub ActionPrjRepDokumente(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)

        Try
            If Not IsNothing(Me._DokumentUserCtrl) Then
                Me._DokumentUserCtrl.radtivDokumente.Items.Clear()
                Me._DokumentUserCtrl.ucDocuViewer.Document = Nothing
            Else
                Me._DokumentUserCtrl = New DokumentUserCtrl With {.HorizontalAlignment = HorizontalAlignment.Stretch,
                                                                   .VerticalAlignment = VerticalAlignment.Stretch,
                                                                   .HorizontalContentAlignment = HorizontalAlignment.Stretch,
                                                                   .VerticalContentAlignment = VerticalAlignment.Stretch}
            End If
            Me._DokumentUserCtrl.colTileView.Width = New GridLength(1, GridUnitType.Star)
            Me._DokumentUserCtrl.colDocViewer.Width = New GridLength(1, GridUnitType.Star)
            Me._DokumentUserCtrl.ucDocuViewer.Document = ""
            'SourceList setzen
            Me.SetPrjRepDokumenteSource(pArchivMember, pradtviSelected)
            AppSettings.ActiveMember = pArchivMember
            'Anzeige zuweisen
            Me.borContent.Child = Me._DokumentUserCtrl
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the shared document control with its tree emptied and loads no source. ActiveMember
    ''' becomes Nothing, so no member is active in this view. Column widths keep the values set by
    ''' the last document action.
    ''' </summary>
    Private Sub ActionPrjRepÜbersicht()

        Try
            If Not IsNothing(Me._DokumentUserCtrl) Then
                Me._DokumentUserCtrl.radtivDokumente.Items.Clear()
            Else
                Me._DokumentUserCtrl = New DokumentUserCtrl With {.HorizontalAlignment = HorizontalAlignment.Stretch,
                                                                   .VerticalAlignment = VerticalAlignment.Stretch,
                                                                   .HorizontalContentAlignment = HorizontalAlignment.Stretch,
                                                                   .VerticalContentAlignment = VerticalAlignment.Stretch}
            End If
            AppSettings.ActiveMember = Nothing
            'Anzeige zuweisen
            Me.borContent.Child = Me._DokumentUserCtrl
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Uses its own DocuInfoUserCtrl instance, separate from _KategorieDokUserCtrl, so the two
    ''' views do not overwrite each other's state.
    ''' </summary>
    Private Sub ActionSprachnotizen(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)

        Try
            If Not IsNothing(Me._SprachnotizenUserCtrl) Then
                Me._SprachnotizenUserCtrl.ucDocuViewer.Document = Nothing
            Else
                Me._SprachnotizenUserCtrl = New DocuInfoUserCtrl With {.HorizontalAlignment = HorizontalAlignment.Stretch,
                                                                               .VerticalAlignment = VerticalAlignment.Stretch,
                                                                               .HorizontalContentAlignment = HorizontalAlignment.Stretch,
                                                                               .VerticalContentAlignment = VerticalAlignment.Stretch}
            End If
            ' Collapses the viewer column so only the list is visible.
            Me._SprachnotizenUserCtrl.colDocViewer.Width = New GridLength(0, GridUnitType.Star)
            'SourceList setzen
            Me.SetSprachnotizenSource(pArchivMember)
            AppSettings.ActiveMember = pArchivMember
            'Anzeige zuweisen
            Me.borContent.Child = Me._SprachnotizenUserCtrl
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Built the same way as the Taetigkeit control: the add/edit events are bound once, when the
    ''' control is first created.
    ''' </summary>
    Private Sub ActionTelefonate(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)

        Try
            If Not IsNothing(Me._TelefonatUserCtrl) Then
                Me._TelefonatUserCtrl.radgrdTelefonate.ItemsSource = Nothing
            Else
                Me._TelefonatUserCtrl = New TelefonatUserCtrl
                AddHandler EventTelefonatAddNew, AddressOf Me._TelefonatUserCtrl.Evt_StartAnruflisteTelefonatAddNew
                AddHandler EventTTelefonatEdit, AddressOf Me._TelefonatUserCtrl.Evt_StartAnruflisteTelefonatEdit
                Me._TelefonatUserCtrl.HorizontalAlignment = HorizontalAlignment.Stretch
                Me._TelefonatUserCtrl.VerticalAlignment = VerticalAlignment.Stretch
                Me._TelefonatUserCtrl.HorizontalContentAlignment = HorizontalAlignment.Stretch
                Me._TelefonatUserCtrl.VerticalContentAlignment = VerticalAlignment.Stretch
            End If
            'Übergabe ArchivMember
            Me._TelefonatUserCtrl.ArchivMember = pArchivMember
            'SourceList setzen
            Me.SetTelefonNotizenSource(pArchivMember)
            AppSettings.ActiveMember = pArchivMember
            'Anzeige zuweisen
            Me.borContent.Child = Me._TelefonatUserCtrl
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the history grid for the member after the old source has been detached.
    ''' </summary>
    Private Sub ActionVerlauf(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)

        Try
            If Not IsNothing(Me._VerlaufUserCtrl) Then
                Me._VerlaufUserCtrl.radgrdVerlauf.ItemsSource = Nothing
            Else
                Me._VerlaufUserCtrl = New VerlaufUserCtrl With {.HorizontalAlignment = HorizontalAlignment.Stretch,
                                                                        .VerticalAlignment = VerticalAlignment.Stretch,
                                                                        .HorizontalContentAlignment = HorizontalAlignment.Stretch,
                                                                        .VerticalContentAlignment = VerticalAlignment.Stretch}
            End If
            Me.SetVerlaufSource(pArchivMember)
            AppSettings.ActiveMember = pArchivMember
            'Anzeige zuweisen
            Me.borContent.Child = Me._VerlaufUserCtrl
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try


    End Sub

    ''' <summary>
    ''' Recursively mirrors the member's directory tree. Each subdirectory becomes a new
    ''' ArchivMember that copies the parent's area, project, repair flag, number and category, with
    ''' its own GUID and path. There is no Try block here, so directory access errors propagate to
    ''' the caller. Items created here get no Selected handler, unlike the ones CreateNewFolder
    ''' adds.
    ''' </summary>
    Private Sub AddArchivMembersToTreeViewItem(pArchivMember As ArchivMember, pradtviParent As RadTreeViewItem)

        Dim qryDirectories = Directory.EnumerateDirectories(pArchivMember.FullPath)
        Dim alstSubDirectories As New List(Of ArchivMember)
        For Each item In qryDirectories
            alstSubDirectories.Add(New ArchivMember With {.GUID = Guid.NewGuid.ToString,
                                                          .BereichDetail = pArchivMember.BereichDetail,
                                                          .Projekt = pArchivMember.Projekt,
                                                          .Reparatur = pArchivMember.Reparatur,
                                                          .PrjRepNr = pArchivMember.PrjRepNr,
                                                          .FullPath = item,
                                                          .Kategorie = pArchivMember.Kategorie})
        Next
        ' Orders siblings newest FolderDate first. Folders with equal FolderDate are ordered by
        ' name ascending, so "A" comes before "B".
        alstSubDirectories = alstSubDirectories.OrderByDescending(Function(m) m.FolderDate).ThenBy(Function(m) m.FolderName).ToList
        ' All siblings are registered before recursing, so every item added below can be resolved
        ' by its GUID.
        alstSubDirectories.ForEach(Sub(m) AppSettings.ArchivMembers.Add(m))
        'Treeview-Items pro verzeichnis hinzufügen (rekursiv)
        For Each newArchivMember In alstSubDirectories
            Dim radtviNeu As RadTreeViewItem = New RadTreeViewItem() With {.FontSize = 13}
            radtviNeu.Tag = newArchivMember.GUID
            radtviNeu.IsExpanded = False
            ' The header shows the folder name with the value from ScanDirectories.StartScan in
            ' brackets. For example, a return value of 5 for folder "Plan" gives "Plan [5]".
            radtviNeu.Header = newArchivMember.FolderName & " [" & ScanDirectories.StartScan(newArchivMember.FullPath, pArchivMember.BereichDetail, Nothing, Nothing).ToString & "]"
            radtviNeu.DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
            radtviNeu.SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
            pradtviParent.Items.Add(radtviNeu)
            ' Recursion ends at folders that have no subdirectories, so the depth equals the
            ' folder depth on disk.
            AddArchivMembersToTreeViewItem(newArchivMember, radtviNeu)
        Next

    End Sub

    ''' <summary>
    ''' Settings.Upgrade copies the previous version's user settings into the current ones.
    ''' UpgradeNewRelease is then set to False and saved, so the migration runs only on the first
    ''' start after a new release.
    ''' </summary>
    Private Sub CheckUpgrade()

        Try
            'CheckUpgrade
            Dim objSettings = My.Settings
            If objSettings.UpgradeNewRelease Then
                objSettings.Upgrade()
                objSettings.UpgradeNewRelease = False
                objSettings.Save()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Copies files into the folder of the CAD tree item that is selected. Source and target names
    ''' are paired by index, so pstrFileNamesZiel needs at least as many entries as
    ''' pstrFileNamesQuelle.
    ''' </summary>
    Private Sub CopyCAD(pstrFileNamesQuelle() As String, pstrFileNamesZiel() As String)

        Dim strZielPath As String = ""
        Dim strSelectedTVI As String = Nothing
        Try
            Dim radtviSelected As RadTreeViewItem = GetSelectedTreeViewItem(radtreitmCAD)
            If IsNothing(radtviSelected) Then
                MessageBox.Show("Bitte wählen Sie unterhalb des Bereichs 'CAD' den Zielordner aus.", "CAD-Zeichnungen einfügen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            ' The Tag holds the member GUID. An item with no tag, or with no matching member, is
            ' ignored without a message.
            strSelectedTVI = CStr(radtviSelected.Tag)
            If Not String.IsNullOrEmpty(strSelectedTVI) Then
                Dim objArchivMember As ArchivMember = AppSettings.ArchivMembers.FirstOrDefault(Function(m) m.GUID = strSelectedTVI)
                If Not IsNothing(objArchivMember) Then
                    strZielPath = objArchivMember.FullPath
                    'Prüfen ob Verzeichnis besteht, ansonsten anlegen.
                    If Not Directory.Exists(strZielPath) Then
                        ' Creates the target folder if it is missing, so File.Copy has a directory
                        ' to write to.
                        Directory.CreateDirectory(strZielPath)
                    End If
                    For index = 0 To CInt(pstrFileNamesQuelle.Length - 1)
                        Dim strFullFile = strZielPath & "\" & pstrFileNamesZiel(index)
                        'Prüfen ob die Datei schon vorhanden ist.
                        If File.Exists(strFullFile) Then
                            ' If a file already exists, the user is asked before it is
                            ' overwritten. Answering No skips only that file.
                            If MessageBox.Show("Die Datei: " & pstrFileNamesZiel(index) & " ist bereits vorhanden." & vbNewLine &
                                               "Soll diese überschrieben werden?", "CAD-Zeichnungen zuordnen...",
                                               MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                                Try
                                    ' A failed overwrite is reported and the loop continues with
                                    ' the next file.
                                    File.Copy(pstrFileNamesQuelle(index), strFullFile, True)
                                Catch ex As Exception
                                    MessageBox.Show("Der Zugriff auf die Datei ist fehlgeschlagen." & vbNewLine &
                                                    "Beschreibung: " & ex.Message, "Überschreiben der Datei...", MessageBoxButton.OK, MessageBoxImage.Error)
                                End Try
                            Else
                                Continue For
                            End If
                        Else
                            ' A failure here has no local handler, so it reaches the outer Catch.
                            ' The remaining files and the list refresh are then skipped.
                            File.Copy(pstrFileNamesQuelle(index), strFullFile)
                        End If
                    Next
                    ' Rebuilds the document list so the copied files appear under the selected
                    ' folder.
                    Me._DokumentUserCtrl.radtivDokumente.Items.Clear()
                    'SourceList setzen
                    Me.SetCADSource(objArchivMember, radtviSelected)
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub CreateNewFolder(pstrOrdnerName As String)

        ' Names made only of spaces are rejected as well, because the check runs on the trimmed
        ' value.
        If String.IsNullOrEmpty(pstrOrdnerName.Trim) Then
            MessageBox.Show("Bitte geben Sie einen gültigen Namen für das Verzeichnis ein.", "Ordner anlegen...", MessageBoxButton.OK)
            Exit Sub
        End If
        Dim radtviSelected As RadTreeViewItem = Nothing
        ' Picks the parent item for the active area. Areas not listed leave radtviSelected as
        ' Nothing, and the method then does nothing.
        Select Case AppSettings.ActitveBereich
            Case GlobalSettings.BereichDetail.Notizen
                radtviSelected = GetSelectedTreeViewItem(radtreitmNotizen)
            Case GlobalSettings.BereichDetail.Bilder
                radtviSelected = GetSelectedTreeViewItem(radtreitmBilder)
            Case GlobalSettings.BereichDetail.Briefe
                radtviSelected = GetSelectedTreeViewItem(radtreitmBriefe)
            Case GlobalSettings.BereichDetail.SprachNotizen
                radtviSelected = GetSelectedTreeViewItem(radtreitmSprachnotizen)
            Case GlobalSettings.BereichDetail.Mails
                radtviSelected = GetSelectedTreeViewItem(radtreitmMail)
            Case GlobalSettings.BereichDetail.KategorienDokument
                radtviSelected = Me._KategorieSelectedTreeViewItem
        End Select
        If Not IsNothing(radtviSelected) Then
            Dim strSelectedTVI As String = CStr(radtviSelected.Tag)
            If Not String.IsNullOrEmpty(strSelectedTVI) Then
                Dim objArchivMember As ArchivMember = AppSettings.ArchivMembers.FirstOrDefault(Function(m) m.GUID = strSelectedTVI)
                If Not IsNothing(objArchivMember) Then
                    Dim strNewDir = objArchivMember.FullPath & "\" & pstrOrdnerName
                    ' An existing folder is reported and not created again, so no duplicate tree
                    ' item or member is added.
                    If Not Directory.Exists(strNewDir) Then
                        Directory.CreateDirectory(strNewDir)
                    Else
                        MessageBox.Show("Ordner: " & strNewDir & " existiert bereits.", "prüfe Ordner...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                    End If
                    Dim radtreviOrdner As New RadTreeViewItem With {.FontSize = 13}
                    Dim strOrdnerGUID = Guid.NewGuid.ToString
                    ' The header is taken from the txtOrdnerNeuName text box, while the directory
                    ' on disk uses pstrOrdnerName.
                    radtreviOrdner.Header = Me.txtOrdnerNeuName.Text
                    radtreviOrdner.Tag = strOrdnerGUID
                    ' The new member inherits the parent's fields, so CopyCAD and later
                    ' CreateNewFolder calls can resolve the new item by its GUID.
                    AppSettings.ArchivMembers.Add(New ArchivMember With {.GUID = strOrdnerGUID, .BereichDetail = objArchivMember.BereichDetail,
                                                                     .Projekt = objArchivMember.Projekt, .Reparatur = objArchivMember.Reparatur,
                                                                     .PrjRepNr = objArchivMember.PrjRepNr, .FullPath = strNewDir,
                                                                     .Kategorie = objArchivMember.Kategorie})
                    radtreviOrdner.IsExpanded = False
                    radtreviOrdner.DefaultImageSrc = "/WinArchiv;component/Graphics/folder_closed_24.png"
                    radtreviOrdner.SelectedImageSrc = "/WinArchiv;component/Graphics/folder_document_24.png"
                    ' The Selected handler is attached so that selecting the new folder behaves
                    ' like selecting the other folder items.
                    AddHandler radtreviOrdner.Selected, AddressOf Evt_radtreViewItem_Selected
                    radtviSelected.Items.Add(radtreviOrdner)
                    ' Expands the parent so the new folder is visible right away.
                    radtviSelected.IsExpanded = True
                End If
            End If
        End If

    End Sub

#End Region

End Class
