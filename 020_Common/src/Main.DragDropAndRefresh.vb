' Moves or copies files dropped onto the archive tree into the folder of a chosen ArchivMember,
' and rebuilds the views that list folder contents. The five Move methods find their target folder
' the same way: a RadTreeViewItem's Tag holds an ArchivMember GUID, which is looked up in
' AppSettings.ArchivMembers, and that member's FullPath is the folder, created if it is missing.
' Source paths and target names are walked in parallel by index, and an existing target is
' replaced only after the user answers Yes. Object counts shown on tree items are kept in step by
' passing a signed delta from an item up through its visual RadTreeViewItem ancestors. The
' Set*Source methods fill the document tile view and the visit grid held by the two user controls.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net.NetworkInformation
Imports System.ServiceProcess
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports Common.Export
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Microsoft.Win32
Imports PrintClient
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports WinArchivData
Imports Telerik.Windows.Controls.Data.Calendar
Imports Telerik.Windows.Data
Imports WinArchivData.NLog
Imports WinArchivData.ArchivKategorie
Imports WinArchivData.Dokuart
Imports O2S.Components.PDFView4NET
Imports System.Management
Imports TXTextControl.Windows.Documents.Controls

Partial Public Class Main
    Inherits Window

    ''' <summary>
    ''' Holds radgrdBesuche, the grid whose ItemsSource SetBesucheSource replaces with the loaded
    ''' visits.
    ''' </summary>
    Private _BesuchUserCtrl As BesuchUserCtrl
    ''' <summary>
    ''' Holds radtivDokumente; SetBautagebücherSource adds tiles to it, and MoveNotizen clears it
    ''' before reloading.
    ''' </summary>
    Private _DokumentUserCtrl As DokumentUserCtrl

    ''' <summary>
    ''' The category item used as the drop target by MoveKategorien; it is read when the drop
    ''' happens rather than looked up from the current tree selection, and it is handed to
    ''' SetTreeViewData after files are placed.
    ''' </summary>
    Private _KategorieSelectedTreeViewItem As RadTreeViewItem


#Region "Drag und Drop TreeView"

    ''' <summary>
    ''' Moves dropped images into the folder behind the item selected under radtreitmBilder.
    ''' pstrFileNamesZiel(i) is the new file name for pstrFileNamesQuelle(i), so the target array
    ''' must be at least as long as the source array; otherwise the index throws and the outer Catch
    ''' skips the remaining files.
    ''' </summary>
    Private Sub MoveBilder(pstrFileNamesQuelle() As String, pstrFileNamesZiel() As String)

        Dim strZielordnerPfad As String = ""
        Dim vgrSelectedVergleichsgröße As String = Nothing

        Try
            Dim radtvichBilder As RadTreeViewItem = GetSelectedTreeViewItem(radtreitmBilder)

            ' With nothing selected under 'Bilder' there is no target folder, so the user is told
            ' to pick one and nothing is moved.
            If IsNothing(radtvichBilder) Then
                MessageBox.Show("Bitte wählen Sie unterhalb des Bereichs 'Bilder' den Zielordner aus.", "Bilder einfügen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' CType throws InvalidCastException for a non-string Tag, which ends up in the outer
            ' Catch; a missing GUID or a GUID with no matching member just ends the method without
            ' a message.
            vgrSelectedVergleichsgröße = CType(radtvichBilder.Tag, String)

            If String.IsNullOrEmpty(vgrSelectedVergleichsgröße) Then
                Exit Sub
            End If

            Dim selectedArchivMember As ArchivMember = AppSettings.ArchivMembers.
                FirstOrDefault(Function(am) am.GUID = vgrSelectedVergleichsgröße)

            If IsNothing(selectedArchivMember) Then
                Exit Sub
            End If

            strZielordnerPfad = selectedArchivMember.FullPath

            If Not Directory.Exists(strZielordnerPfad) Then
                Directory.CreateDirectory(strZielordnerPfad)
            End If

            ' Each file is handled on its own: a failed overwrite is reported by the inner Catch
            ' and the loop carries on, but an exception from the plain File.Move below reaches the
            ' outer Catch and stops the loop.
            For i = 0 To pstrFileNamesQuelle.Length - 1

                Dim strZielDatei As String = strZielordnerPfad & "\" & pstrFileNamesZiel(i)

                If File.Exists(strZielDatei) Then

                    Dim result As MessageBoxResult = MessageBox.Show("Die Datei: " & pstrFileNamesZiel(i) & " ist bereits vorhanden." & vbCrLf &
                        "Soll diese überschrieben werden?", "Bilder zuordnen...", MessageBoxButton.YesNo, MessageBoxImage.Question)

                    ' The same-file check matters because deleting the target first would destroy
                    ' the source when both paths name one file; in that case, or on No, the file
                    ' is left as it is.
                    If result = MessageBoxResult.Yes AndAlso Not IsSameFile(pstrFileNamesQuelle(i), strZielDatei) Then
                        Try
                            ' File.Delete throws on a read-only file and File.Move throws when the
                            ' target exists, so the attribute is cleared and the old file removed
                            ' before the move.
                            FileHelper.SetFileAttributeReadOnly(strZielDatei, False)
                            File.Delete(strZielDatei)
                            File.Move(pstrFileNamesQuelle(i), strZielDatei)
                        Catch ex As Exception
                            MessageBox.Show("Der Zugriff auf die Datei ist fehlgeschlagen." & vbCrLf &
                                "Beschreibung: " & ex.Message, "Überschreiben der Datei...", MessageBoxButton.OK, MessageBoxImage.Error)
                        End Try
                    End If
                Else
                    File.Move(pstrFileNamesQuelle(i), strZielDatei)

                    Dim _newFileNames As New List(Of String)
                    _newFileNames.Add(strZielDatei)
                End If
            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as MoveBilder for the 'Briefe' branch, except that after the loop SetBriefeSource
    ''' is called with the target member so the letter view shows the new files.
    ''' </summary>
    Private Sub MoveBriefe(pstrFileNamesQuelle() As String, pstrFileNamesZiel() As String)

        Dim strZielordnerPfad As String = ""
        Dim vgrSelectedVergleichsgröße As String = Nothing

        Try
            Dim radtvichBriefe As RadTreeViewItem = GetSelectedTreeViewItem(radtreitmBriefe)

            If IsNothing(radtvichBriefe) Then
                MessageBox.Show("Bitte wählen Sie unterhalb des Bereichs 'Briefe' den Zielordner aus.", "Briefe einfügen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            vgrSelectedVergleichsgröße = CType(radtvichBriefe.Tag, String)

            If String.IsNullOrEmpty(vgrSelectedVergleichsgröße) Then
                Exit Sub
            End If

            Dim selectedArchivMember As ArchivMember = AppSettings.ArchivMembers.
                FirstOrDefault(Function(am) am.GUID = vgrSelectedVergleichsgröße)

            If IsNothing(selectedArchivMember) Then
                Exit Sub
            End If

            strZielordnerPfad = selectedArchivMember.FullPath

            If Not Directory.Exists(strZielordnerPfad) Then
                Directory.CreateDirectory(strZielordnerPfad)
            End If

            For i = 0 To pstrFileNamesQuelle.Length - 1

                Dim strZielDatei As String = strZielordnerPfad & "\" & pstrFileNamesZiel(i)

                If File.Exists(strZielDatei) Then

                    Dim result As MessageBoxResult = MessageBox.Show("Die Datei: " & pstrFileNamesZiel(i) & " ist bereits vorhanden." & vbCrLf &
                        "Soll diese überschrieben werden?", "Bilder zuordnen...", MessageBoxButton.YesNo, MessageBoxImage.Question)

                    ' Yes on a file that is already the target does nothing; No keeps the existing
                    ' file and skips the source.
                    If result = MessageBoxResult.Yes AndAlso Not IsSameFile(pstrFileNamesQuelle(i), strZielDatei) Then
                        Try
                            FileHelper.SetFileAttributeReadOnly(strZielDatei, False)
                            File.Delete(strZielDatei)
                            File.Move(pstrFileNamesQuelle(i), strZielDatei)
                        Catch ex As Exception
                            MessageBox.Show("Der Zugriff auf die Datei ist fehlgeschlagen." & vbCrLf &
                                "Beschreibung: " & ex.Message, "Überschreiben der Datei...", MessageBoxButton.OK, MessageBoxImage.Error)
                        End Try
                    End If
                Else
                    File.Move(pstrFileNamesQuelle(i), strZielDatei)
                End If
            Next

            'neue Daten aktualisieren
            Call SetBriefeSource(selectedArchivMember)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Places dropped files into the folder of _KategorieSelectedTreeViewItem, moving or copying
    ''' them depending on a single answer asked before the loop.
    ''' </summary>
    Private Sub MoveKategorien(pstrFileNamesQuelle() As String, pstrFileNamesZiel() As String)

        Dim strZielordnerPfad As String = ""
        Dim vgrSelectedVergleichsgröße As String = Nothing

        Try
            Dim radtvichKategorien As RadTreeViewItem = _KategorieSelectedTreeViewItem

            If IsNothing(radtvichKategorien) Then
                MessageBox.Show("Bitte wählen Sie unterhalb des Bereichs  der Kategorie den Zielordner aus.", "Dateien einfügen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            vgrSelectedVergleichsgröße = CType(radtvichKategorien.Tag, String)

            If String.IsNullOrEmpty(vgrSelectedVergleichsgröße) Then
                Exit Sub
            End If

            Dim selectedArchivMember As ArchivMember = AppSettings.ArchivMembers.
                FirstOrDefault(Function(am) am.GUID = vgrSelectedVergleichsgröße)

            If IsNothing(selectedArchivMember) Then
                Exit Sub
            End If

            strZielordnerPfad = selectedArchivMember.FullPath

            If Not Directory.Exists(strZielordnerPfad) Then
                Directory.CreateDirectory(strZielordnerPfad)
            End If

            Dim result As MessageBoxResult

            Dim strMessage As String = String.Empty

            ' The question is phrased in the plural when more than one file was dropped and in the
            ' singular for one file.
            If pstrFileNamesQuelle.Length > 1 Then
                strMessage = "Sollen die Dokumente anschließend im Ausgangsordner gelöscht werden?"
            Else
                strMessage = "Soll das Dokument anschließend im Ausgangsordner gelöscht werden?"
            End If

            Dim blnMove As Boolean = False

            ' One answer covers the whole drop: Yes moves the files, so they disappear from the
            ' source folder, and No copies them, leaving the originals in place.
            result = MessageBox.Show(strMessage, "Dokumente zuordnen...", MessageBoxButton.YesNo, MessageBoxImage.Question)

            If result = MessageBoxResult.Yes Then
                blnMove = True
            End If

            For i = 0 To pstrFileNamesQuelle.Length - 1

                Dim strZielDatei As String = strZielordnerPfad & "\" & pstrFileNamesZiel(i)

                If File.Exists(strZielDatei) Then

                    result = MessageBox.Show("Die Datei: " & pstrFileNamesZiel(i) & " ist bereits vorhanden." & vbCrLf &
                                                 "Soll diese überschrieben werden?", "Bilder zuordnen...", MessageBoxButton.YesNo, MessageBoxImage.Question)

                    If result = MessageBoxResult.Yes AndAlso Not IsSameFile(pstrFileNamesQuelle(i), strZielDatei) Then
                        Try
                            FileHelper.SetFileAttributeReadOnly(strZielDatei, False)
                            ' File.Copy without an overwrite flag throws if the target exists,
                            ' just as File.Move does, so the old file is deleted before either
                            ' call.
                            File.Delete(strZielDatei)
                            If blnMove = True Then
                                File.Move(pstrFileNamesQuelle(i), strZielDatei)
                            Else
                                File.Copy(pstrFileNamesQuelle(i), strZielDatei)
                            End If
                        Catch ex As Exception
                            MessageBox.Show("Der Zugriff auf die Datei ist fehlgeschlagen." & vbCrLf &
                                            "Beschreibung: " & ex.Message, "Überschreiben der Datei...", MessageBoxButton.OK, MessageBoxImage.Error)
                        End Try
                    End If
                Else
                    If blnMove = True Then
                        File.Move(pstrFileNamesQuelle(i), strZielDatei)
                    Else
                        File.Copy(pstrFileNamesQuelle(i), strZielDatei)
                    End If

                    ' SetTreeViewData runs once per file that did not already exist, inside the
                    ' loop, so a drop of three new files refreshes the category item three times;
                    ' replaced files do not trigger it.
                    Call SetTreeViewData(_KategorieSelectedTreeViewItem)
                End If
            Next

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Moves dropped notes into the folder of the item selected under radtreitmNotizen, then clears
    ''' the document tiles and reloads the notes for that member and tree item.
    ''' </summary>
    Private Sub MoveNotizen(pstrFileNamesQuelle() As String, pstrFileNamesZiel() As String)

        Dim strZielordnerPfad As String = ""
        Dim vgrSelectedVergleichsgröße As String = Nothing

        Try
            Dim radtvichNotizen As RadTreeViewItem = GetSelectedTreeViewItem(radtreitmNotizen)

            If IsNothing(radtvichNotizen) Then
                MessageBox.Show("Bitte wählen Sie unterhalb des Bereichs 'Notizen' den Zielordner aus.", "Notizen einfügen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            vgrSelectedVergleichsgröße = CType(radtvichNotizen.Tag, String)

            If String.IsNullOrEmpty(vgrSelectedVergleichsgröße) Then
                Exit Sub
            End If

            Dim selectedArchivMember As ArchivMember = AppSettings.ArchivMembers.
                FirstOrDefault(Function(am) am.GUID = vgrSelectedVergleichsgröße)

            If IsNothing(selectedArchivMember) Then
                Exit Sub
            End If

            strZielordnerPfad = selectedArchivMember.FullPath

            ' Here the separator is added only when it is missing, so the target is built by plain
            ' concatenation; for example, FullPath "D:\Archiv\Notizen" and name "a.txt" give
            ' "D:\Archiv\Notizen\a.txt".
            If Not strZielordnerPfad.EndsWith("\") Then
                strZielordnerPfad &= "\"
            End If

            If Not Directory.Exists(strZielordnerPfad) Then
                Directory.CreateDirectory(strZielordnerPfad)
            End If

            For i = 0 To pstrFileNamesQuelle.Length - 1

                Dim strZielDatei As String = strZielordnerPfad & pstrFileNamesZiel(i)

                If File.Exists(strZielDatei) Then

                    Dim result As MessageBoxResult = MessageBox.Show("Die Datei: " & pstrFileNamesZiel(i) & " ist bereits vorhanden." & vbCrLf &
                        "Soll diese überschrieben werden?", "Notizen zuordnen...", MessageBoxButton.YesNo, MessageBoxImage.Question)

                    If result = MessageBoxResult.Yes AndAlso Not IsSameFile(pstrFileNamesQuelle(i), strZielDatei) Then
                        Try
                            FileHelper.SetFileAttributeReadOnly(strZielDatei, False)
                            File.Delete(strZielDatei)
                            File.Move(pstrFileNamesQuelle(i), strZielDatei)
                        Catch ex As Exception
                            MessageBox.Show("Der Zugriff auf die Datei ist fehlgeschlagen." & vbCrLf &
                                "Beschreibung: " & ex.Message, "Überschreiben der Datei...", MessageBoxButton.OK, MessageBoxImage.Error)
                        End Try
                    End If
                Else
                    File.Move(pstrFileNamesQuelle(i), strZielDatei)
                End If
            Next

            'neue Daten aktualisieren
            _DokumentUserCtrl.radtivDokumente.Items.Clear()
            ' The tile view is cleared first so that SetNotizenSource rebuilds it from scratch and
            ' the moved notes are not shown twice.
            Call SetNotizenSource(selectedArchivMember, radtvichNotizen)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as MoveBilder for the 'Sprachnotizen' branch; afterwards SetSprachnotizenSource
    ''' reloads the voice notes of the target member.
    ''' </summary>
    Private Sub MoveSprachnotizen(pstrFileNamesQuelle() As String, pstrFileNamesZiel() As String)

        Dim strZielordnerPfad As String = ""
        Dim vgrSelectedVergleichsgröße As String = Nothing

        Try
            Dim radtvichSprachnotizen As RadTreeViewItem = GetSelectedTreeViewItem(radtreitmSprachnotizen)

            If IsNothing(radtvichSprachnotizen) Then
                MessageBox.Show("Bitte wählen Sie unterhalb des Bereichs 'Sprachnotizen' den Zielordner aus.", "Sprachnotizen einfügen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            vgrSelectedVergleichsgröße = CType(radtvichSprachnotizen.Tag, String)

            If String.IsNullOrEmpty(vgrSelectedVergleichsgröße) Then
                Exit Sub
            End If

            Dim selectedArchivMember As ArchivMember = AppSettings.ArchivMembers.
                FirstOrDefault(Function(am) am.GUID = vgrSelectedVergleichsgröße)

            If IsNothing(selectedArchivMember) Then
                Exit Sub
            End If

            strZielordnerPfad = selectedArchivMember.FullPath

            If Not Directory.Exists(strZielordnerPfad) Then
                Directory.CreateDirectory(strZielordnerPfad)
            End If

            For i = 0 To pstrFileNamesQuelle.Length - 1

                Dim strZielDatei As String = strZielordnerPfad & "\" & pstrFileNamesZiel(i)

                If File.Exists(strZielDatei) Then

                    Dim result As MessageBoxResult = MessageBox.Show("Die Datei: " & pstrFileNamesZiel(i) & " ist bereits vorhanden." & vbCrLf &
                        "Soll diese überschrieben werden?", "Sprachnotizen zuordnen...", MessageBoxButton.YesNo, MessageBoxImage.Question)

                    If result = MessageBoxResult.Yes AndAlso Not IsSameFile(pstrFileNamesQuelle(i), strZielDatei) Then
                        Try
                            FileHelper.SetFileAttributeReadOnly(strZielDatei, False)
                            File.Delete(strZielDatei)
                            File.Move(pstrFileNamesQuelle(i), strZielDatei)
                        Catch ex As Exception
                            MessageBox.Show("Der Zugriff auf die Datei ist fehlgeschlagen." & vbCrLf &
                                "Beschreibung: " & ex.Message, "Überschreiben der Datei...", MessageBoxButton.OK, MessageBoxImage.Error)
                        End Try
                    End If
                Else
                    File.Move(pstrFileNamesQuelle(i), strZielDatei)
                End If
            Next

            'neue Daten aktualisieren
            Call SetSprachnotizenSource(selectedArchivMember)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Compares two paths after Path.GetFullPath has normalised them, ignoring case as Windows file
    ''' names do; for example, "C:\A\..\A\x.pdf" and "c:\a\X.PDF" count as the same file. A path
    ''' that GetFullPath rejects throws to the caller.
    ''' </summary>
    Private Function IsSameFile(pstrPfad1 As String, pstrPfad2 As String) As Boolean
        Return String.Equals(Path.GetFullPath(pstrPfad1), Path.GetFullPath(pstrPfad2), StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Brings the window back from the tray icon: it is shown first and then maximised.
    ''' </summary>
    Private Sub NotifyIcon_MouseDoubleClick()

        Me.Show()
        Me.WindowState = WindowState.Maximized

    End Sub

    ''' <summary>
    ''' Runs the project/repair overview action and then switches the toolbar to the PrjRepÜbersicht
    ''' area; an exception from either step is shown in an error box.
    ''' </summary>
    Private Sub ProjektReparaturProÜbersicht()

        Try
            ActionPrjRepÜbersicht()
            SetToolbar(GlobalSettings.BereichDetail.PrjRepÜbersicht)


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub radmnuitmLöschen_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmLöschen.Click
    End Sub

    Private Sub radmnuitmNeu_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmNeu.Click

    End Sub


    ''' <summary>
    ''' Brings an item's displayed object count in line with the file system: the count returned by
    ''' ScanDirectories.StartScan for the member's path and BereichDetail, minus the count now
    ''' shown, is the delta. For example, a scan of 12 against a shown 9 gives +3, which is added to
    ''' this item and each ancestor.
    ''' </summary>
    Private Sub RefreshAnzahlObjekteFromFileSystem(pradtviSelected As RadTreeViewItem)
        Try
            If Not IsNothing(pradtviSelected) Then
                Dim vgrSelected As String = TryCast(pradtviSelected.Tag, String)
                If Not String.IsNullOrEmpty(vgrSelected) Then

                    Dim selectedArchivMember As ArchivMember = AppSettings.ArchivMembers.
                            FirstOrDefault(Function(am) am.GUID = vgrSelected)

                    ' TryCast makes a non-string Tag act like a missing one; an unknown member, a
                    ' member without a path, or an item that shows no count leaves everything
                    ' unchanged.
                    If IsNothing(selectedArchivMember) OrElse String.IsNullOrEmpty(selectedArchivMember.FullPath) Then Return
                    Dim objectsCount As Integer? = GetTreeViewItemObjectsCount(pradtviSelected)
                    If objectsCount Is Nothing Then Return

                    Dim delta As Integer
                    Dim arrFiles As List(Of FileInfo) = Nothing

                    delta = ScanDirectories.StartScan(selectedArchivMember.FullPath, selectedArchivMember.BereichDetail, arrFiles, Nothing) - objectsCount.Value

                    RefreshTreeViewItemObjectsCount(pradtviSelected, delta)
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


    ''' <summary>
    ''' UpdateLayout forces an immediate layout pass on borWait, so changes to the wait overlay are
    ''' measured and arranged before the calling code continues.
    ''' </summary>
    Public Sub RefreshInfoText()

        Me.borWait.UpdateLayout()

    End Sub

    ''' <summary>
    ''' Adds pintObjectsCountDelta to this item's count, clamped at zero, then repeats for the
    ''' nearest visual RadTreeViewItem ancestor until the root. For example, a count of 5 with delta
    ''' -7 becomes Max(0, -2) = 0, and the parent still receives the full -7.
    ''' </summary>
    Private Sub RefreshTreeViewItemObjectsCount(pradtviSelected As RadTreeViewItem, pintObjectsCountDelta As Integer)

        ' A zero delta changes nothing, so the walk up the tree is skipped.
        If pintObjectsCountDelta = 0 Then Return

        Dim intObjectsCount As Integer? = GetTreeViewItemObjectsCount(pradtviSelected)

        If intObjectsCount.HasValue Then
            Dim newObjectsCount As Integer = Math.Max(0, intObjectsCount.Value + pintObjectsCountDelta)
            SetTreeViewItemObjectsCount(pradtviSelected, newObjectsCount)
        End If

        ' Ancestors are updated even when this item shows no count, so parent totals still receive
        ' the delta.
        Dim pradtviParent As RadTreeViewItem = pradtviSelected.GetVisualParent(Of RadTreeViewItem)()

        If IsNothing(pradtviParent) = False Then
            RefreshTreeViewItemObjectsCount(pradtviParent, pintObjectsCountDelta)
        End If

    End Sub

    ''' <summary>
    ''' Walks the item's subtree depth first and removes the ArchivMember whose GUID is in each
    ''' descendant's Tag from AppSettings.ArchivMembers; the member of pradtvi itself is not
    ''' removed. Each child is removed before its own children are visited.
    ''' </summary>
    Private Sub RemoveArchivMembersFromTreeViewItem(pradtvi As RadTreeViewItem)

        For Each radtviChild As RadTreeViewItem In pradtvi.Items

            Dim vgrSelected As String = CStr(radtviChild.Tag)
            Dim selectedArchivMember As ArchivMember = AppSettings.ArchivMembers.
                                        FirstOrDefault(Function(am) am.GUID = vgrSelected)
            AppSettings.ArchivMembers.Remove(selectedArchivMember)

            Call RemoveArchivMembersFromTreeViewItem(radtviChild)

        Next

    End Sub

    ''' <summary>
    ''' Appends one tile per PDF in the member's folder to the document tile view; existing tiles
    ''' are not cleared here. Each tile's Tag is the full file path, and its double-click and
    ''' left-click handlers are attached.
    ''' </summary>
    Private Sub SetBautagebücherSource(pArchivMember As ArchivMember, pradtviSelected As RadTreeViewItem)

        Try
            Me.Cursor = Cursors.Wait

            Dim di As New DirectoryInfo(pArchivMember.FullPath)

            ' GetFiles lists only the top level of the folder, and a missing folder throws
            ' DirectoryNotFoundException, which is shown by the Catch.
            Dim drc As FileInfo() = di.GetFiles()

            If drc.Length > 0 Then
                For Each fi In drc

                    ' ToUpper makes the extension test case-insensitive, so ".pdf" and ".Pdf" both
                    ' match, while other file types get no tile.
                    If fi.Extension.ToUpper = ".PDF" Then

                        ' The tile takes its size from the tile view's RowHeight and ColumnWidth,
                        ' so those must have values or .Value throws.
                        Dim rdtviDokument As New RadTileViewItem With {
                            .Header = "Bautagebuch",
                            .Height = _DokumentUserCtrl.radtivDokumente.RowHeight.Value,
                            .Width = _DokumentUserCtrl.radtivDokumente.ColumnWidth.Value,
                            .Tag = fi.FullName,
                            .IsTabStop = False
                        }

                        Dim grdBautagebücher As Grid = New Grid()
                        grdBautagebücher.Background = New SolidColorBrush(Colors.White)
                        grdBautagebücher.HorizontalAlignment = HorizontalAlignment.Stretch
                        grdBautagebücher.VerticalAlignment = VerticalAlignment.Stretch

                        AddHandler rdtviDokument.MouseDoubleClick, AddressOf Evt_radTileViewItemDokument_MouseDoubleClick
                        AddHandler rdtviDokument.MouseLeftButtonDown, AddressOf Evt_radTileViewItemDokument_MouseLeftButtonDown

                        rdtviDokument.Content = grdBautagebücher

                        'Image in die erste Rowdefinition
                        Dim imgRow1 As RowDefinition = New RowDefinition() With {
                            .Height = New GridLength(70.0)
                        }

                        'Text in die zweite Rowdefinition
                        Dim imgRow2 As RowDefinition = New RowDefinition() With {
                            .Height = New GridLength(35.0)
                        }

                        ' Two fixed rows: 70 units for the icon and 35 for the file name, matching
                        ' the SetRow calls below.
                        grdBautagebücher.RowDefinitions.Add(imgRow1)
                        grdBautagebücher.RowDefinitions.Add(imgRow2)

                        Dim img As Image = New Image() With {
                            .Source = New BitmapImage(New Uri("/WinArchiv;component/Graphics/document_64.png", UriKind.Relative)),
                            .Stretch = Stretch.Uniform
                        }

                        Grid.SetRow(img, 0)
                        grdBautagebücher.Children.Add(img)

                        Dim txtblckDokument As TextBlock = New TextBlock With {
                            .Text = fi.Name,
                            .VerticalAlignment = VerticalAlignment.Center,
                            .HorizontalAlignment = HorizontalAlignment.Center
                        }

                        Grid.SetRow(txtblckDokument, 1)
                        grdBautagebücher.Children.Add(txtblckDokument)

                        _DokumentUserCtrl.radtivDokumente.Items.Add(rdtviDokument)

                    End If

                Next

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' The wait cursor is reset in Finally so that it is cleared after an error as well.
            Me.Cursor = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Loads the 'Besuch' activities for the customer in AppSettings.Kunde and shows them newest
    ''' first in the visit grid.
    ''' </summary>
    Private Sub SetBesucheSource(pArchivMember As ArchivMember)

        Try
            Me.Cursor = Cursors.Wait

            Dim _tätigkeiten As New List(Of Tätigkeit)
            Dim _arrArchivKategorieInterneKategorien As New List(Of ArchivKategorie.EnumInterneKategorie) From {
                ArchivKategorie.EnumInterneKategorie.Besuch
            }

            ' The flags choose the query: neither Projekt nor Reparatur and no PrjRepNr loads
            ' customer-wide visits; Projekt with a number loads that project's visits; Reparatur
            ' with a number loads that repair's visits. Any other combination runs no query, and
            ' the grid is set to an empty list.
            If Not pArchivMember.Projekt And Not pArchivMember.Reparatur And IsNothing(pArchivMember.PrjRepNr) Then
                ProjektData.GetDataTätigkeiten(False, False, _arrArchivKategorieInterneKategorien, _tätigkeiten, AppSettings.Kunde.KundenNr, "", "", -1, "")
            ElseIf pArchivMember.Projekt And Not pArchivMember.Reparatur And Not IsNothing(pArchivMember.PrjRepNr) Then
                ProjektData.GetDataTätigkeiten(True, False, _arrArchivKategorieInterneKategorien, _tätigkeiten, AppSettings.Kunde.KundenNr, pArchivMember.PrjRepNr, "", -1, "")
            ElseIf Not pArchivMember.Projekt And pArchivMember.Reparatur And Not IsNothing(pArchivMember.PrjRepNr) Then
                ProjektData.GetDataTätigkeiten(False, True, _arrArchivKategorieInterneKategorien, _tätigkeiten, AppSettings.Kunde.KundenNr, pArchivMember.PrjRepNr, "", -1, "")
            End If

            ' OrderByDescending on Datum puts the latest visit in the first row.
            _tätigkeiten = _tätigkeiten.OrderByDescending(Function(t) t.Datum).ToList

            _BesuchUserCtrl.radgrdBesuche.ItemsSource = _tätigkeiten

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try

    End Sub

End Class
