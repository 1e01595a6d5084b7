' Collects files under a folder tree and counts those that fit an archive category, plus two
' smaller file-listing helpers and a Windows Search query runner. StartScan resets the shared
' lists, then GetFiles, ProcessDirectory and ProcessFile walk the tree depth-first and fill them.
' StartScan then filters that list by the BereichDetail extension tables in GlobalSettings and an
' optional folder-name segment. Because the lists are Shared, the recursive helpers depend on
' StartScan having created them first, and two scans running at once would overwrite each other's
' results. WindowsSearch.GetResults opens an OLE DB connection to the Windows Search provider and
' hands back a reader that owns that connection.
Imports System.Data.OleDb
Imports System.IO
Imports System.Windows
Imports Common.VB.Classes

Public Class ScanDirectories
    ''' <summary>
    ''' _DirList gathers every subdirectory visited and _FileListInfos every file found; both are
    ''' Shared and are replaced with new lists at the start of each StartScan.
    ''' </summary>
    Shared _DirList As List(Of String)
    Shared _FileListInfos As List(Of FileInfo)

    ''' <summary>
    ''' Returns the number of matching files, or 0 on any error. When pFileInfos is given, matches
    ''' are appended to it without clearing it first, so reusing a list across calls accumulates
    ''' entries.
    ''' </summary>
    Public Shared Function StartScan(pstrPath As String, pintBereich As Integer, Optional ByRef pFileInfos As List(Of FileInfo) = Nothing, Optional pstrCheckPath As String = Nothing) As Integer

        ' Static keeps this flag for the life of the process, so the error dialog appears at most
        ' once; every later failure just returns 0 silently.
        Static bolError As Boolean = False

        Try

            Dim varPath As String = pstrPath
            Dim intCount As Integer = 0

            Dim di As DirectoryInfo = New DirectoryInfo(varPath)
            _DirList = New List(Of String)
            _FileListInfos = New List(Of FileInfo)
            ' A path that is neither an existing file nor an existing directory adds nothing, so
            ' the loop below runs zero times and the result is 0.
            ScanDirectories.GetFiles(varPath)

            For Each fi In _FileListInfos
                Dim bolExtensionFound As Boolean = False
                ' A code with no Case leaves bolExtensionFound False, so every file is rejected;
                ' for example pintBereich = 7 returns 0.
                Select Case pintBereich
                    Case GlobalSettings.BereichDetail.Alle
                        bolExtensionFound = True
                    Case GlobalSettings.BereichDetail.Notizen
                        ' FileInfo.Extension includes the dot, so "photo.jpeg" gives ".JPEG",
                        ' which is found in ExtensionsBilder; a file with no extension gives an
                        ' empty string and matches no list.
                        If Array.IndexOf(GlobalSettings.ExtensionsNotizen, fi.Extension.ToUpper) >= 0 Then
                            bolExtensionFound = True
                        End If
                    Case GlobalSettings.BereichDetail.Bilder
                        If Array.IndexOf(GlobalSettings.ExtensionsBilder, fi.Extension.ToUpper) >= 0 Then
                            bolExtensionFound = True
                        End If
                    Case GlobalSettings.BereichDetail.CAD
                        If Array.IndexOf(GlobalSettings.ExtensionsCAD, fi.Extension.ToUpper) >= 0 Then
                            bolExtensionFound = True
                        End If
                    Case GlobalSettings.BereichDetail.DokuApp
                        If Array.IndexOf(GlobalSettings.ExtensionsDokuApp, fi.Extension.ToUpper) >= 0 Then
                            bolExtensionFound = True
                        End If
                    Case GlobalSettings.BereichDetail.Bautagebücher
                        If Array.IndexOf(GlobalSettings.ExtensionsBautagebücher, fi.Extension.ToUpper) >= 0 Then
                            bolExtensionFound = True
                        End If
                    Case GlobalSettings.BereichDetail.Mails
                        If Array.IndexOf(GlobalSettings.ExtensionsMails, fi.Extension.ToUpper) >= 0 Then
                            bolExtensionFound = True
                        End If
                    Case GlobalSettings.BereichDetail.Briefe
                        If Array.IndexOf(GlobalSettings.ExtensionsBriefe, fi.Extension.ToUpper) >= 0 Then
                            bolExtensionFound = True
                        End If
                    Case GlobalSettings.BereichDetail.SprachNotizen
                        If Array.IndexOf(GlobalSettings.ExtensionsSprachnotizen, fi.Extension.ToUpper) >= 0 Then
                            bolExtensionFound = True
                        End If
                    Case GlobalSettings.BereichDetail.Bautagebücher
                        If Array.IndexOf(GlobalSettings.ExtensionsBautagebücher, fi.Extension.ToUpper) >= 0 Then
                            bolExtensionFound = True
                        End If
                    Case GlobalSettings.BereichDetail.KategorienDokument
                        bolExtensionFound = True
                End Select
                If bolExtensionFound = True Then
                    Dim bolPathFound As Boolean = True
                    If Not IsNothing(pstrCheckPath) Then
                        ' The segment must appear between backslashes, case-insensitively: with
                        ' pstrCheckPath "Bilder", "C:\A\bilder\x.jpg" passes, but
                        ' "C:\A\Bilder2\x.jpg" and a file named "C:\A\Bilder.jpg" do not.
                        If fi.FullName.ToUpper.Contains("\" + pstrCheckPath.ToUpper + "\") = False Then
                            bolPathFound = False
                        End If
                    End If
                    If bolPathFound = True Then
                        intCount += 1
                        If Not IsNothing(pFileInfos) Then
                            pFileInfos.Add(fi)
                        End If
                    End If

                End If
            Next fi
            Return intCount

        Catch ex As Exception
            ' Any exception, such as an unreadable subdirectory during the walk, abandons the
            ' whole scan rather than skipping that folder.
            If Not bolError Then
                bolError = True
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End If
            Return 0
        End Try

    End Function


    ''' <summary>
    ''' Accepts either a single file path or a directory root; the shared lists must already exist,
    ''' which StartScan guarantees.
    ''' </summary>
    Public Shared Sub GetFiles(path As String)

        If System.IO.File.Exists(path) Then
            ' This path is a file
            ProcessFile(path)
        Else
            If System.IO.Directory.Exists(path) Then
                ' This path is a directory
                ProcessDirectory(path)
            End If
        End If

    End Sub

    ' Process all files in the directory passed in, recurse on any directories  that are found, and process the files they contain.

    Public Shared Sub ProcessDirectory(targetDirectory As String)
        ' Process the list of files found in the directory.
        Dim fileEntries As String() = Directory.GetFiles(targetDirectory)
        Dim fileName As String
        ' Files in the current folder are added before any subfolder is entered, so _FileListInfos
        ' is in depth-first, pre-order sequence.
        For Each fileName In fileEntries
            ProcessFile(fileName)
        Next

        ' Recurse into subdirectories of this directory.
        Dim subdirectoryEntries As String() = Directory.GetDirectories(targetDirectory)
        Dim subdirectory As String
        For Each subdirectory In subdirectoryEntries
            ' The subdirectory is recorded before recursing, so _DirList also comes out in
            ' pre-order.
            _DirList.Add(subdirectory)
            ProcessDirectory(subdirectory)
        Next subdirectory
    End Sub

    Public Shared Sub ProcessFile(path As String)
        ' Wraps the path in a FileInfo so StartScan can later read Extension and FullName without
        ' rebuilding paths.
        Dim fi = New FileInfo(path)
        _FileListInfos.Add(fi)
    End Sub

    ''' <summary>
    ''' Finds every directory at any depth under AppSettings.DocumentsPath whose name matches the
    ''' given pattern and sums only the files directly inside each one. For example, two matching
    ''' folders holding 3 and 0 files give 3. It returns -1 on any error, so callers can tell a
    ''' failure from an empty result.
    ''' </summary>
    Public Shared Function GetAnzahlDateienDokumentenOrdner(pstrKategorieBezeichnung As String) As Integer

        Try

            Dim intResult As Integer = 0

            For Each dir As String In My.Computer.FileSystem.GetDirectories(AppSettings.DocumentsPath, FileIO.SearchOption.SearchAllSubDirectories, {pstrKategorieBezeichnung})
                Dim di As IO.DirectoryInfo = New IO.DirectoryInfo(dir)
                Dim fileEntries As String() = Directory.GetFiles(dir)
                If fileEntries.Length > 0 Then
                    intResult += fileEntries.Length
                End If
            Next

            Return intResult

        Catch ex As Exception
            Return -1
        End Try

    End Function
    '*********************************************************************
    ' NAME:         Get_Files()
    ' 
    ' PARAMETERS:   directory - string
    '               recursive - SearchOption
    '               ext - string (file extension)
    '               with_word_in_filename - string
    '
    ' RETURNS:      list(of FileInfo)  - return files collection
    '
    ' PURPOSE:      Get file list with properties
    '               
    '*********************************************************************
    Public Shared Function Get_Files(
                  directory As String,
                  recursive As SearchOption,
                  ext As String,
                  with_word_in_filename As String) As List(Of FileInfo)

        ' An ext of "*.pdf" or ".pdf" both become the pattern "*.pdf". The word test runs on the
        ' whole lowercased path, so a match in a folder name also counts, and an empty word keeps
        ' every file.
        Dim file_paths As IEnumerable(Of String) = IO.Directory.GetFiles(directory, "*" + (If(ext.StartsWith("*"), ext.Substring(1), ext)), recursive).Where(Function(o As String) o.ToLower().Contains(with_word_in_filename.ToLower()))
        Dim file_infos As List(Of FileInfo) = file_paths.Select(Function(p As String) New FileInfo(p)).ToList()

        Return file_infos

    End Function


End Class


Public Class WindowsSearch

    Public Shared Sub GetServices()

        Dim services() As System.ServiceProcess.ServiceController
        services = System.ServiceProcess.ServiceController.GetServices()
        Dim scService As ServiceProcess.ServiceController

        For Each scService In services
            If scService.ServiceName.ToUpper.Contains("WSEARCH") Then
                Dim serv As ServiceProcess.ServiceController = scService
                If serv.Status = ServiceProcess.ServiceControllerStatus.Running Then
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' Reads the connection string from the app config, writes the default Search.CollatorDSO
    ''' provider string if the setting is empty, and reads it back. The query text is sent to the
    ''' provider unchanged. The caller must check for Nothing and must close the returned reader to
    ''' release the connection.
    ''' </summary>
    Public Shared Function GetResults(pstrQuery As String) As OleDbDataReader

        Dim objReader As OleDbDataReader
        Dim ds As OleDbConnection = Nothing
        ' our standard search string
        Dim strConnectionString As String = AppConfigHelper.GetAppSetting("WDSConnectionString", "")

        Try
            If String.IsNullOrEmpty(strConnectionString) Then
                AppConfigHelper.SetAppSetting("WDSConnectionString", "Provider=Search.CollatorDSO; Extended Properties='Application=Windows'", "")
                strConnectionString = AppConfigHelper.GetAppSetting("WDSConnectionString", "")
            End If
            If String.IsNullOrEmpty(strConnectionString) Then
                MessageBox.Show("Fehlender Eintrag in 'WDSConnectionString' in 'WinArchiv.exe.config'." & vbNewLine &
                                "z.B.: <add key=WDSConnectionString value=" & "Provider=Search.CollatorDSO; Extended Properties='Application=Windows';" & "/>", "unvollständige Konfiguration...", MessageBoxButton.OK, MessageBoxImage.Information)
                Return Nothing
            End If
            ds = New OleDbConnection(strConnectionString)
            ds.Open()
            Dim Cmd1 As New OleDbCommand(pstrQuery, ds)

            ' CloseConnection ties the connection's lifetime to the reader, which is why the
            ' connection is not closed on the success path.
            objReader = Cmd1.ExecuteReader(System.Data.CommandBehavior.CloseConnection)
            Return objReader

        Catch ex As Exception
            ' On failure no reader owns the connection, so it is closed here before returning
            ' Nothing.
            If ds IsNot Nothing Then
                ds.Close()
            End If
            Return Nothing
        End Try

    End Function

End Class


''' <summary>
''' Holds one search hit as plain settable properties, with no validation or behaviour of its own.
''' </summary>
Public Class WindowsSearchResult

    Public Property Typ As String
    Public Property Name As String
    Public Property URL As String
    Public Property Length As Long
    Public Property CreationTime As Date
    Public Property LastAccessTime As Date

End Class
