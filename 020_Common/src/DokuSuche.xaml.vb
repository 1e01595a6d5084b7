' Searches documents through the Windows Search index and shows the hits in a grid, with a preview
' pane and shell opening on double-click. The radio buttons store a location choice in
' _SelectedOrt and a type choice in _SelectedArt. StartSuche reads both: it gets a folder scope
' from GetScopeFilter, builds an OLE DB query against SystemIndex, keeps only rows whose extension
' fits the type, and appends image-note rows from ProjektData before binding the list. The Loaded
' handler turns AppSettings.DocumentsPath into a UNC path through WMI. That UNC path then serves
' both as the search scope and as the source of the server name that makes the query run against
' that machine's index.
Imports System.IO
Imports System.Data.OleDb
Imports System.Management
Imports System.Windows
Imports System.Windows.Input

Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.Datenzugriff
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls.Charting
Imports WinArchivData
Imports System.Windows.Threading

Public Class DokuSuche


#Region "Declarations"
    Private _defBrush As Media.SolidColorBrush

    ''' <summary>
    ''' Prefix put in front of the scope in the SCOPE clause, and stripped from result URLs before
    ''' they are used as file paths.
    ''' </summary>
    Private Const _ReplaceFile As String = "file:"

    ''' <summary>
    ''' Location choices, stored as Integer in _SelectedOrt; Überall is handled like Festplatte in
    ''' GetScopeFilter.
    ''' </summary>
    Private Enum _SelectedOrte
        Kunde = 1
        VelveLor = 2
        Festplatte = 3
        Überall = 4
    End Enum

    ''' <summary>
    ''' Type choices, stored as Integer in _SelectedArt; in StartSuche, Journal filters on the
    ''' strCadExts list.
    ''' </summary>
    Private Enum _SelectedArten
        Alles = 1
        Texte = 2
        Bilder = 3
        Mail = 4
        CAD = 5
        Journal = 6
    End Enum

    ''' <summary>
    ''' Starts at 0, which matches no case, so GetScopeFilter keeps the plain base path until
    ''' CalledFromSysTray or a radio click sets a real value.
    ''' </summary>
    Private _SelectedOrt As Integer = 0
    ''' <summary>
    ''' While this is 0, none of the extension conditions in StartSuche hold, so no index row is
    ''' kept.
    ''' </summary>
    Private _SelectedArt As Integer = 0

    ''' <summary>
    ''' Filled on Loaded; empty when DocumentsPath does not exist or is not on a mapped network
    ''' drive, in which case the query runs on the local index and DocumentsPath itself is the
    ''' scope.
    ''' </summary>
    Private _UNCPath As String

    Private _CalledFromSysTray As Boolean

#End Region

#Region "Properties"

    ''' <summary>
    ''' Loaded overwrites this field, so a value set before the window loads is replaced.
    ''' </summary>
    Public Property UNCPath() As String
        Get
            Return _UNCPath
        End Get
        Set(ByVal value As String)
            _UNCPath = value
        End Set
    End Property

    ''' <summary>
    ''' Sets both the field and the checked state, because setting IsChecked from code does not
    ''' raise Click. The tray mode disables the customer option and starts on VelveLor.
    ''' </summary>
    Public WriteOnly Property CalledFromSysTray() As Boolean
        Set(ByVal value As Boolean)
            _CalledFromSysTray = value
            If _CalledFromSysTray Then
                radradKunde.IsEnabled = False
                _SelectedOrt = _SelectedOrte.VelveLor
                radradVelvelor.IsChecked = True
            Else
                radradKunde.IsEnabled = True
                _SelectedOrt = _SelectedOrte.Kunde
                radradKunde.IsChecked = True
            End If
            ' The type filter is reset to Alles in both modes.
            _SelectedArt = _SelectedArten.Alles
            radradAlles.IsChecked = True
        End Set
    End Property

#End Region

