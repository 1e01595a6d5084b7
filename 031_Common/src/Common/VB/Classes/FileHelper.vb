' Wraps System.IO and the Visual Basic FileSystem object in static helpers that report failure as
' a False result, an empty output or a ByRef message instead of throwing. SetFileAttributes and
' RemoveFileAttributes do the bit work for the hidden and read-only wrappers and for the
' per-directory loops. The cleanup methods clear read-only with SetFileAttributeReadOnly before
' calling DeleteFile or DeleteDirectory, and they collect whatever could not be removed into one
' message. The counters of GetFileAndDirectorySizeOfFolder are ByRef and only added to, so the
' caller sets them to zero before the first call.
Imports System.IO
Namespace Common.VB.Classes
Public Class FileHelper

  ''' <summary>
  ''' Lines are joined with CRLF and each ends with a line break; a missing break at the end of the
  ''' existing file is added first, so each call starts on a line of its own. A missing file is created.
  ''' </summary>
  Public Shared Function AppendAllLines(filePath As String,
                                        lines As List(Of String)) As Boolean
    Try
      ' With an empty list this is an empty string, so only the file's existence changes:
      ' AppendAllText creates the file when it is missing.
      Dim strLines As String = String.Join(vbCrLf, lines.ToArray())
      If lines.Count > 0 Then
        strLines &= vbCrLf
        If File.Exists(filePath) Then
          ' FileShare.ReadWrite lets the last byte be read while another process holds the file
          ' open for writing.
          Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            If fs.Length > 0 Then
              fs.Seek(-1, SeekOrigin.End)
              ' Byte 10 is a line feed; a file ending in "abc" or in a lone carriage return gets a
              ' CRLF in front of the new lines.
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

  Public Shared Function CopyDirectory(pstrSourceDirectoryPath As String,
                                       pstrDestDirectoryPath As String,
                                       pblnOverwrite As Boolean) As Boolean
    Try
      If Not Directory.Exists(pstrSourceDirectoryPath) Then Return False
      ' Without overwrite, an existing destination is refused here instead of being merged into.
      ' With overwrite, the copy goes into the existing folder and replaces files of the same
      ' name.
      If Not pblnOverwrite AndAlso Directory.Exists(pstrDestDirectoryPath) Then Return False

      Dim strdir As Microsoft.VisualBasic.Devices.Computer = New Microsoft.VisualBasic.Devices.Computer()
      strdir.FileSystem.CopyDirectory(pstrSourceDirectoryPath,
                                      pstrDestDirectoryPath,
                                      pblnOverwrite)
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Shared Function CopyFile(pstrSourceFilePath As String,
                                  pstrDestFilePath As String,
                                  pblnOverwrite As Boolean) As Boolean
    Try
      If Not File.Exists(pstrSourceFilePath) Then Return False
      ' Checked up front so that a refused overwrite returns False without File.Copy raising an
      ' exception.
      If Not pblnOverwrite AndAlso File.Exists(pstrDestFilePath) Then Return False

      File.Copy(pstrSourceFilePath, pstrDestFilePath, pblnOverwrite)
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' An existing directory counts as success; CreateDirectory also creates missing parent folders.
  ''' </summary>
  Public Shared Function CreateDirectory(pstrDir As String) As Boolean
    Try
      If Not Directory.Exists(pstrDir) Then
        Directory.CreateDirectory(pstrDir)
      End If
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Without pbolRecursive a directory that still holds entries cannot be deleted, and the result
  ''' is False.
  ''' </summary>
  Public Shared Function DeleteDirectory(pstrDir As String,
                                         pbolRecursive As Boolean) As Boolean
    Try
      Directory.Delete(pstrDir, pbolRecursive)
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' File.Delete raises no error for a missing file in an existing folder, so such a path still
  ''' returns True.
  ''' </summary>
  Public Shared Function DeleteFile(pstrFilePath As String) As Boolean
    Try
      File.Delete(pstrFilePath)
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' The function value starts as False, so each Exit Function and the Catch return False; only a
  ''' pass with no failed deletion reaches Return True. A file is deleted when its last access time
  ''' is before Now minus maxFileAge, so with 24 hours any file not accessed within the last day
  ''' goes. Read-only is cleared first so the file can be deleted.
  ''' </summary>
  Public Shared Function DeleteObsoleteFilesInDir(dir As String,
                                                  maxFileAge As TimeSpan,
                                                  fileSearchPattern As String,
                                                  ByRef prefstrErrMsg As String) As Boolean
    DeleteObsoleteFilesInDir = False

    prefstrErrMsg = ""
    Try

      If Not Directory.Exists(dir) Then
        prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" + vbCrLf + dir
        Exit Function
      End If

      ' Dateien ermitteln
      Dim lisFiles As IEnumerable(Of String) = Directory.EnumerateFiles(dir, fileSearchPattern)

      Dim datMaxCreationTime As DateTime = DateTime.Now - maxFileAge
      Dim strFilesNotDeleted As String = ""
      For Each strFile As String In lisFiles
        ' Evtl. löschen
        If DateTime.Compare(File.GetLastAccessTime(strFile), datMaxCreationTime) < 0 Then

          ' ReadOnly-Attribut entfernen
          FileHelper.SetFileAttributeReadOnly(strFile, False)

          ' Datei löschen
          If Not FileHelper.DeleteFile(strFile) Then strFilesNotDeleted = strFilesNotDeleted + strFile + "|"
        End If
      Next
      ' Failed paths were collected as "a|b|"; trimming and replacing turn them into "a" and "b"
      ' on separate lines.
      strFilesNotDeleted = strFilesNotDeleted.TrimEnd.TrimEnd("|")
      strFilesNotDeleted = strFilesNotDeleted.Replace("|", vbCrLf)
      If Not String.IsNullOrEmpty(strFilesNotDeleted) Then
        prefstrErrMsg = "Folgende Dateien konnten nicht gelöscht werden:" + vbCrLf + strFilesNotDeleted
        Exit Function
      Else
        prefstrErrMsg = ""
      End If

      Return True

    Catch objException As Exception
      prefstrErrMsg = objException.Message
    End Try

  End Function

  ''' <summary>
  ''' Works like DeleteObsoleteFilesInDir, but compares each subfolder's last write time with the
  ''' cutoff and deletes matching folders together with all their content.
  ''' </summary>
  Public Shared Function DeleteObsoleteFoldersInDir(dir As String,
                                                    maxFolderAge As TimeSpan,
                                                    folderSearchPattern As String,
                                                    ByRef prefstrErrMsg As String) As Boolean
    DeleteObsoleteFoldersInDir = False

    prefstrErrMsg = ""
    Try

      If Not Directory.Exists(dir) Then
        prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" + vbCrLf + dir
        Exit Function
      End If

      ' Verzeichnisse ermitteln
      Dim lisDirs As IEnumerable(Of String) = Directory.EnumerateDirectories(dir, folderSearchPattern)

      Dim datMaxCreationTime As DateTime = DateTime.Now - maxFolderAge
      Dim strDirsNotDeleted As String = ""
      For Each strDir As String In lisDirs
        ' Evtl. löschen
        If DateTime.Compare(Directory.GetLastWriteTime(strDir), datMaxCreationTime) < 0 Then

          ' ReadOnly-Attribut entfernen
          FileHelper.SetFileAttributeReadOnly(strDir, False)
          ' Read-only is cleared only for files directly in the folder; files in deeper subfolders
          ' are not touched before the recursive delete.
          Dim lisFiles As IEnumerable(Of String) = Directory.EnumerateFiles(strDir)
          For Each objFile As String In lisFiles
            ' ReadOnly-Attribut entfernen
            FileHelper.SetFileAttributeReadOnly(objFile, False)
          Next

          ' Verzeichnisse rekursiv löschen
          If Not FileHelper.DeleteDirectory(strDir, True) Then strDirsNotDeleted = strDirsNotDeleted + strDir + "|"
        End If
      Next
      strDirsNotDeleted = strDirsNotDeleted.TrimEnd.TrimEnd("|")
      strDirsNotDeleted = strDirsNotDeleted.Replace("|", vbCrLf)
      If Not String.IsNullOrEmpty(strDirsNotDeleted) Then
        prefstrErrMsg = "Folgende Verzeichnisse konnten nicht gelöscht werden:" + vbCrLf + strDirsNotDeleted
        Exit Function
      Else
        prefstrErrMsg = ""
      End If

      Return True

    Catch objException As Exception
      prefstrErrMsg = objException.Message
    End Try

  End Function

  ''' <summary>
  ''' Recurses into each subfolder when pbolSubFolder is set, counting every subfolder but not pDir
  ''' itself. A folder whose file or subfolder listing fails adds one to plngTotalError and stops
  ''' there. Failures in deeper folders are caught in their own call, so sibling folders are still
  ''' counted.
  ''' </summary>
  Public Shared Sub GetFileAndDirectorySizeOfFolder(pDir As DirectoryInfo,
                                                    pbolSubFolder As Boolean,
                                                    ByRef plngTotalFileSize As Long,
                                                    ByRef plngTotalError As Long,
                                                    ByRef plngTotalFiles As Long,
                                                    ByRef plngTotalDirs As Long)
    Try
      'GetFiles of current folder
      Dim file As FileInfo
      For Each file In pDir.GetFiles()
        Try
          plngTotalFiles = plngTotalFiles + 1
          plngTotalFileSize += file.Length
        Catch
          plngTotalError = plngTotalError + 1
        End Try
      Next

      If pbolSubFolder Then
        'traversal of all sub folder
        'Repeat call to self function to get all files and size including their sub directories
        Dim subDir As DirectoryInfo
        For Each subDir In pDir.GetDirectories()
          plngTotalDirs = plngTotalDirs + 1
          GetFileAndDirectorySizeOfFolder(subDir, pbolSubFolder, plngTotalFileSize, plngTotalError, plngTotalFiles, plngTotalDirs)
        Next
      End If

    Catch
      'Error of this folder & traversal
      plngTotalError = plngTotalError + 1
    End Try
  End Sub

  Public Shared Function GetFileVersion(pstrFilePath As String) As String
    Dim strFileVersion As String = ""
    Try
      If Not File.Exists(pstrFilePath) Then Return strFileVersion
      Dim fvi As FileVersionInfo = FileVersionInfo.GetVersionInfo(pstrFilePath)
      strFileVersion = fvi.FileMajorPart.ToString() + "." + fvi.FileMinorPart.ToString() + "." + fvi.FileBuildPart.ToString() + "." + fvi.FilePrivatePart.ToString()

    Catch ex As Exception

    End Try

    Return strFileVersion
  End Function

  Public Shared Function MoveFile(sourceFilePath As String,
                                  destFilePath As String) As Boolean
    Try
      If Not File.Exists(sourceFilePath) Then Return False

      ' File.Move raises an error when the destination already exists, and that error is returned
      ' as False.
      File.Move(sourceFilePath, destFilePath)
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Shared Function ReadAllLines(filePath As String,
                                      ByRef outLines As List(Of String)) As Boolean
    ' Assigned before the Try so that the caller gets an empty list, never Nothing, on any
    ' failure.
    outLines = New List(Of String)
    Try
      If Not File.Exists(filePath) Then Return False

      outLines = File.ReadAllLines(filePath).ToList
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Shared Function ReadAllText(pstrFilePath As String,
                                     ByRef pstrOutText As String) As Boolean
    pstrOutText = ""
    Try
      If Not File.Exists(pstrFilePath) Then Return False

      pstrOutText = File.ReadAllText(pstrFilePath)
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Shared Function RemoveFileAttributes(pstrFilePath As String,
                                              pFileAttributes As FileAttributes) As Boolean
    Try
      ' File.Exists is false for a directory path, so this method and SetFileAttributes return
      ' False for folders.
      If Not File.Exists(pstrFilePath) Then Return False

      Dim fatOld As FileAttributes = File.GetAttributes(pstrFilePath)
      ' There is nothing to remove when none of the requested bits are set. Example: ReadOnly Or
      ' Archive with ReadOnly removed leaves Archive.
      If (fatOld And pFileAttributes) = 0 Then Return True

      ' Gesetztes Attribut entfernen
      File.SetAttributes(pstrFilePath, fatOld And (Not pFileAttributes))
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Shared Function SetFileAttributeHidden(pstrFilePath As String,
                                                pbolHidden As Boolean) As Boolean
    If pbolHidden Then
      Return SetFileAttributes(pstrFilePath, FileAttributes.Hidden)
    Else
      Return RemoveFileAttributes(pstrFilePath, FileAttributes.Hidden)
    End If
  End Function

  Public Shared Function SetFileAttributeReadOnly(pstrFilePath As String,
                                                  pbolReadOnly As Boolean) As Boolean
    If pbolReadOnly Then
      Return SetFileAttributes(pstrFilePath, FileAttributes.ReadOnly)
    Else
      Return RemoveFileAttributes(pstrFilePath, FileAttributes.ReadOnly)
    End If

  End Function

  Public Shared Function SetFileAttributes(pstrFilePath As String,
                                           pFileAttributes As FileAttributes) As Boolean
    Try
      If Not File.Exists(pstrFilePath) Then Return False

      Dim fatOld As FileAttributes = File.GetAttributes(pstrFilePath)
      ' The work is already done when every requested bit is set; otherwise the bits are ORed in
      ' and the other bits are kept.
      If (fatOld And pFileAttributes) = pFileAttributes Then Return True

      ' Neues Attribut hinzufügen (oder)
      File.SetAttributes(pstrFilePath, fatOld Or pFileAttributes)
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Walks all files of all subfolders. A file whose attribute could not be changed goes into
  ''' plisNotSet and the loop continues, so True only means the listing succeeded. False comes only
  ''' when listing the files throws, before any attribute is changed.
  ''' </summary>
  Public Shared Function SetFileAttributesHiddenInDir(pstrPath As String,
                                                      pbolHidden As Boolean,
                                                      ByRef plisNotSet As List(Of String)) As Boolean
    plisNotSet = New List(Of String)
    Try
      Dim blnOK As Boolean = False
      Dim objComputer As New Devices.Computer
      For Each objFile As String In objComputer.FileSystem.GetFiles(pstrPath,
                                                    FileIO.SearchOption.SearchAllSubDirectories,
                                                    "*.*")
        ' Datei als Versteckt markieren oder das Attribut entfernen
        If pbolHidden Then
          blnOK = FileHelper.SetFileAttributes(objFile, FileAttributes.Hidden)
        Else
          blnOK = FileHelper.RemoveFileAttributes(objFile, FileAttributes.Hidden)
        End If
        If Not blnOK Then plisNotSet.Add(objFile)

      Next
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Same walk as SetFileAttributesHiddenInDir, applied to the read-only attribute.
  ''' </summary>
  Public Shared Function SetFileAttributesReadOnlyInDir(pstrPath As String,
                                                        pbolReadOnly As Boolean,
                                                        ByRef plisNotSet As List(Of String)) As Boolean
    plisNotSet = New List(Of String)
    Try
      Dim blnOK As Boolean = False
      Dim objComputer As New Devices.Computer
      For Each objFile As String In objComputer.FileSystem.GetFiles(pstrPath,
                                                    FileIO.SearchOption.SearchAllSubDirectories,
                                                    "*.*")
        ' Datei als Read-Only markieren oder das Attribut entfernen
        If pbolReadOnly Then
          blnOK = FileHelper.SetFileAttributes(objFile, FileAttributes.ReadOnly)
        Else
          blnOK = FileHelper.RemoveFileAttributes(objFile, FileAttributes.ReadOnly)
        End If
        If Not blnOK Then plisNotSet.Add(objFile)

      Next
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Shared Function WriteAllText(filePath As String,
                                      fileText As String) As Boolean
    Try
      ' Read-only is cleared so that an existing read-only file can be overwritten. For a new file
      ' this call returns False, which is ignored, and WriteAllText creates the file.
      SetFileAttributeReadOnly(filePath, False)
      System.IO.File.WriteAllText(filePath, fileText)
      Return True

    Catch ex As Exception
      Return False
    End Try
  End Function

End Class
End Namespace
