Option Strict On
Imports System.IO

Namespace Common.VB.Classes
    ''' <summary>
    ''' Hilfsfunktionen für die Arbeit mit Dateien und Verzeichnissen
    ''' </summary>
    Public Class FileHelper

        ''' <summary>
        ''' Zeilen einer Liste an die angegebene Datei anhängen
        ''' </summary>
        ''' <param name="filePath">Pfad zur Datei</param>
        ''' <param name="lines">Liste Datei-Zeilen</param>
        ''' <returns>True - OK, False - Fehler</returns>
        Public Shared Function AppendAllLines(ByVal filePath As String, ByVal lines As List(Of String)) As Boolean
            Try
                ' Every appended line ends with a line break, and a missing break at the end of the
                ' existing file is added first: appending {"a","b"} twice gives the lines "a", "b",
                ' "a", "b". An empty list appends nothing but still creates a missing file.
                Dim fileText As String = String.Join(vbNewLine, lines.ToArray)
                If lines.Count > 0 Then
                    fileText &= vbNewLine
                    If File.Exists(filePath) Then
                        Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                            If fs.Length > 0 Then
                                fs.Seek(-1, SeekOrigin.End)
                                If fs.ReadByte() <> 10 Then
                                    fileText = vbNewLine & fileText
                                End If
                            End If
                        End Using
                    End If
                End If
                File.AppendAllText(filePath, fileText)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Verzeichnis rekursiv kopieren
        ''' </summary>
        ''' <param name="pstrSourceDirectoryPath">Quellpfad</param>
        ''' <param name="pstrDestDirectoryPath">Zielpfad</param>
        ''' <param name="pblnOverwrite">Überschreibenflag: True - falls Ziel schon vorhanden sein sollte, wird überschrieben, False - kein Überschreiben in diesem Fall</param>
        ''' <returns>True - OK, False - Fehler oder bereits vorhanden, Kein neues Kopieren gewünscht</returns>
        Public Shared Function CopyDirectory(ByVal pstrSourceDirectoryPath As String, ByVal pstrDestDirectoryPath As String, ByVal pblnOverwrite As Boolean) As Boolean
            Try
                If Directory.Exists(pstrSourceDirectoryPath) = False Then
                    Return False
                End If
                ' With overwrite off, an existing destination is rejected up front, so nothing is
                ' merged into it.
                If pblnOverwrite = False Then
                    If Directory.Exists(pstrDestDirectoryPath) = True Then
                        Return False
                    End If
                End If

                Dim objComputer As New Microsoft.VisualBasic.Devices.Computer()
                ' With overwrite on, the copy merges into an existing destination and replaces
                ' files of the same name. Files that exist only in the destination are kept.
                objComputer.FileSystem.CopyDirectory(pstrSourceDirectoryPath, pstrDestDirectoryPath, pblnOverwrite)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Datei kopieren
        ''' </summary>
        ''' <param name="pstrSourceFilePath">Quelle</param>
        ''' <param name="pstrDestFilePath">Ziel</param>
        ''' <param name="pblnOverwrite">Überschreibenflag: True - falls Ziel schon vorhanden sein sollte, wird überschrieben, False - kein Überschreiben in diesem Fall</param>
        ''' <returns>True - OK, False - Fehler oder bereits vorhanden, Kein neues Kopieren gewünscht</returns>
        Public Shared Function CopyFile(ByVal pstrSourceFilePath As String, ByVal pstrDestFilePath As String, ByVal pblnOverwrite As Boolean) As Boolean
            Try
                If File.Exists(pstrSourceFilePath) = False Then
                    Return False
                End If
                ' Checked here so an existing destination yields False before File.Copy is
                ' reached.
                If pblnOverwrite = False Then
                    If File.Exists(pstrDestFilePath) = True Then
                        Return False
                    End If
                End If

                File.Copy(pstrSourceFilePath, pstrDestFilePath, pblnOverwrite)

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Verzeichnis anlegen
        ''' </summary>
        ''' <param name="pstrDir">Verzeichnis</param>
        ''' <returns>True - OK, False - Fehler</returns>
        Public Shared Function CreateDirectory(ByVal pstrDir As String) As Boolean
            Try
                ' Directory.CreateDirectory also creates missing parent folders.
                If Directory.Exists(pstrDir) = True Then
                    Return True
                End If

                Directory.CreateDirectory(pstrDir)

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Verzeichnis löschen
        ''' </summary>
        ''' <param name="pstrDir">Verzeichniss</param>
        ''' <param name="pbolRecursive">True - rekursives Löschen</param>
        ''' <returns>True - OK, False - Fehler</returns>
        Public Shared Function DeleteDirectory(ByVal pstrDir As String, ByVal pbolRecursive As Boolean) As Boolean
            Try
                ' Without recursion only an empty folder can be deleted. A missing folder returns
                ' False.
                Directory.Delete(pstrDir, pbolRecursive)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Datei löschen
        ''' </summary>
        ''' <param name="pstrFilePath">Pfad zur Datei</param>
        ''' <returns>True - OK, False - Fehler</returns>
        Public Shared Function DeleteFile(ByVal pstrFilePath As String) As Boolean
            Try
                ' File.Delete does not throw for a missing file, so that case returns True. A
                ' read-only file makes it fail.
                File.Delete(pstrFilePath)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Veraltete Dateien (letzter Zugriff) innerhalb des angegebenen Verzeichnisses löschen
        ''' </summary>
        ''' <param name="dir">Verzeichnis</param>
        ''' <param name="maxFileAge">Zeitdifferenz</param>
        ''' <param name="fileSearchPattern">Dateisuchmuster</param>
        ''' <param name="prefstrErrMsg">Fehlermeldung</param>
        ''' <returns>True - OK, False - Fehler</returns>
        Public Shared Function DeleteObsoleteFilesInDir(ByVal dir As String, ByVal maxFileAge As TimeSpan, ByVal fileSearchPattern As String, ByRef prefstrErrMsg As String) As Boolean
            ' Assigning the function name sets the result for every Exit Function and for the
            ' Catch branch, so only the final Return yields True.
            DeleteObsoleteFilesInDir = False
            prefstrErrMsg = ""
            Try
                If Not Directory.Exists(dir) Then
                    prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" & vbNewLine & dir
                    Exit Function
                End If
                ' Only files directly in dir are matched. The enumeration is lazy, so an I/O error
                ' while listing surfaces inside the loop and ends in the Catch, and files deleted
                ' up to then stay deleted.
                Dim lisFiles As IEnumerable(Of String) = Directory.EnumerateFiles(dir, fileSearchPattern)
                ' Cut-off time: at 10:00 with maxFileAge of 2 hours it is 08:00. A file last
                ' accessed at 07:59 is deleted and one at 08:00 is kept.
                Dim intDeleteDate As Date = Date.Now - maxFileAge
                Dim strFailedFiles As String = ""
                For Each strFile In lisFiles
                    ' Age is judged by last access time, not by last write time.
                    If File.GetLastAccessTime(strFile) < intDeleteDate Then
                        ' File.Delete fails on a read-only file, so the flag is cleared first. The
                        ' result is ignored because a failed delete is reported below anyway.
                        SetFileAttributeReadOnly(strFile, False)
                        If DeleteFile(strFile) = False Then
                            ' A failed file does not stop the loop. The bar is used as separator
                            ' because it cannot occur in a Windows path.
                            strFailedFiles &= strFile & "|"
                        End If
                    End If
                Next
                ' Drops the trailing separator before the bars become line breaks, so "a|b|" ends
                ' as "a", line break, "b".
                strFailedFiles = strFailedFiles.TrimEnd().TrimEnd("|"c)
                strFailedFiles = strFailedFiles.Replace("|", vbNewLine)
                If String.IsNullOrEmpty(strFailedFiles) = False Then
                    prefstrErrMsg = "Folgende Dateien konnten nicht gelöscht werden:" & vbNewLine & strFailedFiles
                    Exit Function
                End If
                prefstrErrMsg = ""
                Return True
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Veraltete Ordner (letzte Änderung) innerhalb des angegebenen Verzeichnisses löschen
        ''' </summary>
        ''' <param name="dir">Verzeichnis</param>
        ''' <param name="maxFolderAge">Zeitdifferenz</param>
        ''' <param name="folderSearchPattern">Ordnersuchmuster</param>
        ''' <param name="prefstrErrMsg">Fehlermeldung</param>
        ''' <returns>True - OK, False - Fehler</returns>
        Public Shared Function DeleteObsoleteFoldersInDir(ByVal dir As String, ByVal maxFolderAge As TimeSpan, ByVal folderSearchPattern As String, ByRef prefstrErrMsg As String) As Boolean
            ' As in DeleteObsoleteFilesInDir, the function name holds False until the final
            ' Return.
            DeleteObsoleteFoldersInDir = False
            prefstrErrMsg = ""
            Try
                If Not Directory.Exists(dir) Then
                    prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" & vbNewLine & dir
                    Exit Function
                End If
                ' Only folders directly in dir are candidates. Each one old enough is deleted with
                ' all its contents.
                Dim lisDirs As IEnumerable(Of String) = Directory.EnumerateDirectories(dir, folderSearchPattern)
                Dim intDeleteDate As Date = Date.Now - maxFolderAge
                Dim strFailedDirs As String = ""
                For Each strDir In lisDirs
                    ' Folder age is judged by last write time, which changes when entries directly
                    ' inside the folder are added, removed or renamed.
                    If Directory.GetLastWriteTime(strDir) < intDeleteDate Then
                        SetFileAttributeReadOnly(strDir, False)
                        ' ReadOnly is cleared on all files in the folder and its subfolders.
                        ' Directory.Delete with recursion fails on read-only files.
                        For Each strFile In Directory.EnumerateFiles(strDir, "*", SearchOption.AllDirectories)
                            SetFileAttributeReadOnly(strFile, False)
                        Next
                        ' A failed folder is collected and the loop goes on with the next one.
                        If DeleteDirectory(strDir, True) = False Then
                            strFailedDirs &= strDir & "|"
                        End If
                    End If
                Next
                strFailedDirs = strFailedDirs.TrimEnd().TrimEnd("|"c)
                strFailedDirs = strFailedDirs.Replace("|", vbNewLine)
                If String.IsNullOrEmpty(strFailedDirs) = False Then
                    prefstrErrMsg = "Folgende Verzeichnisse konnten nicht gelöscht werden:" & vbNewLine & strFailedDirs
                    Exit Function
                End If
                prefstrErrMsg = ""
                Return True
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Größe und Menge der Dateien und Verzeichnisse auf pDir  und Unterverzeichnisse
        ''' </summary>
        ''' <param name="pDir">Oberstes Verzeichnis</param>
        ''' <param name="pbolSubFolder">True - Suche in Unterordnern, False - keine Suche in Unterordnern</param>
        ''' <param name="plngTotalFileSize">Gesamtgröße aller Dateien in Bytes</param>
        ''' <param name="plngTotalError">Fehleraufträge</param>
        ''' <param name="plngTotalFiles">Gesamtzahl der gefundenen Dateien</param>
        ''' <param name="plngTotalDirs">Gesamtzahl der gefundenen Verzeichnisse</param>
        Public Shared Sub GetFileAndDirectorySizeOfFolder(ByVal pDir As DirectoryInfo, ByVal pbolSubFolder As Boolean, ByRef plngTotalFileSize As Long, ByRef plngTotalError As Long, ByRef plngTotalFiles As Long, ByRef plngTotalDirs As Long)
            ' The counters are ByRef totals that are only added to and never reset, so the caller
            ' must start them at zero. Recursion goes as deep as the folder tree.
            Try
                Dim fi As FileInfo
                ' A failure in GetFiles or GetDirectories, such as access denied, counts as one
                ' error and skips this folder with all its subfolders.
                For Each fi In pDir.GetFiles()
                    Try
                        ' Current File
                        plngTotalFiles = plngTotalFiles + 1
                        plngTotalFileSize = plngTotalFileSize + fi.Length
                    Catch ex2 As Exception
                        plngTotalError = plngTotalError + 1
                    End Try
                Next

                ' Subfolders
                If pbolSubFolder Then
                    Dim di As DirectoryInfo
                    For Each di In pDir.GetDirectories()
                        ' Counts subfolders only, never pDir itself. A root with two subfolders
                        ' holding one subfolder each yields 4.
                        plngTotalDirs = plngTotalDirs + 1
                        GetFileAndDirectorySizeOfFolder(di, pbolSubFolder, plngTotalFileSize, plngTotalError, plngTotalFiles, plngTotalDirs)
                    Next
                End If
            Catch ex As Exception
                plngTotalError = plngTotalError + 1
            End Try
        End Sub

        ''' <summary>
        ''' Liefert Versionsnummer
        ''' </summary>
        ''' <param name="pstrFilePath">Pfad zur Datei</param>
        ''' <returns>Versionsnummer, falls nicht vorhanden, leerer String</returns>
        Public Shared Function GetFileVersion(ByVal pstrFilePath As String) As String
            GetFileVersion = ""
            Try
                If File.Exists(pstrFilePath) Then
                    Dim objFileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(pstrFilePath)
                    ' A file without a version resource yields 0.0.0.0. The empty string comes
                    ' only from a missing file or an error.
                    GetFileVersion = objFileVersionInfo.FileMajorPart.ToString() & "." & objFileVersionInfo.FileMinorPart.ToString() & "." & objFileVersionInfo.FileBuildPart.ToString() & "." & objFileVersionInfo.FilePrivatePart.ToString()
                End If
            Catch ex As Exception
            End Try
        End Function

        ''' <summary>
        ''' Datei verschieben
        ''' </summary>
        ''' <param name="sourceFilePath">Quelle</param>
        ''' <param name="destFilePath">Ziel</param>
        ''' <returns>True - OK, False - Fehler</returns>
        Public Shared Function MoveFile(ByVal sourceFilePath As String, ByVal destFilePath As String) As Boolean
            Try
                If Not File.Exists(sourceFilePath) Then
                    Return False
                End If
                ' File.Move fails if destFilePath already exists, which gives False.
                File.Move(sourceFilePath, destFilePath)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Datei zeilenweise lesen
        ''' </summary>
        ''' <param name="filePath">Pfad zur Datei</param>
        ''' <param name="outLines">Liste von Datei-Zeilen</param>
        ''' <returns>True - OK, False - Fehler</returns>
        Public Shared Function ReadAllLines(ByVal filePath As String, ByRef outLines As List(Of String)) As Boolean
            ' Set before the Try so the caller always gets a list, empty on any failure.
            outLines = New List(Of String)
            Try
                If Not File.Exists(filePath) Then
                    Return False
                End If
                outLines = File.ReadAllLines(filePath).ToList
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Datei lesen
        ''' </summary>
        ''' <param name="pstrFilePath">Pfad zur Datei</param>
        ''' <param name="pstrOutText">Inhalt der Datei</param>
        ''' <returns>True - OK, False - Fehler</returns>
        Public Shared Function ReadAllText(ByVal pstrFilePath As String, ByRef pstrOutText As String) As Boolean
            ' Set before the Try so the caller gets an empty string on any failure.
            pstrOutText = ""
            Try
                If File.Exists(pstrFilePath) = False Then
                    Return False
                End If
                pstrOutText = File.ReadAllText(pstrFilePath)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Eingegebene Dateiattribute entfernen, falls vorhanden
        ''' </summary>
        ''' <param name="pstrFilePath">Dateipfad</param>
        ''' <param name="pFileAttributes">Dateiattribute</param>
        ''' <returns>True - einwandfrei, False - Fehler</returns>
        Public Shared Function RemoveFileAttributes(ByVal pstrFilePath As String, ByVal pFileAttributes As FileAttributes) As Boolean
            Try
                ' File.Exists is False for a folder path, so folders always give False here.
                If File.Exists(pstrFilePath) = False Then
                    Return False
                End If

                Dim currentAttributes As FileAttributes = File.GetAttributes(pstrFilePath)

                ' Returns True as soon as none of the requested bits is set. With several flags,
                ' one present bit is enough to go on.
                If (currentAttributes And pFileAttributes) = 0 Then
                    ' Falls die gewünschten Dateieigenschaften nicht enthalten sind, müssen wir nichts mehr unternehmen
                    Return True
                End If

                ' Clears only the requested bits. ReadOnly plus Archive (33) minus ReadOnly (1)
                ' leaves Archive (32).
                File.SetAttributes(pstrFilePath, CType(CType(currentAttributes, Integer) And Not CType(pFileAttributes, Integer), FileAttributes))

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Dateiattribute "Versteckt" ein- oder ausschalten
        ''' </summary>
        ''' <param name="pstrFilePath">Dateipfad</param>
        ''' <param name="pbolHidden">True - Datei ist versteckt, False - Datei ist sichtbar</param>
        ''' <returns>True - einwandfrei, False - Fehler</returns>
        Public Shared Function SetFileAttributeHidden(ByVal pstrFilePath As String, ByVal pbolHidden As Boolean) As Boolean
            If pbolHidden Then
                SetFileAttributeHidden = SetFileAttributes(pstrFilePath, FileAttributes.Hidden)
            Else
                SetFileAttributeHidden = RemoveFileAttributes(pstrFilePath, FileAttributes.Hidden)
            End If
        End Function

        ''' <summary>
        ''' Dateiattribute "Schreibgeschützt" ein- oder ausschalten
        ''' </summary>
        ''' <param name="pstrFilePath">Dateipfad</param>
        ''' <param name="pbolReadOnly">True - Datei ist schreibgeschützt, False - Datei ist nicht schreibgeschützt</param>
        ''' <returns>True - einwandfrei, False - Fehler</returns>
        Public Shared Function SetFileAttributeReadOnly(ByVal pstrFilePath As String, ByVal pbolReadOnly As Boolean) As Boolean
            If pbolReadOnly Then
                SetFileAttributeReadOnly = SetFileAttributes(pstrFilePath, FileAttributes.ReadOnly)
            Else
                SetFileAttributeReadOnly = RemoveFileAttributes(pstrFilePath, FileAttributes.ReadOnly)
            End If
        End Function

        ''' <summary>
        ''' Eingegebene Dateiattribute hinzufügen, falls nicht vorhanden
        ''' </summary>
        ''' <param name="pstrFilePath">Dateipfad</param>
        ''' <param name="pFileAttributes">Dateiattribute</param>
        ''' <returns>True - einwandfrei, False - Fehler</returns>
        Public Shared Function SetFileAttributes(ByVal pstrFilePath As String, ByVal pFileAttributes As FileAttributes) As Boolean
            Try
                If File.Exists(pstrFilePath) = False Then
                    Return False
                End If

                Dim currentAttributes As FileAttributes = File.GetAttributes(pstrFilePath)

                ' Returns True only when every requested bit is already set. The Or below keeps
                ' all other attributes.
                If (currentAttributes And pFileAttributes) = pFileAttributes Then
                    ' Falls die gewünschten Dateieigenschaften schon vorhanden sind, müssen wir nichts mehr unternehmen
                    Return True
                End If

                File.SetAttributes(pstrFilePath, currentAttributes Or pFileAttributes)

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Dateiattribute "Versteckt" ein- oder ausschalten
        ''' </summary>
        ''' <param name="pstrPath">Pfad</param>
        ''' <param name="pbolHidden">True - versteckt, False - sichtbar</param>
        ''' <param name="plisNotSet">Dateiliste der nicht geänderten Dateien</param>
        ''' <returns>True - einwandfrei, False - Fehler</returns>
        Public Shared Function SetFileAttributesHiddenInDir(ByVal pstrPath As String, ByVal pbolHidden As Boolean, ByRef plisNotSet As List(Of String)) As Boolean
            plisNotSet = New List(Of String)

            Try
                Dim blnOK As Boolean = False
                Dim c As New Microsoft.VisualBasic.Devices.Computer
                ' GetFiles collects the whole tree before the loop starts. A missing or unreadable
                ' folder anywhere below therefore fails the call with an empty list and no
                ' attribute changed. The pattern *.* also matches files without an extension.
                For Each s As String In c.FileSystem.GetFiles(pstrPath, FileIO.SearchOption.SearchAllSubDirectories, New String() {"*.*"})
                    If pbolHidden = True Then
                        blnOK = SetFileAttributes(s, FileAttributes.Hidden)
                    Else
                        blnOK = RemoveFileAttributes(s, FileAttributes.Hidden)
                    End If
                    ' A file that cannot be changed is only listed. The method still returns True,
                    ' so callers must check plisNotSet as well as the result.
                    If blnOK = False Then
                        plisNotSet.Add(s)
                    End If
                Next

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Dateiattribute "Schreibgeschützt" ein- oder ausschalten
        ''' </summary>
        ''' <param name="pstrPath">Pfad</param>
        ''' <param name="pbolReadOnly">True - schreibgeschützt, False - nicht schreibgeschützt</param>
        ''' <param name="plisNotSet">Dateiliste der nicht geänderten Dateien</param>
        ''' <returns>True - einwandfrei, False - Fehler</returns>
        Public Shared Function SetFileAttributesReadOnlyInDir(ByVal pstrPath As String, ByVal pbolReadOnly As Boolean, ByRef plisNotSet As List(Of String)) As Boolean
            plisNotSet = New List(Of String)

            Try
                Dim blnOK As Boolean = False
                Dim c As New Microsoft.VisualBasic.Devices.Computer
                ' Same rule as in SetFileAttributesHiddenInDir: the tree is listed in full first,
                ' and per-file failures go to plisNotSet while the result stays True.
                For Each s As String In c.FileSystem.GetFiles(pstrPath, FileIO.SearchOption.SearchAllSubDirectories, New String() {"*.*"})
                    If pbolReadOnly = True Then
                        blnOK = SetFileAttributes(s, FileAttributes.ReadOnly)
                    Else
                        blnOK = RemoveFileAttributes(s, FileAttributes.ReadOnly)
                    End If
                    If blnOK = False Then
                        plisNotSet.Add(s)
                    End If
                Next

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Datei schreiben
        ''' </summary>
        ''' <param name="filePath">Pfad zur Datei</param>
        ''' <param name="fileText">Dateitext</param>
        ''' <returns>True - OK, False - Fehler</returns>
        Public Shared Function WriteAllText(ByVal filePath As String, ByVal fileText As String) As Boolean
            Try
                ' File.WriteAllText fails on a read-only file, so the flag is cleared first and
                ' stays cleared. For a new file this call returns False, which is ignored.
                SetFileAttributeReadOnly(filePath, False)
                File.WriteAllText(filePath, fileText)

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
End Namespace
