' Manages the user's own archive categories in a grid window and writes any confirmed changes back
' through ProjektData. When the content is rendered, the categories are loaded into a shared list
' that the grid binds to. Context menu items reorder, add, edit or delete entries in that list.
' Add and edit open an input panel whose OK handler validates the name against the other entries
' and against reserved names, then changes the list in place. Folder renames caused by name
' changes are queued and run on disk only when the window's own OK saves the list. The Cancel
' property tells the caller which button closed the window.
Imports System.Collections.Generic
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports Common.VB.Dateien
Imports Common.VB.Dialogs
Imports Common.VB.Dokumente
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports WinArchivData
Imports WinArchivData.ArchivKategorie
Imports WinArchivData.Tätigkeit

Public Class Kategorien
    Inherits Window

    ''' <summary>
    ''' Codes stored in ArchivKategorie.Typ: "D" marks a document category and "T" an activity
    ''' category. The two radio buttons of the input panel map to these codes.
    ''' </summary>
    Private Const Typ_Dokument As String = "D"
    Private Const Typ_Tätigkeit As String = "T"
    ''' <summary>
    ''' The list that the grid shows. Every menu action changes it directly and then rebinds the
    ''' grid. Because it is Shared, all instances of this window use the same list.
    ''' </summary>
    Private Shared _Kategorien As List(Of ArchivKategorie)
    Private Shared _strFileNameKategorien As String = String.Empty

    ''' <summary>
    ''' Icon file picked for the input panel; empty means no new icon was chosen. Add clears it, and
    ''' so does each opening of the icon dialog.
    ''' </summary>
    Private _strIconFileName As String = ""
    ''' <summary>
    ''' True when the input panel edits the selected grid entry, False when it creates a new one.
    ''' The panel's OK handler reads this flag.
    ''' </summary>
    Private _bolModusEdit As Boolean = False
    ''' <summary>
    ''' Pairs of old and new category names gathered while editing. The folders are renamed only
    ''' when the window's OK is pressed, and the list is cleared afterwards.
    ''' </summary>
    Private DirectoriesRename As New List(Of DirectoryRename)
    ''' <summary>
    ''' Starts as True, so any way of closing the window other than OK reports a cancel.
    ''' </summary>
    Private _Cancel As Boolean = True

    ''' <summary>
    ''' Read by the caller after the window closes. False means the user confirmed with OK; True
    ''' means Cancel or any other way of closing.
    ''' </summary>
    Public Property Cancel As Boolean
        Get
            Return _Cancel
        End Get
        Set(value As Boolean)
            _Cancel = value
        End Set
    End Property

    ''' <summary>
    ''' OK first saves the list and then renames folders, while Cancel only closes. Close sits
    ''' inside the Try, so an exception shows the error and keeps the window open.
    ''' </summary>
    Private Sub Event_radbtnOKCancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnOK.Click, radbtnAbbrechen.Click
        Try
            If sender Is radbtnOK Then
                _Cancel = False
                ' Saves the grid's current items as the user's own categories, including
                ' reordering, additions, edits and deletions made in this window.
                ProjektData.SetArchivKategorien(radgrdKategorien.ItemsSource, ArchivKategorie.EnumKategorieArt.Eigene)
                If DirectoriesRename.Count > 0 Then
                    For Each objDirectory In DirectoriesRename
                        Dim strDirectoryOld As String = objDirectory.OldName
                        Dim strDirectoryNew As String = objDirectory.NewName
                        ' For each queued pair, five fixed subfolders of the documents path are
                        ' searched at every depth for folders named with the old name. Each folder
                        ' found is renamed in place, keeping its parent. Queued pairs run in
                        ' order, so A→B followed by B→C leaves those folders named C. If a rename
                        ' throws, the renames already done remain, the queue is not cleared and
                        ' the window stays open.
                        If System.IO.Directory.Exists(AppSettings.DocumentsPath + "\Kunden") Then
                            Dim ArrayTest = System.IO.Directory.GetDirectories(AppSettings.DocumentsPath + "\Kunden", strDirectoryOld, SearchOption.AllDirectories)
                            If ArrayTest.Length > 0 Then
                                For Each objDirectoryPath In ArrayTest
                                    FileIO.FileSystem.RenameDirectory(objDirectoryPath, strDirectoryNew)
                                Next
                            End If
                        End If
                        If System.IO.Directory.Exists(AppSettings.DocumentsPath + "\Architekten") Then
                            Dim ArrayTest = System.IO.Directory.GetDirectories(AppSettings.DocumentsPath + "\Architekten", strDirectoryOld, SearchOption.AllDirectories)
                            If ArrayTest.Length > 0 Then
                                For Each objDirectoryPath In ArrayTest
                                    FileIO.FileSystem.RenameDirectory(objDirectoryPath, strDirectoryNew)
                                Next
                            End If
                        End If
                        If System.IO.Directory.Exists(AppSettings.DocumentsPath + "\Interessenten") Then
                            Dim ArrayTest = System.IO.Directory.GetDirectories(AppSettings.DocumentsPath + "\Interessenten", strDirectoryOld, SearchOption.AllDirectories)
                            If ArrayTest.Length > 0 Then
                                For Each objDirectoryPath In ArrayTest
                                    FileIO.FileSystem.RenameDirectory(objDirectoryPath, strDirectoryNew)
                                Next
                            End If
                        End If
                        If System.IO.Directory.Exists(AppSettings.DocumentsPath + "\Lieferanten") Then
                            Dim ArrayTest = System.IO.Directory.GetDirectories(AppSettings.DocumentsPath + "\Lieferanten", strDirectoryOld, SearchOption.AllDirectories)
                            If ArrayTest.Length > 0 Then
                                For Each objDirectoryPath In ArrayTest
                                    FileIO.FileSystem.RenameDirectory(objDirectoryPath, strDirectoryNew)
                                Next
                            End If
                        End If
                        If System.IO.Directory.Exists(AppSettings.DocumentsPath + "\Manuell") Then
                            Dim ArrayTest = System.IO.Directory.GetDirectories(AppSettings.DocumentsPath + "\Manuell", strDirectoryOld, SearchOption.AllDirectories)
                            If ArrayTest.Length > 0 Then
                                For Each objDirectoryPath In ArrayTest
                                    FileIO.FileSystem.RenameDirectory(objDirectoryPath, strDirectoryNew)
                                Next
                            End If
                        End If
                    Next
                    ' Cleared so that a later save does not rename the same folders again.
                    DirectoriesRename.Clear()
                End If
            ElseIf sender Is radbtnAbbrechen Then
                _Cancel = True
            End If
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' A wait cursor is shown while the categories load, and Finally restores the default cursor
    ''' even when loading fails.
    ''' </summary>
    Private Sub Event_Kategorien_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            Me.Cursor = Cursors.Wait
            Dim eEnumKategorieArt As WinArchivData.ArchivKategorie.EnumKategorieArt = EnumKategorieArt.Eigene
            Dim strOrderBy As String = String.Empty
            ' Loads only the user's own categories, with an empty sort argument. The save, the
            ' menu actions and the grid all work on this same list object.
            _Kategorien = ProjektData.GetArchivKategorien(eEnumKategorieArt, strOrderBy)
            radgrdKategorien.ItemsSource = _Kategorien
            ' Starts in grid mode, with the input panel hidden.
            SetStatusErfassung(False)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Edit mode shows the input panel, hides the OK/Cancel row and disables the grid. This keeps
    ''' the grid's SelectedItem fixed while the panel is open, which the panel's OK handler depends
    ''' on.
    ''' </summary>
    Private Sub SetStatusErfassung(pbolEditMode As Boolean)
        Try
            If pbolEditMode Then
                stpEdit.Visibility = Visibility.Visible
                stpOKCancel.Visibility = Visibility.Collapsed
                radgrdKategorien.IsEnabled = False
                Return
            End If
            stpEdit.Visibility = Visibility.Collapsed
            stpOKCancel.Visibility = Visibility.Visible
            radgrdKategorien.IsEnabled = True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radmnuitm_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
        Try
            Dim radmnuitm As RadMenuItem = TryCast(sender, RadMenuItem)
            If Not IsNothing(radmnuitm) Then
                Select Case radmnuitm.Name
                    Case "radmnuPosUp"
                        ' Moves the selected entry up one place, unless it is already first.
                        ' Reihenfolge is then renumbered 0..n-1 in list order. Example: in
                        ' [A,B,C], selecting C gives [A,C,B] with A=0, C=1, B=2.
                        If _Kategorien.Count = 0 Then Return
                        If IsNothing(radgrdKategorien.SelectedItem) Then
                            MessageBox.Show("Bitte wählen Sie einen Kategorie-Eintrag aus.", "WinArchiv - Hinweis", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            Return
                        End If
                        Dim KategorieTemp As ArchivKategorie = radgrdKategorien.SelectedItem
                        Dim intPosition As Integer = _Kategorien.IndexOf(KategorieTemp)
                        If intPosition > 0 Then
                            _Kategorien.Remove(KategorieTemp)
                            _Kategorien.Insert(intPosition - 1, KategorieTemp)
                            Dim intCounter As Integer = 0
                            For Each objArchivKategorie In _Kategorien
                                objArchivKategorie.Reihenfolge = intCounter
                                intCounter += 1
                            Next
                            radgrdKategorien.Rebind()
                        End If
                    Case "radmnuPosDown"
                        If _Kategorien.Count = 0 Then Return
                        If IsNothing(radgrdKategorien.SelectedItem) Then
                            MessageBox.Show("Bitte wählen Sie einen Kategorie-Eintrag aus.", "WinArchiv - Hinweis", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            Return
                        End If
                        Dim KategorieTemp As ArchivKategorie = radgrdKategorien.SelectedItem
                        Dim intPosition As Integer = _Kategorien.IndexOf(KategorieTemp)
                        ' Moves the entry down only if it is in the list and not last. The
                        ' renumbering works the same way as for moving up.
                        If intPosition >= 0 And intPosition < _Kategorien.Count - 1 Then
                            _Kategorien.Remove(KategorieTemp)
                            _Kategorien.Insert(intPosition + 1, KategorieTemp)
                            Dim intCounter As Integer = 0
                            For Each objArchivKategorie In _Kategorien
                                objArchivKategorie.Reihenfolge = intCounter
                                intCounter += 1
                            Next
                            radgrdKategorien.Rebind()
                        End If
                    Case "radmnuAdd"
                        ' Allows at most 100 entries. The limit is checked before the input panel
                        ' opens.
                        If _Kategorien.Count >= 100 Then
                            MessageBox.Show("Es können maximal 100 Kategorien angelegt werden.", "WinArchiv - Hinweis", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            Return
                        End If
                        ' Resets the input panel for a new entry: document type, no icon and an
                        ' empty name.
                        _bolModusEdit = False
                        SetStatusErfassung(True)
                        radDokumente.IsChecked = True
                        _strIconFileName = String.Empty
                        imgIcon.Source = Nothing
                        With txtKategorieBezeichnung
                            .Text = String.Empty
                            .Focus()
                        End With
                    Case "radmnuEdit"
                        If _Kategorien.Count = 0 Then Return
                        If IsNothing(radgrdKategorien.SelectedItem) Then
                            MessageBox.Show("Bitte wählen Sie einen Kategorie-Eintrag aus.", "WinArchiv - Hinweis", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            Return
                        End If
                        _bolModusEdit = True
                        SetStatusErfassung(True)
                        ' Fills the panel from the selected entry. If Typ is neither code, the
                        ' radio buttons keep their previous state. The stored icon path is kept
                        ' even when the file is missing; only the preview is left empty in that
                        ' case.
                        Dim KategorieTemp As ArchivKategorie = radgrdKategorien.SelectedItem
                        txtKategorieBezeichnung.Text = KategorieTemp.Bezeichnung
                        If KategorieTemp.Typ = Typ_Dokument Then
                            radDokumente.IsChecked = True
                        ElseIf KategorieTemp.Typ = Typ_Tätigkeit Then
                            radTätigkeiten.IsChecked = True
                        End If
                        _strIconFileName = KategorieTemp.IconPath
                        If File.Exists(_strIconFileName) Then
                            imgIcon.Source = New BitmapImage(New Uri(KategorieTemp.IconPath, UriKind.Absolute))
                        Else
                            imgIcon.Source = Nothing
                        End If
                        txtKategorieBezeichnung.Focus()
                    Case "radmnuDelete"
                        If _Kategorien.Count = 0 Then Return
                        If IsNothing(radgrdKategorien.SelectedItem) Then
                            MessageBox.Show("Bitte wählen Sie einen Kategorie-Eintrag aus.", "WinArchiv - Hinweis", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            Return
                        End If
                        Dim objKategorieDelete As ArchivKategorie = radgrdKategorien.SelectedItem
                        ' Deleting is refused while the category's document folders, looked up by
                        ' the trimmed name, still hold any files. Deleting only removes the entry
                        ' from the list in memory; nothing is saved until the window's OK.
                        Dim intAnzahlDateien As Integer = ScanDirectories.GetAnzahlDateienDokumentenOrdner(objKategorieDelete.Bezeichnung.Trim)
                        If intAnzahlDateien > 0 Then
                            MessageBox.Show("Kategorie: " + objKategorieDelete.Bezeichnung + " kann nicht gelöscht werden da sich noch " + intAnzahlDateien.ToString + " Datei(en) in den Ordner befinden. Es können nur leere Verzeichnisse gelöscht werden.", "Kategorie löschen...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            Return
                        End If
                        If MessageBox.Show("Wollen Sie die Kategorie: " + objKategorieDelete.Bezeichnung + " löschen?", "Kategorie löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                            _Kategorien.Remove(objKategorieDelete)
                            radgrdKategorien.Rebind()
                        End If
                End Select
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' The panel's Cancel just returns to grid mode. OK returns early and stays in edit mode when
    ''' any check fails; otherwise it applies the input and returns to grid mode.
    ''' </summary>
    Private Sub Event_radbtnNeuOkCancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnNeuOk.Click, radbtnNeuAbbrechen.Click
        Try
            Dim radbtn As RadButton = DirectCast(sender, RadButton)
            If (radbtn.Name = "radbtnNeuOk") Then
                '-- neue Kategorie übernehmen --
                Dim KategorieSearch As ArchivKategorie = Nothing
                If _bolModusEdit Then
                    ' The entry being edited is the grid's selection, which stays fixed because
                    ' the grid is disabled. It is left out of the duplicate check so that an
                    ' unchanged name does not clash with itself.
                    KategorieSearch = radgrdKategorien.SelectedItem
                End If
                Dim strTyp As String = If(radDokumente.IsChecked = True, Typ_Dokument, Typ_Tätigkeit)
                Dim strKategorieBezeichnung As String = txtKategorieBezeichnung.Text.Trim
                '-- ungültige Zeichen? --
                If GlobalFunctions.RemoveInvalidChars(strKategorieBezeichnung) Then
                    MessageBox.Show("Die eingegebene Kategorie beinhaltet ungültige Zeichen. Diese wurden automatisch korrigiert." + vbNewLine + "Name der Kategorie: " + strKategorieBezeichnung, "Prüfung nach ungültigen Zeichen...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                End If
                ' A name that is empty after trimming and checking for invalid characters is
                ' rejected.
                If strKategorieBezeichnung.Length = 0 Then
                    MessageBox.Show("Bitte geben Sie einen gültigen Bezeichnungstext ein.", "prüfe neue Kategorie", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    txtKategorieBezeichnung.Focus()
                    Return
                End If
                ' Duplicate check that ignores case and works on whole words. A space is added to
                ' both names, so they clash if they are equal or if one starts with the other
                ' followed by a space. Example: an existing "Rechnung" blocks "rechnung" and
                ' "Rechnung alt", but not "Rechnungen".
                Dim Kategorie = _Kategorien.FirstOrDefault(Function(fc) fc IsNot KategorieSearch And ((strKategorieBezeichnung.ToUpper + " ").StartsWith(fc.Bezeichnung.ToUpper + " ") Or
                                        (fc.Bezeichnung.ToUpper + " ").StartsWith(strKategorieBezeichnung.ToUpper + " ")))
                If Not IsNothing(Kategorie) Then
                    MessageBox.Show("Bezeichnungstext: " + Kategorie.Bezeichnung + " wurde bereits vergeben.", "prüfe neue Kategorie", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    txtKategorieBezeichnung.Focus()
                    txtKategorieBezeichnung.SelectAll()
                    Return
                End If
                ' Reserved-name check. It covers document folder names and the title prefixes of
                ' internal categories.
                If KategorieInvalidBezeichnung(strKategorieBezeichnung) Then
                    MessageBox.Show("Beim Bezeichnungstext: " + strKategorieBezeichnung + " handelt es sich um einen reservierten Begriff der bereits intern benutzt wird." + vbNewLine + "Bitte benennen Sie die Kategorie um.", "prüfe Bezeichnungstext der Kategorie...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    txtKategorieBezeichnung.SelectAll()
                    txtKategorieBezeichnung.Focus()
                    Return
                End If
                If _bolModusEdit Then
                    '-- Kategorie ändern --
                    With KategorieSearch
                        ' A rename is queued only when the name changes other than in case. It
                        ' must run before Bezeichnung is overwritten, because the old name is read
                        ' from the entry.
                        If Not .Bezeichnung.Trim.ToUpper = strKategorieBezeichnung.Trim.ToUpper Then
                            Dim DirectoryRename As New DirectoryRename With {.OldName = KategorieSearch.Bezeichnung, .NewName = strKategorieBezeichnung}
                            DirectoriesRename.Add(DirectoryRename)
                        End If
                        .Bezeichnung = strKategorieBezeichnung
                        ' An empty icon path keeps the entry's current icon, so cancelling the
                        ' icon dialog does not remove an icon.
                        If Not _strIconFileName = String.Empty Then
                            .IconPath = _strIconFileName
                        End If
                        .Typ = strTyp
                        ' Dateiordner is the name for document categories and empty for activity
                        ' categories; new entries below follow the same rule.
                        .Dateiordner = If(strTyp = Typ_Dokument, strKategorieBezeichnung, String.Empty)
                    End With
                Else
                    '-- neue Kategorie anlegen --
                    Dim strKategorieNr As String = ProjektData.GetNextKategorieNr(_Kategorien, EnumKategorieArt.Eigene)
                    ' A new entry goes to the end of the list. It gets the next KategorieNr from
                    ' ProjektData, is visible and has barcode sort value 0.
                    _Kategorien.Add(New ArchivKategorie With
                                    {
                                        .Bezeichnung = strKategorieBezeichnung,
                                        .IconPath = _strIconFileName,
                                        .Typ = strTyp,
                                        .Reihenfolge = GetReihenFolgeNew(),
                                        .KategorieNr = strKategorieNr,
                                        .Ausblenden = False,
                                        .SortierungBarcodeDrucken = 0,
                                        .Dateiordner = If(strTyp = Typ_Dokument, strKategorieBezeichnung, String.Empty)
                                    }
                                   )
                End If
                ' Rebinding shows both the changed entry and the new one in the grid.
                radgrdKategorien.Rebind()
            End If
            SetStatusErfassung(False)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True for a reserved or unusable name. It also returns True for null or empty input
    ''' and after any exception, so a failed check blocks saving.
    ''' </summary>
    Private Function KategorieInvalidBezeichnung(pstrBezeichnungKategorie As String) As Boolean
        Try
            If String.IsNullOrEmpty(pstrBezeichnungKategorie) Then
                Return True
            End If
            Dim strBezeichnungKategorie As String = pstrBezeichnungKategorie.Trim.ToUpper
            ' A name is reserved if it matches, ignoring case, the Dateiordner of any document
            ' category.
            Dim Kategorie As ArchivKategorie = ProjektData.GetArchivKategorien(EnumKategorieArt.Alle, String.Empty).Where(Function(k) k.KategorieTyp = EnumKategorieTyp.Dokument).ToList.FirstOrDefault(Function(k) k.Dateiordner.ToUpper = strBezeichnungKategorie)
            If Not IsNothing(Kategorie) Then
                Return True
            End If
            ' Gathers the title prefixes of every internal category except Keine. The name is
            ' reserved under the same whole-word rule as the duplicate check: equal, or one
            ' starting with the other followed by a space, ignoring case.
            Dim intKategorieEnums As List(Of EnumInterneKategorie) = [Enum].GetValues(GetType(EnumInterneKategorie)).Cast(Of EnumInterneKategorie).Where(Function(k) Not k = EnumInterneKategorie.Keine).ToList
            Dim strPrefixList As New List(Of String)
            intKategorieEnums.ForEach(Sub(enu) strPrefixList.AddRange(GetKategorieTitelPrefix(enu)))
            Dim strPrefixGefunden As String = strPrefixList.FirstOrDefault(Function(strPrefix) (strBezeichnungKategorie + " ").StartsWith(strPrefix.ToUpper + " ") Or (strPrefix.ToUpper + " ").StartsWith(strBezeichnungKategorie + " "))
            If Not IsNothing(strPrefixGefunden) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest Reihenfolge plus one, counting from 0. An empty list, or one whose
    ''' values are all 0 or below, gives 1. Example: values 0, 1, 2 give 3. On error it returns 0.
    ''' </summary>
    Private Function GetReihenFolgeNew() As Integer
        Try
            Dim intActualMaxValue As Integer = 0
            For Each objKategorie As ArchivKategorie In _Kategorien
                If objKategorie.Reihenfolge > intActualMaxValue Then
                    intActualMaxValue = objKategorie.Reihenfolge
                End If
            Next
            Return intActualMaxValue + 1
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Clears the chosen icon before the dialog opens, so cancelling the dialog leaves no new icon
    ''' while the preview still shows the earlier image. Multiselect is on, but only FileName, the
    ''' first file picked, is used.
    ''' </summary>
    Private Sub Event_radbtnIcon_Click(sender As Object, e As RoutedEventArgs) Handles radbtnIcon.Click
        Try
            _strIconFileName = String.Empty
            Dim openFileDlg As New Microsoft.Win32.OpenFileDialog()
            openFileDlg.Multiselect = True
            openFileDlg.Title = "Auswahl Icons..."
            openFileDlg.Filter = "Bilddateien (*.ico)|*.ico"
            Dim blnResult = openFileDlg.ShowDialog()
            ' ShowDialog returns a nullable Boolean, and the comparison is only true for an
            ' explicit True.
            If blnResult = True Then
                Dim strFileNameIcon = openFileDlg.FileName
                _strIconFileName = strFileNameIcon
                ' The preview is loaded from the picked file's absolute path. An unreadable file
                ' throws, and the catch below shows the error.
                Me.imgIcon.Source = New BitmapImage(New Uri(_strIconFileName, UriKind.Absolute))
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
