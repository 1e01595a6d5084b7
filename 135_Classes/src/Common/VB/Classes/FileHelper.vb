Imports System.Diagnostics.CodeAnalysis
Imports System.IO
Imports Common.VB.Dialogs

Namespace Common.VB.Classes

    ''' <summary>
    ''' Hilfsklasse für Dateizugriff etc.
    ''' </summary>
    Public Class FileHelper

        ''' <summary>
        ''' <para>Fügt die übergebenen Zeilen an das Ende der Datei an. </para>
        ''' <para>Hinweis: Mit dieser Funktion lassen sich Logeinträge realisieren </para>
        ''' </summary>
        Public Shared Function AppendAllLines(filePath As String, lines As List(Of String)) As Boolean
            Try
                ' Every appended line ends with a line break, and a missing break at the end of the
                ' existing file is added first, so each call starts on a line of its own.
                ' File.AppendAllText creates the file if it is missing.
                Dim strLines As String = String.Join(vbCrLf, lines.ToArray)
                If lines.Count > 0 Then
                    strLines &= vbCrLf
                    If File.Exists(filePath) Then
                        Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                            If fs.Length > 0 Then
                                fs.Seek(-1, SeekOrigin.End)
                                If fs.ReadByte() <> 10 Then strLines = vbCrLf & strLines
                            End If
                        End Using
                    End If
                End If
                File.AppendAllText(filePath, strLines)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Kopiert ganze Verzeichnisse (mit allen Unterverzeichnissen) 
        ''' </summary>
        ''' <param name="pstrSourceDirectoryPath"></param>
        ''' <param name="pstrDestDirectoryPath"></param>
        ''' <param name="pblnOverwrite"></param>
        ''' <returns></returns>
        Public Shared Function CopyDirectory(pstrSourceDirectoryPath As String, pstrDestDirectoryPath As String, pblnOverwrite As Boolean) As Boolean
            Try
                If Not Directory.Exists(pstrSourceDirectoryPath) Then Return False
                If pblnOverwrite = False Then
                    ' Without overwrite, any existing destination directory, even an empty one,
                    ' makes the call return False before anything is copied.
                    If Directory.Exists(pstrDestDirectoryPath) Then Return False
                End If
                Dim My_Computer As New Microsoft.VisualBasic.Devices.Computer()
                ' With pblnOverwrite True, an existing destination is merged: files with the same
                ' name are overwritten and all others are kept.
                My_Computer.FileSystem.CopyDirectory(pstrSourceDirectoryPath, pstrDestDirectoryPath, pblnOverwrite)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Kopiert eine Datei, überschreibt die Zieldatei, falls sie bereits existiert
        ''' </summary>
        ''' <param name="pstrSourceFilePath"></param>
        ''' <param name="pstrDestFilePath"></param>
        ''' <param name="pblnOverwrite"></param>
        ''' <returns></returns>
        Public Shared Function CopyFile(pstrSourceFilePath As String, pstrDestFilePath As String, pblnOverwrite As Boolean) As Boolean
            Try
                If Not File.Exists(pstrSourceFilePath) Then Return False
                If pblnOverwrite = False Then
                    ' Checked here so that an existing destination gives False before File.Copy
                    ' would throw.
                    If File.Exists(pstrDestFilePath) Then Return False
                End If
                File.Copy(pstrSourceFilePath, pstrDestFilePath, pblnOverwrite)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Erzeugt das übergebene Verzeichnis, falls es noch nicht existiert
        ''' </summary>
        ''' <param name="pstrDir"></param>
        ''' <returns></returns>
        Public Shared Function CreateDirectory(pstrDir As String) As Boolean
            Try
                ' wenn das Verzeichnis schonmal existiert, dann ist es ja richtig
                If Directory.Exists(pstrDir) Then Return True
                System.IO.Directory.CreateDirectory(pstrDir)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' kann je nach Wert des Parameters auch Verzeichnisse mit Unterverzeichnissen löschen
        ''' </summary>
        ''' <param name="pstrDir">Verzeichnis</param>
        ''' <param name="pbolRecursive">Falls das Verzeichnis Unterverzeichnisse hat gibt dieser Parameterwert an, ob auch die Unterverzeichnisse gelöscht werden sollen </param>
        ''' <returns></returns>
        Public Shared Function DeleteDirectory(pstrDir As String, pbolRecursive As Boolean) As Boolean
            Try
                ' Without pbolRecursive, a directory that still has entries cannot be deleted, and
                ' False is returned.
                Directory.Delete(pstrDir, pbolRecursive)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Löscht die übergebene Datei
        ''' </summary>
        ''' <param name="pstrFilePath"></param>
        ''' <returns></returns>
        Public Shared Function DeleteFile(pstrFilePath As String) As Boolean
            Try
                ' File.Delete does not throw for a missing file in an existing directory, so that
                ' case returns True. A read-only file throws and returns False, which is why the
                ' callers clear that flag first.
                File.Delete(pstrFilePath)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' <para>löscht alle Dateien im übergebenen Verzeichnis deren Dateiname mit dem Suchmuster überenstimmen</para> 
        ''' <para>und die schon "alt genug" sind, das heißt ihr letzter Zugriff muss länger her sein als der Parameter "maxFileAge"</para>
        ''' <para>(der Parameter maxFileAge ist ein Zeitspan, zB: 3 Tage = new TimeSpan(3, 0, 0, 0))</para>
        ''' <para>Als Suchmuster können Joker verwendet werden: Zum Beispiel löscht *.sik alle Dateien mit der Erweiterung "sik"</para>
        ''' <para>Wenn die Funktion den Rückgabewert "False" hat, dann konnten die auch alten Dateien aus irgendeinem Grund nicht gelöscht werden</para>
        ''' <para>(die Fehlermeldung wird bei False im Parameter prefstrErrMsg zurück gegeben</para>
        ''' </summary>
        ''' <param name="dir">         das Verzeichnis, in dem gelöscht werden soll </param>
        ''' <param name="maxFileAge">  der Zeitspan, wie alt die Dateien mindestens sein müssen die gelöscht werden sollen </param>
        ''' <param name="fileSearchPattern">   ein Suchmuster für die zu löschenden Dateien (Beispiel: im Suchmuster "*.sik" werden alle Dateien gelöscht, die mit "sik" aufhören) </param>
        ''' <param name="prefstrErrMsg">  eine möglich Fehlermeldung bei  false </param>
        ''' <returns></returns>
        Public Shared Function DeleteObsoleteFilesInDir(dir As String, maxFileAge As TimeSpan, fileSearchPattern As String, ByRef prefstrErrMsg As String) As Boolean
            Dim result As Boolean = False
            ' Reset at the start so that a message from an earlier call is never returned.
            prefstrErrMsg = ""
            Try
                If Not Directory.Exists(dir) Then
                    prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" & vbCrLf & dir
                    Return False
                End If

                ' alle Dateien mit dem übergebenen Suchmuster auflisten
                Dim dtNow = Date.Now
                ' EnumerateFiles yields paths lazily while the loop deletes them. A pattern with a
                ' three-letter extension such as *.sik also matches longer extensions like .sikx.
                Dim oldFiles As IEnumerable(Of String) = Directory.EnumerateFiles(dir, fileSearchPattern)
                ' den Stichtag bestimmen, übervälle Dateien werden dann gelöscht
                Dim cutOff As Date = dtNow - maxFileAge
                Dim errorMsg As String = ""

                ' für alle übervälligen Dateien 
                For Each filePath In oldFiles
                    ' altersbedingt löschen 

                    ' für das Löschen nur nötig ReadOnly zurücksetzen, Dateien mit anderen Attributen werden nicht gelöscht
                    If File.GetLastAccessTime(filePath) < cutOff Then
                        SetFileAttributeReadOnly(filePath, False)
                        ' Failed paths are collected with "|" as the separator, a character
                        ' Windows does not allow in paths. The loop goes on with the next file.
                        If Not DeleteFile(filePath) Then errorMsg &= filePath & "|"
                    End If

                Next
                ' Example: "a|b|" becomes "a|b", then "a" and "b" on separate lines.
                errorMsg = errorMsg.TrimEnd().TrimEnd("|"c)
                errorMsg = errorMsg.Replace("|", vbCrLf)
                If Not String.IsNullOrEmpty(errorMsg) Then
                    prefstrErrMsg = "Folgende Dateien konnten nicht gelöscht werden:" & vbCrLf & errorMsg
                    Return False
                End If
                prefstrErrMsg = ""
                Return True
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
            ' Reached only after an exception. result is still False, and prefstrErrMsg holds the
            ' exception message.
            Return result
        End Function

        ''' <summary>
        ''' <para>löscht alle Verzeichnisse (und alle Unterverzeichnisse und Dateien) im übergebenen Verzeichnis </para>
        ''' <para>deren Verzeichnisname mit dem Suchmuster überenstimmen</para>
        ''' <para>und die schon "alt genug" sind, das heißt ihre letzte Änderung muss länger her sein als der Parameter "maxFolderAge"</para>
        ''' <para>(der Parameter maxFileAge ist ein Zeitspan, zB: 3 Tage = new TimeSpan(3, 0, 0, 0))</para>
        ''' <para>Als Suchmuster können Joker verwendet werden: Zum Beispiel löscht *.sik alle Verzeichnisse mit der Erweiterung "sik"</para>
        ''' <para>Wenn die Funktion den Rückgabewert "False" hat, dann konnten die auch alten Verzeichnisse aus irgendeinem Grund nicht gelöscht werden</para>
        ''' <para>(die Fehlermeldung wird bei False im Parameter prefstrErrMsg zurück gegeben</para>
        ''' </summary>
        ''' <param name="dir">         das Verzeichnis, in dem gelöscht werden soll </param>
        ''' <param name="maxFolderAge">  der Zeitspan, wie alt die Verzeichnisse mindestens sein müssen die gelöscht werden sollen </param>
        ''' <param name="folderSearchPattern">   ein Suchmuster für die zu löschenden Verzeichnisse (Beispiel: im Suchmuster "*.sik" werden alle Verzeichnisse gelöscht, die mit "sik" aufhören) </param>
        ''' <param name="prefstrErrMsg">  eine möglich Fehlermeldung bei  false </param>
        ''' <returns></returns>
        Public Shared Function DeleteObsoleteFoldersInDir(dir As String, maxFolderAge As TimeSpan, folderSearchPattern As String, ByRef prefstrErrMsg As String) As Boolean
            Dim result As Boolean = False
            prefstrErrMsg = ""
            Try
                If Not Directory.Exists(dir) Then
                    prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" & vbCrLf & dir
                    Return False
                End If

                ' alle Verzeichnisse mit dem übergebenen Suchmuster auflisten
                Dim dtNow = Date.Now
                Dim oldFolders As IEnumerable(Of String) = Directory.EnumerateDirectories(dir, folderSearchPattern)
                ' den Stichtag bestimmen, übervälle Verzeichnisse werden dann gelöscht
                Dim cutOff As Date = dtNow - maxFolderAge
                Dim errorMsg As String = ""

                ' für alle übervälligen Verzeichnisse 
                For Each filePath In oldFolders
                    ' altersbedingt löschen 

                    ' für das Löschen nur nötig ReadOnly zurücksetzen, Dateien mit anderen Attributen werden nicht gelöscht
                    If Directory.GetLastWriteTime(filePath) < cutOff Then
                        Try
                            File.SetAttributes(filePath, File.GetAttributes(filePath) And Not FileAttributes.ReadOnly)
                        Catch ex As Exception
                        End Try
                        ' Dateien des zu löschenden Verzeichnisses samt Unterverzeichnissen
                        Dim zuLoeschendeDateien As IEnumerable(Of String) = Directory.EnumerateFiles(filePath, "*", SearchOption.AllDirectories)
                        For Each dateiPfad As String In zuLoeschendeDateien
                            SetFileAttributeReadOnly(dateiPfad, False)
                        Next
                        ' On failure the folder is listed, and the loop goes on with the next
                        ' folder.
                        If Not DeleteDirectory(filePath, True) Then errorMsg &= filePath & "|"
                    End If

                Next
                errorMsg = errorMsg.TrimEnd().TrimEnd("|"c)
                errorMsg = errorMsg.Replace("|", vbCrLf)
                If Not String.IsNullOrEmpty(errorMsg) Then
                    prefstrErrMsg = "Folgende Verzeichnisse konnten nicht gelöscht werden:" & vbCrLf & errorMsg
                    Return False
                End If
                prefstrErrMsg = ""
                Return True
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Ermittelt die Dateigröße aller Dateien im übergebenen verzeichnis
        ''' </summary>
        ''' <param name="pDir">Das Verzeichnis dessen Größe ermittelt wird</param>
        ''' <param name="pbolSubFolder">Heraussuchen ober Unterverzeichnisse berücksichtigt werden sollen?</param>
        ''' <param name="plngTotalFileSize">Gesamtgröße aller Dateien</param>
        ''' <param name="plngTotalError">Anzahl der Fehler, die bei der Ermittlung der Dateigröße aufgetreten sind</param>
        ''' <param name="plngTotalFiles">Anzahl gefundener Dateien</param>
        ''' <param name="plngTotalDirs">Anzahl gefundener Dirs</param>
        ''' <remarks></remarks>
        Public Shared Sub GetFileAndDirectorySizeOfFolder(pDir As DirectoryInfo, pbolSubFolder As Boolean, ByRef plngTotalFileSize As Long, ByRef plngTotalError As Long, ByRef plngTotalFiles As Long, ByRef plngTotalDirs As Long)
            Try

                ' alle Dateien auszählen und prüfen
                For Each datei As FileInfo In pDir.GetFiles()
                    Try
                        ' The file is counted before Length is read, so a file whose size cannot
                        ' be read is counted in both plngTotalFiles and plngTotalError.
                        plngTotalFiles += 1
                        plngTotalFileSize += datei.Length
                    Catch ex As Exception
                        plngTotalError += 1
                    End Try
                Next

                ' ggf. rekursive Aufrufe, wenn Unterverzeichnisse berücksichtigt werden sollen
                If pbolSubFolder = True Then
                    For Each unterVerzeichnis As DirectoryInfo In pDir.GetDirectories()
                        ' Totals add to the values passed in, so the caller has to start them at
                        ' 0. The start folder itself is not counted in plngTotalDirs.
                        plngTotalDirs += 1
                        GetFileAndDirectorySizeOfFolder(unterVerzeichnis, pbolSubFolder, plngTotalFileSize, plngTotalError, plngTotalFiles, plngTotalDirs)
                    Next
                End If
            Catch ex As Exception
                plngTotalError += 1
            End Try
        End Sub

        ''' <summary>
        ''' Aus Versionsinformationen Dateiversion zurückgeben (4-geteilter String). 
        ''' Die Dateiversion wird in den VS-Properties des Projekts vergeben.
        ''' </summary>
        ''' <param name="pstrFilePath">Dateipfad, dessen Versionsinformationen ausgelesen werden sollen</param>
        ''' <returns></returns>
        Public Shared Function GetFileVersion(pstrFilePath As String) As String
            Dim strVersion As String = ""
            Try

                If Not File.Exists(pstrFilePath) Then Exit Try
                Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(pstrFilePath)
                strVersion = fvi.FileMajorPart.ToString & "." & _
                             fvi.FileMinorPart.ToString & "." & _
                             fvi.FileBuildPart.ToString & "." & _
                             fvi.FilePrivatePart.ToString

            Catch ex As Exception

            End Try

            Return strVersion
        End Function


        ''' <summary>
        ''' verschiebt die Datei sourceFilePath nach destFilePath
        ''' </summary>
        ''' <param name="sourceFilePath"></param>
        ''' <param name="destFilePath"></param>
        ''' <returns></returns>
        Public Shared Function MoveFile(sourceFilePath As String, destFilePath As String) As Boolean
            Try
                If Not File.Exists(sourceFilePath) Then Return False
                ' File.Move throws when destFilePath already exists, so that case returns False.
                File.Move(sourceFilePath, destFilePath)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' <para>Liest die Datei zeilenweise aus und fügt sie in outLines ein. </para>
        ''' <para>Hinweis: Mit dieser Funktion lassen sich Logeinträge adhoc lesen. </para>
        ''' </summary>
        <SuppressMessage("Microsoft.Security", "CA2100")>
        Public Shared Function ReadAllLines(filePath As String, ByRef outLines As List(Of String)) As Boolean
            ' outLines is replaced before the check, so on failure the caller gets an empty list
            ' and never Nothing.
            outLines = New List(Of String)
            Try
                If Not File.Exists(filePath) Then Return False
                outLines = File.ReadAllLines(filePath).ToList
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Liest einen Text aus einer Datei. CdMsgBox.ShowErr(ex) nicht vergessen
        ''' </summary>
        <SuppressMessage("Microsoft.Security", "CA2100")>
        Public Shared Function ReadAllText(pstrFilePath As String, ByRef pstrOutText As String) As Boolean
            ' pstrOutText is "" on every failure, so an empty result alone does not tell a missing
            ' file from an empty one. The return value does.
            pstrOutText = ""
            Try
                If Not File.Exists(pstrFilePath) Then
                    Return False
                End If
                pstrOutText = File.ReadAllText(pstrFilePath)

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' entfernt das übergebene Datei-Attribut
        ''' </summary>
        ''' <param name="pstrFilePath"></param>
        ''' <param name="pFileAttributes"></param>
        ''' <returns></returns>
        Public Shared Function RemoveFileAttributes(pstrFilePath As String, pFileAttributes As FileAttributes) As Boolean
            Try
                ' A missing path, including the path of a directory, returns False without
                ' changing anything.
                If Not File.Exists(pstrFilePath) Then Return False
                Dim attributes As FileAttributes = File.GetAttributes(pstrFilePath)
                ' falls das Datei-Attribut schon nicht mehr gesetzt ist
                If (attributes And pFileAttributes) = 0 Then Return True
                ' And Not clears only the given bits. Example: ReadOnly Or Archive with ReadOnly
                ' removed leaves Archive.
                File.SetAttributes(pstrFilePath, attributes And Not pFileAttributes)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Datei ausblenden oder wieder einblenden 
        ''' </summary>
        ''' <param name="pstrFilePath">Dateipfad/Name</param>
        ''' <param name="pbolHidden">wenn True auf hidden setzen, sonst: hidden löschen</param>
        ''' <returns></returns>
        Public Shared Function SetFileAttributeHidden(pstrFilePath As String, pbolHidden As Boolean) As Boolean
            If pbolHidden Then
                Return SetFileAttributes(pstrFilePath, FileAttributes.Hidden)
            Else
                Return RemoveFileAttributes(pstrFilePath, FileAttributes.Hidden)
            End If

        End Function

        ''' <summary>
        ''' sperrt bzw. entsperrt die Datei
        ''' </summary>
        ''' <param name="pstrFilePath"></param>
        ''' <param name="pbolReadOnly"></param>
        ''' <returns></returns>
        Public Shared Function SetFileAttributeReadOnly(pstrFilePath As String, pbolReadOnly As Boolean) As Boolean
            ' Both branches return False when the file does not exist.
            If pbolReadOnly Then
                Return SetFileAttributes(pstrFilePath, FileAttributes.ReadOnly)
            Else
                Return RemoveFileAttributes(pstrFilePath, FileAttributes.ReadOnly)
            End If
        End Function

        ''' <summary>
        ''' setzt das übergebene Datei-Attribut
        ''' </summary>
        ''' <param name="pstrFilePath"></param>
        ''' <param name="pFileAttributes"></param>
        ''' <returns></returns>
        Public Shared Function SetFileAttributes(pstrFilePath As String, pFileAttributes As FileAttributes) As Boolean
            Try
                ' A missing path, including the path of a directory, returns False without
                ' changing anything.
                If Not File.Exists(pstrFilePath) Then Return False
                Dim attributes As FileAttributes = File.GetAttributes(pstrFilePath)
                ' falls das Datei-Attribut schon gesetzt ist
                If (attributes And pFileAttributes) = pFileAttributes Then Return True
                File.SetAttributes(pstrFilePath, attributes Or pFileAttributes)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' rekursives Ausblenden aller Dateien in pstrPath 
        ''' </summary>
        ''' <param name="pstrPath"></param>
        ''' <param name="pbolHidden">wenn True, auf das Attribut versteckt setzen, ansonsten wieder zurück nehmen</param>
        ''' <returns>Listete der Dateien, bei denen der Vorgang nicht geklappt hat</returns>
        Public Shared Function SetFileAttributesHiddenInDir(pstrPath As String, pbolHidden As Boolean, ByRef plisNotSet As List(Of String)) As Boolean
            plisNotSet = New List(Of String)
            Try
                Dim bolSuccess As Boolean = False
                Dim My_Computer = New Microsoft.VisualBasic.Devices.Computer
                ' GetFiles searches all subfolders and returns full paths. An exception, for
                ' example for a missing pstrPath, returns False. Otherwise the result is True even
                ' when some files failed, so plisNotSet has to be checked.
                For Each strFilePath As String In My_Computer.FileSystem.GetFiles(pstrPath, FileIO.SearchOption.SearchAllSubDirectories, "*.*")
                    If pbolHidden Then
                        bolSuccess = SetFileAttributes(strFilePath, FileAttributes.Hidden)
                    Else
                        bolSuccess = RemoveFileAttributes(strFilePath, FileAttributes.Hidden)
                    End If
                    If Not bolSuccess Then plisNotSet.Add(strFilePath)
                Next
                Return True

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' rekursives Schreibschützen aller Dateien in pstrPath 
        ''' </summary>
        ''' <param name="pstrPath"></param>
        ''' <param name="pbolReadOnly">wenn True, auf schreibschutz setzen, ansonsten wieder zurück nehmen</param>
        ''' <returns>Listete der Dateien, bei denen der Vorgang nicht geklappt hat</returns>
        Public Shared Function SetFileAttributesReadOnlyInDir(pstrPath As String, pbolReadOnly As Boolean, ByRef plisNotSet As List(Of String)) As Boolean
            plisNotSet = New List(Of String)
            Try
                Dim bolSuccess As Boolean = False
                Dim My_Computer = New Microsoft.VisualBasic.Devices.Computer
                ' As above: True only means the walk finished, and failed files are listed in
                ' plisNotSet.
                For Each strFilePath As String In My_Computer.FileSystem.GetFiles(pstrPath, FileIO.SearchOption.SearchAllSubDirectories, "*.*")
                    If pbolReadOnly Then
                        bolSuccess = SetFileAttributes(strFilePath, FileAttributes.ReadOnly)
                    Else
                        bolSuccess = RemoveFileAttributes(strFilePath, FileAttributes.ReadOnly)
                    End If
                    If Not bolSuccess Then plisNotSet.Add(strFilePath)
                Next
                Return True

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' <para>Zahlt die übergebenen Zeilen in die Datei aus. Der Löschschutz wird zuvor entfernt. </para>
        ''' <para>Hinweis: Mit dieser Funktion lassen sich Prozessparameter permanent speichern </para>
        ''' <para>Limitationen: Jeder Schreibzugriff überschreibt den letzten Inhalt  </para>
        ''' </summary>
        Public Overloads Shared Function WriteAllText(filePath As String, fileText As String) As Boolean
            ' ReadOnly is cleared first because File.WriteAllText throws on a read-only file, and
            ' the flag stays cleared afterwards. Without an encoding argument, the text is written
            ' as UTF-8 without a byte order mark.
            Try
                ' Löschschutz entfernen
                SetFileAttributeReadOnly(filePath, False)

                ' schreiben
                File.WriteAllText(filePath, fileText)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class
End Namespace
