Imports System.IO
Imports System.Security.Permissions
Imports Microsoft.VisualBasic.FileIO


Namespace Classes


''' <summary>
''' Klasse zum Ausführen von Datei-Funktionen.
''' </summary>
Public Class FileHelper

    ''' <summary>
    ''' Schreibt Zeilen in eine Textdatei ans Ende.
    ''' </summary>
    ''' <param name="filePath">Pfad zu einer Datei mit Verzeichnis und Dateiname und Erweiterung.</param>
    ''' <param name="lines">Zu schreibende Zeilen.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function AppendAllLines(filePath As String, lines As List(Of String)) As Boolean

        Try
            ' Lines are joined with CRLF and each written line ends with a line break, so the next
            ' call starts on a new line. A line break is put in front when the existing file does
            ' not end with one. AppendAllText creates a missing file. A Nothing list
            ' ends in the catch and returns False.
            Dim text As String = String.Join("" & vbCrLf & "", lines.ToArray())
            If lines.Count > 0 Then
                text &= vbCrLf
                If System.IO.File.Exists(filePath) Then
                    Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        If fs.Length > 0 Then
                            fs.Seek(-1, SeekOrigin.End)
                            If fs.ReadByte() <> 10 Then
                                text = vbCrLf & text
                            End If
                        End If
                    End Using
                End If
            End If
            System.IO.File.AppendAllText(filePath, text)
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Kopiert einen Ordner inklusive Unterordner und Dateien.
    ''' </summary>
    ''' <param name="pstrSourceDirectoryPath">Quell-Verzeichnis.</param>
    ''' <param name="pstrDestDirectoryPath">Zielverzeichnis.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function CopyDirectory(pstrSourceDirectoryPath As String, pstrDestDirectoryPath As String, pblnOverwrite As Boolean) As Boolean

        Try
            If System.IO.Directory.Exists(pstrSourceDirectoryPath) = False Then
                Return False
            End If
            ' Without overwrite, an existing destination is refused before anything is copied.
            ' With overwrite, the Visual Basic CopyDirectory merges into the existing destination
            ' and replaces files of the same name.
            If pblnOverwrite = False Then
                If System.IO.Directory.Exists(pstrDestDirectoryPath) = True Then
                    Return False
                End If
            End If
            ' A failure part way through returns False. Files already copied stay in place.
            My.Computer.FileSystem.CopyDirectory(pstrSourceDirectoryPath, pstrDestDirectoryPath, pblnOverwrite)
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Kopiert eine Datei.
    ''' </summary>
    ''' <param name="pstrSourceFilePath">Quell-Dateipfad.</param>
    ''' <param name="pstrDestFilePath">Ziel-Dateipfad.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function CopyFile(pstrSourceFilePath As String, pstrDestFilePath As String, pblnOverwrite As Boolean) As Boolean

        Try
            If System.IO.File.Exists(pstrSourceFilePath) = False Then
                Return False
            End If
            ' Checked first, so an existing destination returns False without File.Copy being
            ' attempted.
            If pblnOverwrite = False Then
                If System.IO.File.Exists(pstrDestFilePath) = True Then
                    Return False
                End If
            End If
            System.IO.File.Copy(pstrSourceFilePath, pstrDestFilePath, pblnOverwrite)
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Erstellt einen Ordner, falls dieser noch nicht vorhanden ist.
    ''' </summary>
    ''' <param name="pstrDir">Ordnerpfad.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function CreateDirectory(pstrDir As String) As Boolean

        Try
            ' An existing folder counts as success. CreateDirectory also creates missing parent
            ' folders. A path occupied by a file ends in the catch.
            If System.IO.Directory.Exists(pstrDir) Then
                Return True
            End If
            System.IO.Directory.CreateDirectory(pstrDir)
            Return True

        Catch ex As Exception
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Löscht einen Ordner.
    ''' </summary>
    ''' <param name="pstrDir">Ordnerpfad.</param>
    ''' <param name="pbolRecursive">True, wenn Unterordner rekursiv gelöscht werden sollen.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function DeleteDirectory(pstrDir As String, pbolRecursive As Boolean) As Boolean

        Try
            ' Without pbolRecursive, a folder that still has entries returns False. A missing
            ' folder also returns False.
            System.IO.Directory.Delete(pstrDir, pbolRecursive)
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Löscht eine Datei.
    ''' </summary>
    ''' <param name="pstrFilePath">Dateipfad.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function DeleteFile(pstrFilePath As String) As Boolean

        Try
            ' File.Delete does not throw for a missing file, so a path that never existed also
            ' returns True.
            System.IO.File.Delete(pstrFilePath)
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <param name="dir">Pfad zum zu durchsuchenden Verzeichnis.</param>
    ''' <param name="fileSearchPattern">Suchbegriff (*.* oder *.txt oder x*y.abc).</param>
    ''' <returns>True oder False.</returns>
    Public Shared Function DeleteObsoleteFilesInDir(dir As String, maxFileAge As TimeSpan, fileSearchPattern As String, ByRef prefstrErrMsg As String) As Boolean
        ' Stays False until every step succeeds. prefstrErrMsg is cleared so that an earlier
        ' message never carries over into this call.
        Dim bolOut As Boolean = False
        prefstrErrMsg = ""

        Try
            'Folder check:
            If Directory.Exists(dir) = False Then
                prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" & vbCrLf & "" & dir
                Return bolOut
            End If

            'File check:
            Dim files As IEnumerable(Of String) = Directory.EnumerateFiles(dir, fileSearchPattern)

            'Get older and older files:
            Dim dtFileAge As DateTime = DateTime.Now - maxFileAge

            'Delete them:
            Dim strFileNotDeleted As String = ""
            ' Only the top level of dir is searched. A file counts as old when its last access
            ' time is before now minus maxFileAge. With 30 days, a file last accessed 31 days ago
            ' is deleted and one from 29 days ago is kept.
            For Each f In files
                If File.GetLastAccessTime(f) < dtFileAge Then
                    ' The read-only flag is cleared first, because File.Delete fails on read-only
                    ' files.
                    SetFileAttributeReadOnly(f, False)
                    If DeleteFile(f) = False Then
                        ' Failed paths are collected with "|" as separator. They are turned into
                        ' one path per line below, so "a|b|" becomes two lines.
                        strFileNotDeleted &= f & "|"
                    End If
                End If
            Next

            'Fehlermeldung:
            strFileNotDeleted = strFileNotDeleted.TrimEnd().TrimEnd("|").Replace("|", "" & vbCrLf & "")
            ' A single undeletable file makes the whole call return False, even though the other
            ' old files were deleted.
            If String.IsNullOrEmpty(strFileNotDeleted) = False Then
                prefstrErrMsg = "Folgende Dateien konnten nicht gelöscht werden:" & vbCrLf & "" & strFileNotDeleted
                Return bolOut
            End If

            'Ok:
            prefstrErrMsg = ""
            bolOut = True


        Catch ex As Exception
            ' An exception during enumeration ends the loop. Files deleted up to that point stay
            ' deleted.
            prefstrErrMsg = ex.Message
            Return bolOut

        End Try

        Return bolOut
    End Function


    ''' <summary>
    ''' Löscht Verzeichnisse, falls sie das angegebene Suchmuster enthalten und vor länger als einer festgelegten Zeitspanne verändert wurden.
    ''' </summary>
    ''' <param name="dir">Pfad zum zu durchsuchenden Verzeichnis.</param>
    ''' <param name="maxFolderAge">Zeitspanne.</param>
    ''' <param name="folderSearchPattern">Suchbegriff (Ordner-*.* oder Ordner-*.txt oder Ordner-x*y.abc).</param>
    ''' <param name="prefstrErrMsg">Fehlermeldung.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function DeleteObsoleteFoldersInDir(dir As String, maxFolderAge As TimeSpan, folderSearchPattern As String, ByRef prefstrErrMsg As String) As Boolean
        Dim bolOut As Boolean = False
        prefstrErrMsg = ""

        Try
            'Folder check:
            If Directory.Exists(dir) = False Then
                prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" & vbCrLf & "" & dir
                Return bolOut
            End If

            'Folder check:
            Dim dirs As IEnumerable(Of String) = Directory.EnumerateDirectories(dir, folderSearchPattern)

            'Get older and older folders:
            Dim dtSubFolderAge As DateTime = DateTime.Now - maxFolderAge

            'Delete them:
            Dim strSubFolderNotDeleted As String = ""
            For Each sf In dirs
                ' Unlike the file variant, age is taken from the folder's last write time.
                If Directory.GetLastWriteTime(sf) < dtSubFolderAge Then
                    SetFileAttributeReadOnly(sf, False)

                    'Remove the read-only attribute of the files in the sub-folder:
                    Dim files As IEnumerable(Of String) = Directory.EnumerateFiles(sf)
                    ' Only files directly in sf lose their read-only flag. Files in deeper
                    ' subfolders keep it.
                    For Each f In files
                        SetFileAttributeReadOnly(f, False)
                    Next

                    'Delete the sub-folder:
                    If DeleteDirectory(sf, True) = False Then
                        ' A folder that cannot be fully deleted is reported here. Directory.Delete
                        ' may already have removed part of its content before failing.
                        strSubFolderNotDeleted &= sf & "|"
                    End If
                End If
            Next

            'Error message:
            strSubFolderNotDeleted = strSubFolderNotDeleted.TrimEnd().TrimEnd("|").Replace("|", "" & vbCrLf & "")
            If String.IsNullOrEmpty(strSubFolderNotDeleted) = False Then
                prefstrErrMsg = "Folgende Verzeichnisse konnten nicht gelöscht werden:" & vbCrLf & "" & strSubFolderNotDeleted
                Return bolOut
            End If

            'Everything has worked great:
            prefstrErrMsg = ""
            bolOut = True

        Catch ex As Exception
            ' Unlike the file variant, the catch falls through to the final return, giving the
            ' same False result.
            prefstrErrMsg = ex.Message

        End Try

        Return bolOut
    End Function

    ''' <summary>
    ''' Liefert die gesamte Ordner- und Dateianzahl sowie die gesamte Größe der Dateien eines Verzeichnisses zurück.
    ''' </summary>
    ''' <param name="pDir">Verzeichnis.</param>
    ''' <param name="pbolSubFolder">Unterverzeichnisse durchsuchen?</param>
    ''' <param name="plngTotalFileSize">Größe der Dateien.</param>
    ''' <param name="plngTotalError">Anzahl Dateien und Verzeichnisse, die nicht gelesen werden konnten.</param>
    ''' <param name="plngTotalFiles">Anzahl der Dateien.</param>
    ''' <param name="plngTotalDirs">Anzahl der Verzeichnisse.</param>
    Public Shared Sub GetFileAndDirectorySizeOfFolder(
      ByVal pDir As System.IO.DirectoryInfo,
      ByVal pbolSubFolder As Boolean,
      ByRef plngTotalFileSize As Long,
      ByRef plngTotalError As Long,
      ByRef plngTotalFiles As Long,
      ByRef plngTotalDirs As Long)

        ' The counters are added to and never reset, so the caller starts them at zero. The
        ' recursion relies on this to sum over all levels. Sizes are in bytes.
        Try

            ' total file ----------------------------------------------------
            ' es wird die gesamte größe der dateien im aktuellen verzeichnis ermittelt
            For Each oFileInfo As System.IO.FileInfo In pDir.GetFiles
                Try
                    ' The file is counted before its length is read. A file whose length fails
                    ' therefore appears in both the file count and the error count.
                    plngTotalFiles += 1
                    plngTotalFileSize += oFileInfo.Length
                Catch ex As Exception
                    plngTotalError += 1
                End Try
            Next

            ' total dir -----------------------------------------------------
            If pbolSubFolder Then
                'it will get all sub-directories are get and its file size from it is scaned

                For Each oDirInfo As System.IO.DirectoryInfo In pDir.GetDirectories
                    ' A subfolder is counted before it is scanned. If its listing fails, the
                    ' nested call adds one error and the subfolder contributes no files.
                    plngTotalDirs += 1
                    GetFileAndDirectorySizeOfFolder(oDirInfo, pbolSubFolder, plngTotalFileSize, plngTotalError, plngTotalFiles, plngTotalDirs)
                Next

            End If

        Catch ex As Exception
            ' A failed listing of this folder counts as one error, and its subfolders are skipped.
            plngTotalError += 1
        End Try

    End Sub

    ''' <summary>
    ''' Liefert die Version einer DLL-Datei zurück.
    ''' </summary>
    ''' <param name="pstrFilePath">Dateipfad.</param>
    ''' <returns>Version.</returns>
    Public Shared Function GetFileVersion(pstrFilePath As String) As String
        Dim strOut As String = ""

        Try
            If System.IO.File.Exists(pstrFilePath) = False Then
                Return strOut
            End If
            Dim fileVersion As System.Diagnostics.FileVersionInfo
            fileVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(pstrFilePath)
            strOut = "." & fileVersion.FilePrivatePart.ToString
            strOut = "." & fileVersion.FileBuildPart.ToString() & strOut
            strOut = "." & fileVersion.FileMinorPart.ToString() & strOut
            strOut = fileVersion.FileMajorPart.ToString() & strOut

        Catch ex As Exception

        End Try

        Return strOut
    End Function

    ''' <summary>
    ''' Benennt eine Datei um.
    ''' </summary>
    ''' <param name="sourceFilePath">Quell-Dateipfad.</param>
    ''' <param name="destFilePath">Ziel-Dateipfad.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function MoveFile(sourceFilePath As String, destFilePath As String) As Boolean

        Try
            If System.IO.File.Exists(sourceFilePath) = False Then
                Return False
            End If
            ' File.Move throws when the destination exists, so that case returns False. There is
            ' no overwrite option here.
            System.IO.File.Move(sourceFilePath, destFilePath)
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Liest alle Zeilen einer Textdatei aus.
    ''' </summary>
    ''' <param name="filePath">Pfad zu einer Datei mit Verzeichnis und Dateiname und Erweiterung.</param>
    ''' <param name="outLines">Ausgelesene Zeilen.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function ReadAllLines(filePath As String, ByRef outLines As List(Of String)) As Boolean
        ' outLines is always a new list, empty on any failure, and never Nothing.
        outLines = New List(Of String)

        Try
            If System.IO.File.Exists(filePath) = False Then
                Return False
            End If
            outLines = System.IO.File.ReadAllLines(filePath).ToList()
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Liest alle Zeilen einer Textdatei aus.
    ''' </summary>
    ''' <param name="pstrFilePath">Pfad zu einer Datei mit Verzeichnis und Dateiname und Erweiterung.</param>
    ''' <param name="pstrOutText">Ausgelesener Text.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function ReadAllText(pstrFilePath As String, ByRef pstrOutText As String) As Boolean
        ' Empty text on any failure. The text alone cannot tell an empty file from an error; only
        ' the return value can.
        pstrOutText = ""

        Try
            If System.IO.File.Exists(pstrFilePath) = False Then
                Return False
            End If
            pstrOutText = System.IO.File.ReadAllText(pstrFilePath)
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function


    ''' <summary>
    ''' Entfernt ein Datei-Attribut.
    ''' </summary>
    ''' <param name="pstrFilePath">Dateipfad.</param>
    ''' <param name="pFileAttributes">Datei-Attribut.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function RemoveFileAttributes(pstrFilePath As String, pFileAttributes As FileAttributes) As Boolean

        Try
            If System.IO.File.Exists(pstrFilePath) = False Then
                Return False
            End If

            ' File.Exists is false for folders, so a folder path always returns False here.
            Dim FileAttributes As System.IO.FileAttributes = System.IO.File.GetAttributes(pstrFilePath)
            ' Nothing is written when none of the requested bits are set. Otherwise all requested
            ' bits are cleared; for example, ReadOnly plus Archive minus ReadOnly leaves Archive.
            If (FileAttributes And pFileAttributes) = 0 Then
                Return True
            End If

            System.IO.File.SetAttributes(pstrFilePath, (FileAttributes And (Not pFileAttributes)))
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Setzt das Attribut Versteckt für eine Datei.
    ''' </summary>
    ''' <param name="pstrFilePath">Dateipfad.</param>
    ''' <param name="pbolHidden">True, wenn versteckt.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function SetFileAttributeHidden(pstrFilePath As String, pbolHidden As Boolean) As Boolean

        If pbolHidden = True Then
            Return SetFileAttributes(pstrFilePath, FileAttributes.Hidden)
        Else
            Return RemoveFileAttributes(pstrFilePath, FileAttributes.Hidden)
        End If
    End Function

    ''' <summary>
    ''' Setzt das Attribut Schreibgeschützt für eine Datei.
    ''' </summary>
    ''' <param name="pstrFilePath">Dateipfad.</param>
    ''' <param name="pbolReadOnly">True, wenn schreibgeschützt.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function SetFileAttributeReadOnly(pstrFilePath As String, pbolReadOnly As Boolean) As Boolean

        If pbolReadOnly = True Then
            Return SetFileAttributes(pstrFilePath, FileAttributes.ReadOnly)
        Else
            Return RemoveFileAttributes(pstrFilePath, FileAttributes.ReadOnly)
        End If
    End Function

    ''' <summary>
    ''' Setzt ein Datei-Attribut.
    ''' </summary>
    ''' <param name="pstrFilePath">Dateipfad.</param>
    ''' <param name="pFileAttributes">Datei-Attribut.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function SetFileAttributes(pstrFilePath As String, pFileAttributes As FileAttributes) As Boolean

        Try
            If System.IO.File.Exists(pstrFilePath) = False Then
                Return False
            End If

            Dim FileAttributes As System.IO.FileAttributes = System.IO.File.GetAttributes(pstrFilePath)
            ' The write is skipped only when all requested bits are already set. Otherwise they
            ' are added to the existing bits.
            If (FileAttributes And pFileAttributes) = pFileAttributes Then
                Return True
            End If

            System.IO.File.SetAttributes(pstrFilePath, (FileAttributes Or pFileAttributes))
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Setzt das Attribut Versteckt für alle Dateien eines Verzeichnisses.
    ''' </summary>
    ''' <param name="pstrPath">Verzeichnis.</param>
    ''' <param name="pbolHidden">True, wenn versteckt.</param>
    ''' <param name="plisNotSet">Liste von Dateien, für die das Attribut nicht festgelegt werden konnte.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function SetFileAttributesHiddenInDir(pstrPath As String, pbolHidden As Boolean, ByRef plisNotSet As List(Of String)) As Boolean
        plisNotSet = New List(Of String)

        Try
            Dim bolSuccess As Boolean = False
            ' Searches all subfolders. Per-file failures go into plisNotSet while the result stays
            ' True. False means the listing itself failed. Because GetFiles collects every path
            ' before the loop starts, no attribute has been changed in that case.
            For Each strFile As String In My.Computer.FileSystem.GetFiles(pstrPath, FileIO.SearchOption.SearchAllSubDirectories, "*.*")
                If pbolHidden = True Then
                    bolSuccess = SetFileAttributes(strFile, FileAttributes.Hidden)
                Else
                    bolSuccess = RemoveFileAttributes(strFile, FileAttributes.Hidden)
                End If
                If bolSuccess = False Then
                    plisNotSet.Add(strFile)
                End If
            Next

            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Setzt das Attribut Schreibgeschützt für alle Dateien eines Verzeichnisses.
    ''' </summary>
    ''' <param name="pstrPath">Verzeichnis.</param>
    ''' <param name="pbolReadOnly">True, wenn schreibgeschützt.</param>
    ''' <param name="plisNotSet">Liste von Dateien, für die das Attribut nicht festgelegt werden konnte.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function SetFileAttributesReadOnlyInDir(pstrPath As String, pbolReadOnly As Boolean, ByRef plisNotSet As List(Of String)) As Boolean
        plisNotSet = New List(Of String)

        Try
            Dim bolSuccess As Boolean = False
            ' Same rules as in SetFileAttributesHiddenInDir: per-file failures are listed, and
            ' False means only that the listing failed.
            For Each strFile As String In My.Computer.FileSystem.GetFiles(pstrPath, FileIO.SearchOption.SearchAllSubDirectories, "*.*")
                If pbolReadOnly = True Then
                    bolSuccess = SetFileAttributes(strFile, FileAttributes.ReadOnly)
                Else
                    bolSuccess = RemoveFileAttributes(strFile, FileAttributes.ReadOnly)
                End If
                If bolSuccess = False Then
                    plisNotSet.Add(strFile)
                End If
            Next

            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Schreibt einen Text in eine Datei.
    ''' </summary>
    ''' <param name="filePath">Pfad zu einer Datei mit Verzeichnis und Dateiname und Erweiterung.</param>
    ''' <param name="fileText">Zu schreibender Text.</param>
    ''' <returns>True, wenn erfolgreich.</returns>
    Public Shared Function WriteAllText(filePath As String, fileText As String) As Boolean

        Try
            ' Clears read-only so that an existing protected file can be overwritten. The result
            ' is ignored, so a new file, for which this returns False, is still written.
            SetFileAttributeReadOnly(filePath, False)
            System.IO.File.WriteAllText(filePath, fileText)
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

End Class


End Namespace