#Region "Event Handles"

    ''' <summary>
    ''' One handler for all location and type radio buttons; it maps by control Name string, so a
    ''' renamed button falls through the Select unchanged. The grid is emptied on every click so no
    ''' result from the previous filter stays visible.
    ''' </summary>
    Private Sub Event_radbtnWoSuchen_Click(sender As Object, e As RoutedEventArgs) Handles radradKunde.Click, radradVelvelor.Click, radradFestplatte.Click, radradAlles.Click, radradTexte.Click, radradBilder.Click, radradJournal.Click, radradMail.Click
        If TypeOf (sender) Is RadRadioButton Then
            Dim str As String = CType(sender, RadRadioButton).Name
            Select Case str
                Case "radradKunde"
                    _SelectedOrt = _SelectedOrte.Kunde
                Case "radradVelvelor"
                    _SelectedOrt = _SelectedOrte.VelveLor
                Case "radradFestplatte"
                    _SelectedOrt = _SelectedOrte.Festplatte
                Case "radradAlles"
                    _SelectedArt = _SelectedArten.Alles
                Case "radradTexte"
                    _SelectedArt = _SelectedArten.Texte
                Case "radradBilder"
                    _SelectedArt = _SelectedArten.Bilder
                Case "radradJournal"
                    _SelectedArt = _SelectedArten.Journal
                Case "radradMail"
                    _SelectedArt = _SelectedArten.Mail
            End Select
        End If

        ' clear Grid (old Search Result)
        With Me.radgrdDokumente
            'Kill Grid-Binding... 
            .ItemsSource = Nothing
            'Grid neu zeichnen
            .Focus()
        End With

    End Sub

    ''' <summary>
    ''' A mapped drive path becomes \\server\share form; a local drive path yields an empty string
    ''' from ConvertFilePathToUNC, which switches StartSuche to a local query.
    ''' </summary>
    Private Sub Event_DokuSuche_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            If Directory.Exists(AppSettings.DocumentsPath) Then
                _UNCPath = ConvertFilePathToUNC(AppSettings.DocumentsPath)
            Else
                _UNCPath = String.Empty
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the search box and returns focus so a new term can be typed at once.
    ''' </summary>
    Private Sub Event_btnSuchbegriffLöschen_Click(sender As Object, e As RoutedEventArgs) Handles btnSuchbegriffLöschen.Click
        With txtSuchbegriff
            .Clear()
            .Focus()
        End With
    End Sub

    ''' <summary>
    ''' Exceptions that StartSuche does not catch itself, for example from WindowsSearch.GetServices
    ''' or the array setup before its Try, surface here.
    ''' </summary>
    Private Sub Event_radbtnSuche_Click(sender As Object, e As RoutedEventArgs) Handles radbtnSuche.Click
        Try
            StartSuche()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Return in the search box starts the same search as the button.
    ''' </summary>
    Private Sub Event_txtSuchbegriff_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSuchbegriff.KeyDown
        If e.Key = Key.Return Then StartSuche()
    End Sub

    ''' <summary>
    ''' Validates the input, builds and runs the index query, filters rows by extension, and adds
    ''' database image notes. It then fills size and times from the file system and binds the list
    ''' to the grid. Each early exit after the wait cursor is set still passes through the Finally
    ''' block.
    ''' </summary>
    Private Sub StartSuche()

        WindowsSearch.GetServices()

        ' Uppercase with a leading dot, because each row's System.ItemType is uppercased before
        ' lookup; for example, ".docx" becomes ".DOCX" and matches.
        Dim strFileExts() As String = {".DOC", ".DOCX", ".DOCM", ".PDF", ".TXT", ".HTML", _
       ".RTF", ".PNG", ".JPG", ".JPEG", ".BMP", ".TIF", ".TIFF", ".MSG", ".ONE", ".ANT"}

        Dim strTexteExts() As String = {".DOC", ".DOCX", ".DOCM", ".PDF", ".TXT", ".HTML", ".RTF"}
        Dim strBilderExts() As String = {".PNG", ".JPG", ".JPEG", ".BMP", ".TIF", ".TIFF"}
        Dim strMailExts() As String = {".MSG"}
        Dim strCadExts() As String = {".ANT", ".ONE"}


        Try

            'Prüfung ob nach Kunde gesucht werden kann!!!
            'Prüfung min. 3 Zeichen für Suchbegriff!!!

            If txtSuchbegriff.Text.Trim.Length < 3 Then
                ' The trimmed length is checked, so " ab " is rejected and "abc" passes; this also
                ' guarantees at least one term for the CONTAINS loop.
                MessageBox.Show("Geben Sie einen Suchbegriff mit min. 3 Zeichen ein.", "Suchbegriff verfeinern...", MessageBoxButton.OK, MessageBoxImage.Information)
                txtSuchbegriff.Focus()
                Exit Sub
            End If

            ' The Kunde scope needs AppSettings.Kunde.KundenNr in GetScopeFilter, so the search is
            ' refused while no customer is selected.
            If (_SelectedOrt = _SelectedOrte.Kunde) And (IsNothing(AppSettings.Kunde)) Then
                'wenn der Suchkriterium "Kunden" und der User ist noch kein Kunde ausgewählt hat,
                'kann die Suche nicht starten....
                MessageBox.Show("Sie haben als Suchkriterium 'Kunde' ausgewählt aber keinen Kunden selektiert." & _
                                "Bitte wählen Sie in der Hauptmaske einen Kunden aus.", "ungültiges Suchkriterium...", _
                                MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' Shows the wait panel and forces it to render before the synchronous query blocks the
            ' UI thread.
            InfoPanel("Starte Suche nach Suchbegriff: " & txtSuchbegriff.Text & "...")

            Me.Cursor = Cursors.Wait

            'Declarations
            Dim lstOfFoundedFiles As New List(Of WindowsSearchResult)
            Dim StiSummaryText As String
            Dim cmdText As String

            'clear Grid (old Search Result)
            With Me.radgrdDokumente
                'Kill Grid-Binding... 
                .ItemsSource = Nothing
            End With

            'Get current select ScopeFilter by current selected Ort...
            StiSummaryText = GetScopeFilter()

            'build command text
            cmdText = "SELECT System.ItemType, System.ItemName, System.ItemUrl, System.ItemPathDisplay, System.OriginalFileName FROM "

            ' Adds the server name before SystemIndex only for a known UNC path and not for
            ' Festplatte. For example, _UNCPath "\\SRV01\DATA\DOCS" gives "FROM
            ' SRV01.SystemIndex". If no server name can be extracted, the search stops with a
            ' message.
            If Not (_UNCPath = String.Empty Or _SelectedOrt = _SelectedOrte.Festplatte) Then
                Dim bolOK As Boolean = False
                Dim servername As String = FilterServerNameFromUNCPath(bolOK)
                If bolOK Then
                    cmdText &= servername & "."
                Else
                    MessageBox.Show("Servername konnte nicht aus dem UNC-Pfad extrahiert werden.", "Servername aus UNC-Pfad...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
            End If
            cmdText &= "SystemIndex WHERE "

            'Prüfung auf leeren ScopeFilter...
            If Not String.IsNullOrEmpty(StiSummaryText) Then cmdText &= "SCOPE='" & _ReplaceFile & StiSummaryText.Replace("'", "''") & "' AND ("

            ' The term is split on spaces and each part becomes a CONTAINS clause with single
            ' quotes doubled, joined by AND. For example, "rechnung mai" gives
            ' CONTAINS('rechnung') AND CONTAINS('mai'). When a scope was added, these clauses sit
            ' inside the parenthesis it opened.
            Dim split As String() = txtSuchbegriff.Text.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            For Each term As String In split
                cmdText &= "CONTAINS('" & term.Replace("'", "''") & "') AND "
            Next
            ' Drops the trailing " AND " (five characters); the length check above ensures at
            ' least one term, so this suffix is always present.
            cmdText = cmdText.Substring(0, cmdText.Length - 5)

            'wenn nur 1 Suchbegriff angegeben wurde, so auch die Dateinamen ergänzend durchsuchen!!!
            If split.Length = 1 Then cmdText &= " OR CONTAINS(System.FileName, '" & split(0).Replace("'", "''") & "')"

            ' Closes the parenthesis only when the SCOPE clause opened one. For scope
            ' "\\SRV01\DATA\DOCS" and the single term "angebot", the WHERE part reads
            ' SCOPE='file:\\SRV01\DATA\DOCS' AND (CONTAINS('angebot') OR CONTAINS(System.FileName,
            ' 'angebot')). The file-name alternative therefore stays inside the scope.
            cmdText &= If(String.IsNullOrEmpty(StiSummaryText), "", ")") & " ORDER BY System.ItemName"

            ' The reader is disposed by Using; a Nothing result is skipped, leaving only database
            ' rows if any.
            Using myReader As OleDbDataReader = WindowsSearch.GetResults(cmdText)

            If Not IsNothing(myReader) Then
                If myReader.HasRows Then
                    Do While myReader.Read()
                        ' Column 0 is System.ItemType; a row is kept only if it appears in the
                        ' list for the current type. For example, ".JPG" is kept for Alles and
                        ' Bilder but dropped for Texte.
                        If (_SelectedArt = _SelectedArten.Alles AndAlso Not Array.IndexOf(strFileExts, myReader.GetString(0).ToUpper) < 0) Or _
                            (_SelectedArt = _SelectedArten.Texte AndAlso Not Array.IndexOf(strTexteExts, myReader.GetString(0).ToUpper) < 0) Or _
                            (_SelectedArt = _SelectedArten.Bilder AndAlso Not Array.IndexOf(strBilderExts, myReader.GetString(0).ToUpper) < 0) Or _
                            (_SelectedArt = _SelectedArten.Journal AndAlso Not Array.IndexOf(strCadExts, myReader.GetString(0).ToUpper) < 0) Or _
                            (_SelectedArt = _SelectedArten.Mail AndAlso Not Array.IndexOf(strMailExts, myReader.GetString(0).ToUpper) < 0) Then

                            ' Length starts at 0 and is filled later from FileInfo, but only when
                            ' the URL names an existing file.
                            lstOfFoundedFiles.Add(New WindowsSearchResult() With {.Typ = myReader.GetString(0),
                                                                                  .Name = myReader.GetString(1),
                                                                                  .URL = myReader.GetString(2),
                                                                                  .Length = 0})
                        End If
                    Loop
                End If
            End If
            End Using

            'Suche aus der VelveLor_Documents Tabelle nach den Bildern
            If (_SelectedArt = _SelectedArten.Bilder) Or (_SelectedArt = _SelectedArten.Alles) Then
                Dim strKundenNr As String
                ' The customer key is AdressArt followed by KundenNr; it stays empty when no
                ' customer or no number is set, which skips the customer lookup.
                strKundenNr = If(IsNothing(AppSettings.Kunde) OrElse String.IsNullOrEmpty(AppSettings.Kunde.KundenNr), String.Empty, AppSettings.Kunde.AdressArt & AppSettings.Kunde.KundenNr)

                If Not String.IsNullOrEmpty(strKundenNr) Then

                    Dim objDataset As DataSet
                    ' Each returned row contributes its Notizen text as Name and its Dateiname as
                    ' URL.
                    objDataset = ProjektData.GetDataBilderFromNotizen(strKundenNr, txtSuchbegriff.Text.Trim, "")

                    'Abrufen des Bildes aus der DB und speichern in temporär angelegtes Verzeichnis...

                    If objDataset.Tables(0).Rows.Count > 0 Then
                        For Each dr As DataRow In objDataset.Tables(0).Rows
                            ' A fixed Typ label marks these rows in the grid as database image
                            ' notes rather than index hits.
                            lstOfFoundedFiles.Add(New WindowsSearchResult() With {.Typ = "VelveLor (Projek_Bilder bzw. SKunde_Bilder)",
                                                                                  .Name = DataAccess.CStr(dr.Item("Notizen")),
                                                                                  .URL = DataAccess.CStr(dr.Item("Dateiname")),
                                                                                  .Length = 0})
                        Next dr
                    End If
                End If

                ' For VelveLor, image notes of all customers matching the term are added as well,
                ' with an empty customer key.
                If _SelectedOrt = _SelectedOrte.VelveLor Then

                    ' With VelveLor and a selected customer, both lookups run and their rows are
                    ' appended without removing duplicates.
                    Dim objDataset As DataSet
                    objDataset = ProjektData.GetDataBilderFromNotizen(String.Empty, txtSuchbegriff.Text.Trim, "")

                    'Abrufen des Bildes aus der DB und speichern in temporär angelegtes Verzeichnis...

                    If objDataset.Tables(0).Rows.Count > 0 Then
                        For Each dr As DataRow In objDataset.Tables(0).Rows
                            lstOfFoundedFiles.Add(New WindowsSearchResult() With {.Typ = "VelveLor (Projek_Bilder bzw. SKunde_Bilder)",
                                                                                  .Name = DataAccess.CStr(dr.Item("Notizen")),
                                                                                  .URL = DataAccess.CStr(dr.Item("Dateiname")),
                                                                                  .Length = 0})
                        Next dr
                    End If

                End If
            End If

            ' Even with no hits, the grid is rebound to the empty list and the path text is
            ' updated below.
            If lstOfFoundedFiles.Count = 0 Then
                MessageBox.Show("Für den Suchbegriff [" & txtSuchbegriff.Text & "] wurden keine Übereinstimmungen gefunden.", "Suche abgeschlossen...", MessageBoxButton.OK, MessageBoxImage.Information)
            Else
                ' Strips "file:" regardless of case and turns slashes into backslashes,
                ' uppercasing the whole URL on the way; for example, "file:C:/Docs/a.pdf" becomes
                ' "C:\DOCS\A.PDF".
                For Each wsr As WindowsSearchResult In lstOfFoundedFiles
                    'Filename gelegentlich "file:" enthalten, dies wird hier abgeschnitten!!!
                    If wsr.URL.ToUpper.Contains(_ReplaceFile.ToUpper) Then wsr.URL = wsr.URL.ToUpper.Replace(_ReplaceFile.ToUpper, "").Replace("/", "\")
                    'last verified DateTime und Größe wieder herstellen durch File-Zugriff
                    Dim strFileName As String = wsr.URL.ToUpper

                    'Zusätliche Dateiinformationen abrufen 
                    If IO.File.Exists(strFileName) Then
                        ' Integer division gives whole kilobytes, so 1500 bytes shows as 1. Rows
                        ' whose URL is not an existing file keep Length 0 and default times.
                        Dim fi As New FileInfo(strFileName)
                        wsr.Length = fi.Length \ 1024
                        wsr.CreationTime = fi.CreationTime
                        wsr.LastAccessTime = fi.LastAccessTime
                    End If
                Next
            End If

            'clear Grid (old Search Result)
            With Me.radgrdDokumente
                ' Clears any selection so that no row from before the rebinding stays selected in
                ' the grid.
                .SelectedItem = Nothing
                'Re-Binding
                .ItemsSource = lstOfFoundedFiles
            End With

            'Suchverzeichnis-Info anzeigen
            If String.IsNullOrEmpty(StiSummaryText) Then
                ' An empty scope arises when GetScopeFilter finds no C:\ drive, has no base path,
                ' or fails.
                Me.txbSuchpfad.Text = "Suchpfad: gesamte Festplatte"
            Else
                Me.txbSuchpfad.Text = "Suchpfad: " & StiSummaryText
            End If
            If lstOfFoundedFiles.Count > 0 Then
                ' The count includes both index hits and database image notes.
                Me.txbSuchpfad.Text &= " (Ergebnis: " & lstOfFoundedFiles.Count.ToString & " Dokumente mit dem Suchkriterium: '" & txtSuchbegriff.Text & "' gefunden)"
            Else
                Me.txbSuchpfad.Text &= " (Ergebnis: kein Dokument mit dem Suchkriterium: '" & txtSuchbegriff.Text & "' gefunden)"
            End If

        Catch ex As Exception
            'Show the exception...
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Runs on every path out of the Try, so the wait panel is hidden and the cursor
            ' restored after errors and early exits too.
            InfoPanel(String.Empty, False)
            Me.Cursor = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Returns the folder used in the SCOPE clause. The base is _UNCPath, or DocumentsPath when
    ''' that is empty, and the location choice then refines or replaces it. Any exception yields an
    ''' empty string, which StartSuche treats as no scope.
    ''' </summary>
    Private Function GetScopeFilter() As String

        'Locals
        Dim returnString As String = String.Empty

        Try

            'Set start pathspec to the defined DocumentPath (specified in appconfig)
            If _UNCPath = String.Empty Then
                returnString = AppSettings.DocumentsPath
            Else
                returnString = _UNCPath
            End If

            Select Case _SelectedOrt
                ' For example, base "\\SRV01\DATA\DOCS" with KundenNr "4711" gives
                ' "\\SRV01\DATA\DOCS\Kunden\4711"; no second backslash is added when the base
                ' already ends with one.
                Case _SelectedOrte.Kunde
                    ' Continue searching in the customers directory below docpath.
                    returnString &= If(returnString.EndsWith("\"), "", "\") & "Kunden\" & AppSettings.Kunde.KundenNr

                Case _SelectedOrte.VelveLor
                    ' Scope of returnString is accurate.  No need to change it.

                Case _SelectedOrte.Festplatte, _SelectedOrte.Überall
                    'für die Suche auf der gesamten Festplatte (C:\) muss zunächst das Laufwerk ermittelt werden
                    'das das C-Laufwerk ist, um dort die Recherche zu starten...
                    returnString = ""
                    '... auf vorhandene logische Laufwerke prüfen!!! ...
                    Dim drives() As System.IO.DriveInfo = DriveInfo.GetDrives()
                    ' Only a root of exactly "C:\" is accepted; without it the result stays empty
                    ' and StartSuche runs an unscoped query.
                    If drives.Length > 0 Then

                        For Each dive As DriveInfo In drives
                            If dive.RootDirectory.FullName.ToUpper = "C:\" Then
                                returnString = dive.RootDirectory.FullName
                                Exit For
                            End If
                        Next
                        'C:\ ist kein Laufwerk des Systems!!!
                        'Prüfung der Variabeln wird in nachfolgender Methode durchgeführt...

                    End If

            End Select

            Return returnString


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Opens the selected row's file with its associated application. The working directory is the
    ''' file's folder and the file name is given without a path, which shell execution resolves
    ''' against that folder. Rows whose URL is not an existing file do nothing.
    ''' </summary>
    Private Sub Event_radgrdDokumente_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles radgrdDokumente.MouseDoubleClick
        Try

            'retrieve the item behind the grid item which was clicked 
            Dim row As WindowsSearchResult = TryCast(radgrdDokumente.SelectedItem, WindowsSearchResult)

            If Not IsNothing(row) Then
                'get involved Path and invoke start of the application which is associated with the File-Ext...
                Dim fileName = row.URL
                If File.Exists(fileName) Then
                    Dim fiFile As New FileInfo(fileName)
                    'invoke doc. 
                    Dim myProcess As New Process()

                    With myProcess
                        With .StartInfo
                            .WorkingDirectory = fiFile.DirectoryName
                            .FileName = fiFile.Name
                            .UseShellExecute = True
                        End With
                        .Start()
                    End With
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Closes the search window.
    ''' </summary>
    Private Sub Event_radbtnExit_Click(sender As Object, e As RoutedEventArgs) Handles radbtnExit.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Passes the selected file to the preview control, or an empty string when nothing is selected
    ''' or the file does not exist, which clears the preview.
    ''' </summary>
    Private Sub radgrdDokumente_SelectionChanged(sender As Object, e As SelectionChangeEventArgs) Handles radgrdDokumente.SelectionChanged
        Try

            Dim strFileName As String = ""

            If Not IsNothing(radgrdDokumente.SelectedItem) Then
                'liest das WindowsSearchResult aus der Datagrid aus...
                strFileName = CType(radgrdDokumente.SelectedItem, WindowsSearchResult).URL
            End If

            If Not File.Exists(strFileName) Then strFileName = ""

            'Vorschau einblenden - sofern möglich
            With Me.ucDocuViewer
                .Document = strFileName
            End With

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    Private Sub Event_txtSuchbegriff_TextChanged(sender As Object, e As System.Windows.Controls.TextChangedEventArgs) Handles txtSuchbegriff.TextChanged
        Try
            ResetErgebnis()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub ResetErgebnis()

    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Takes the host part of _UNCPath; for example, "\\SRV01\DATA" returns "SRV01" and sets the
    ''' flag to True. Paths that are not UNC, and those with no backslash after a non-empty host,
    ''' return empty. The flag is only ever set to True, so the caller must pass it in as False.
    ''' </summary>
    Private Function FilterServerNameFromUNCPath(ByRef pbolCanFilter As Boolean) As String
        'locals
        Dim tmpString As String
        tmpString = _UNCPath

        Try
            If tmpString.StartsWith("\\") Then
                tmpString = tmpString.Substring(2)
                If tmpString.IndexOf("\") > 0 Then
                    tmpString = tmpString.Substring(0, tmpString.IndexOf("\"))
                    pbolCanFilter = True
                    Return tmpString
                End If
            End If
            Return String.Empty

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Returns a UNC form of a path. UNC input is returned uppercased, and input of two characters
    ''' or fewer is returned as it is. Otherwise the drive letter is looked up among network drives,
    ''' with DriveType 4 in Win32_LogicalDisk. For example, "z:\docs" with Z: mapped to
    ''' "\\srv01\share" becomes "\\srv01\share\DOCS". Unmapped drives and errors return an empty
    ''' string.
    ''' </summary>
    Public Shared Function ConvertFilePathToUNC(strPath As String) As String
        Try
            strPath = strPath.ToUpper()
            If (strPath.Length > 2) Then
                If (strPath.Substring(0, 2) = "\\") Then
                    Return strPath
                End If
            Else
                Return strPath
            End If

            Dim driveMap As New Hashtable()
            Dim query As New WqlObjectQuery("select DriveType,DeviceID,ProviderName from Win32_LogicalDisk where DriveType=4")
            Dim scope As New ManagementScope("\\.\root\CIMV2")
            ' The WMI connection to the local CIMV2 namespace impersonates the caller and enables
            ' privileges for the query.
            scope.Options.Impersonation = ImpersonationLevel.Impersonate
            scope.Options.EnablePrivileges = True
            Dim searcher As New ManagementObjectSearcher(scope, query)
            For Each obj As ManagementObject In searcher.Get()
                ' Maps the drive ID, such as "Z:", to its provider path; drives without a
                ' ProviderName are left out.
                If obj("ProviderName") IsNot Nothing Then driveMap.Add(obj("DeviceID").ToString().ToUpper(), obj("ProviderName").ToString())
            Next

            Dim root As String = strPath.Substring(0, 2)
            If (driveMap.Contains(root)) Then
                Return strPath.Replace(root, driveMap(root).ToString())
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Shows or hides the wait border and sets its text. It then synchronously invokes
    ''' RefreshInfoText at Background priority, so queued work of higher priority, such as
    ''' rendering, runs first and the text appears before long work on the UI thread.
    ''' CrossAppDomainDelegate serves only as a parameterless delegate type.
    ''' </summary>
    Public Sub InfoPanel(ByVal pstrInfoText As String, Optional ByVal pbolActivate As Boolean = True)
        With Me.borWait
            .Visibility = If(pbolActivate, Visibility.Visible, Visibility.Collapsed)
            txbInfoText.Text = pstrInfoText
            .Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText), DispatcherPriority.Background, Nothing)
        End With
    End Sub

    ''' <summary>
    ''' Forces a layout pass of the wait border; called through the dispatcher from InfoPanel.
    ''' </summary>
    Public Sub RefreshInfoText()
        Me.borWait.UpdateLayout()
    End Sub


#End Region

End Class
