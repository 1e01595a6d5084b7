' Wraps common file and directory operations so they report success as a Boolean or an error text
' instead of throwing. Most methods check that the path exists first and turn any exception into
' False. The cleanup methods build on DeleteFile, DeleteDirectory and the attribute helpers: they
' clear read-only flags before deleting and gather the paths that failed into a German message.
' The attribute setters read the current attributes and write only when the requested bits differ.
Imports System.IO

Namespace Common.VB.Classes

Public Class FileHelper

  Public Sub New()
  End Sub

  ''' <summary>
  ''' Every line, including the last, gets a trailing newline, so repeated calls append cleanly.
  ''' AppendAllText creates a missing file. An empty list appends nothing, and a null list throws
  ''' inside the Try and returns False.
  ''' </summary>
  Public Shared Function AppendAllLines(filePath As String, lines As List(Of String)) As Boolean
    Try
      Dim strTextBlock As String = String.Join("", lines.ConvertAll(Function(l) l & vbNewLine).ToArray())
      System.IO.File.AppendAllText(filePath, strTextBlock)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Returns False without copying when the source is missing, or when overwrite is off and the
  ''' destination folder exists at all, even without conflicting files. With overwrite on, the copy
  ''' merges into an existing destination and replaces files of the same name.
  ''' </summary>
  Public Shared Function CopyDirectory(ByVal pstrSourceDirectoryPath As String, ByVal pstrDestDirectoryPath As String, ByVal pblnOverwrite As Boolean) As Boolean
    Try
      If Directory.Exists(pstrSourceDirectoryPath) = False Then Return False
      If pblnOverwrite = False AndAlso Directory.Exists(pstrDestDirectoryPath) Then Return False

      Dim mycomp As New Microsoft.VisualBasic.Devices.Computer
      mycomp.FileSystem.CopyDirectory(pstrSourceDirectoryPath, pstrDestDirectoryPath, pblnOverwrite)

      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Uses the same checks as CopyDirectory. A missing destination folder still makes File.Copy
  ''' throw, which returns False.
  ''' </summary>
  Public Shared Function CopyFile(ByVal pstrSourceFilePath As String, ByVal pstrDestFilePath As String, ByVal pblnOverwrite As Boolean) As Boolean
    Try
      If File.Exists(pstrSourceFilePath) = False Then Return False
      If pblnOverwrite = False AndAlso File.Exists(pstrDestFilePath) Then Return False

      System.IO.File.Copy(pstrSourceFilePath, pstrDestFilePath, pblnOverwrite)

      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' An existing folder counts as success. CreateDirectory also creates missing parent folders.
  ''' </summary>
  Public Shared Function CreateDirectory(ByVal pstrDir As String) As Boolean
    Try
      If Directory.Exists(pstrDir) Then Return True

      Directory.CreateDirectory(pstrDir)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Deleting a non-empty folder without pbolRecursive throws and returns False.
  ''' </summary>
  Public Shared Function DeleteDirectory(ByVal pstrDir As String, ByVal pbolRecursive As Boolean) As Boolean
    Try
      Directory.Delete(pstrDir, pbolRecursive)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' File.Delete does not throw for a missing file in an existing folder, so that case returns
  ''' True.
  ''' </summary>
  Public Shared Function DeleteFile(ByVal pstrFilePath As String) As Boolean
    Try
      File.Delete(pstrFilePath)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Deletes the matching files whose last access time is older than now minus maxFileAge. For
  ''' example, with 7 days and a run at noon on day 10, a file last accessed at 11:59 on day 3 is
  ''' removed. Returns True only when every candidate was deleted; otherwise prefstrErrMsg lists the
  ''' failures, one per line, or holds the exception message.
  ''' </summary>
  Public Shared Function DeleteObsoleteFilesInDir(ByVal dir As String, ByVal maxFileAge As TimeSpan, ByVal fileSearchPattern As String, ByRef prefstrErrMsg As String) As Boolean
    Dim bolRet As Boolean = False
    prefstrErrMsg = ""

    Try
      If Not Directory.Exists(dir) Then
        prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" & vbNewLine & dir
        Return bolRet
      End If
      Dim listFilePaths As IEnumerable(Of String) = Directory.EnumerateFiles(dir, fileSearchPattern)
      Dim dateNow As Date = Date.Now
      Dim minFileAccessDate As Date = dateNow - maxFileAge
      Dim strUnableToDeleteFiles As String = ""
      For Each filePath As String In listFilePaths
        Dim lastAccessDate As Date = File.GetLastAccessTime(filePath)
        If lastAccessDate < minFileAccessDate Then
          ' A read-only flag would make the delete fail, so it is cleared first.
          FileHelper.SetFileAttributeReadOnly(filePath, False)
          If Not FileHelper.DeleteFile(filePath) Then strUnableToDeleteFiles &= filePath & "|"
        End If
      Next

      ' Drops the trailing separator before the "|" marks become line breaks.
      strUnableToDeleteFiles = strUnableToDeleteFiles.TrimEnd().TrimEnd("|")
      strUnableToDeleteFiles = strUnableToDeleteFiles.Replace("|", vbNewLine)
      If Not String.IsNullOrEmpty(strUnableToDeleteFiles) Then
        prefstrErrMsg = "Folgende Dateien konnten nicht gelöscht werden:" & vbNewLine & strUnableToDeleteFiles
        Return bolRet
      End If

      prefstrErrMsg = ""
      bolRet = True
    Catch ex As Exception
      prefstrErrMsg = ex.Message
    End Try

    Return bolRet
  End Function

  ''' <summary>
  ''' Works like DeleteObsoleteFilesInDir, but the age comes from the last write time of each folder
  ''' itself, not from the files inside it.
  ''' </summary>
  Public Shared Function DeleteObsoleteFoldersInDir(ByVal dir As String, ByVal maxFolderAge As TimeSpan, ByVal folderSearchPattern As String, ByRef prefstrErrMsg As String) As Boolean
    Dim bolRet As Boolean = False
    prefstrErrMsg = ""

    Try
      If Not Directory.Exists(dir) Then
        prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" & vbNewLine & dir
        Return bolRet
      End If
      Dim listFolderPaths As IEnumerable(Of String) = Directory.EnumerateDirectories(dir, folderSearchPattern)
      Dim dateNow As Date = Date.Now
      Dim minFolderAccessDate As Date = dateNow - maxFolderAge
      Dim strUnableToDeleteFolders As String = ""
      For Each folderPath As String In listFolderPaths
        Dim lastAccessDate As Date = Directory.GetLastWriteTime(folderPath)
        If lastAccessDate < minFolderAccessDate Then
          ' Every nested entry loses its read-only flag too, so the recursive delete does not stop
          ' at a protected file.
          FileHelper.ClearReadOnlyAttribute(folderPath)
          Dim listFilePaths As IEnumerable(Of String) = Directory.EnumerateFileSystemEntries(folderPath, "*", SearchOption.AllDirectories)
          For Each filePath As String In listFilePaths
            FileHelper.ClearReadOnlyAttribute(filePath)
          Next
          If Not FileHelper.DeleteDirectory(folderPath, True) Then strUnableToDeleteFolders &= folderPath & "|"
        End If
      Next

      strUnableToDeleteFolders = strUnableToDeleteFolders.TrimEnd().TrimEnd("|")
      strUnableToDeleteFolders = strUnableToDeleteFolders.Replace("|", vbNewLine)
      If Not String.IsNullOrEmpty(strUnableToDeleteFolders) Then
        prefstrErrMsg = "Folgende Verzeichnisse konnten nicht gelöscht werden:" & vbNewLine & strUnableToDeleteFolders
        Return bolRet
      End If

      prefstrErrMsg = ""
      bolRet = True
    Catch ex As Exception
      prefstrErrMsg = ex.Message
    End Try

    Return bolRet
  End Function

  ''' <summary>
  ''' Adds to the ByRef counters without resetting them, so callers must start them at 0.
  ''' plngTotalDirs counts subfolders only, not pDir. A folder that cannot be listed adds one error,
  ''' and the rest of its work, including its subfolders, is skipped.
  ''' </summary>
  Public Shared Sub GetFileAndDirectorySizeOfFolder(ByVal pDir As DirectoryInfo, ByVal pbolSubFolder As Boolean, ByRef plngTotalFileSize As Long, ByRef plngTotalError As Long, ByRef plngTotalFiles As Long, ByRef plngTotalDirs As Long)
    Try
      'Add file sizes.
      Dim filInfo As FileInfo
      For Each filInfo In pDir.GetFiles()
        Try
          ' The file is counted before its size is read, so a failing file counts both as a file
          ' and as an error.
          plngTotalFiles += 1
          plngTotalFileSize += filInfo.Length()
        Catch ex As Exception
          plngTotalError += 1
        End Try
      Next

      'Aufruf für jeden Unterordner (rekursiv)
      If pbolSubFolder = True Then
        Dim dirInfo As DirectoryInfo
        For Each dirInfo In pDir.GetDirectories()
          plngTotalDirs += 1
          GetFileAndDirectorySizeOfFolder(dirInfo, pbolSubFolder, plngTotalFileSize, plngTotalError, plngTotalFiles, plngTotalDirs)
        Next
      End If

    Catch ex As Exception
      plngTotalError += 1
    End Try
  End Sub

  Public Shared Function GetFileVersion(ByVal pstrFilePath As String) As String
    Dim strVersion As String = ""

    Try
      ' Exit Try skips the version read, so the empty string is returned.
      If Not IO.File.Exists(pstrFilePath) Then Exit Try
      Dim infoVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(pstrFilePath)
      strVersion = infoVersion.FileMajorPart.ToString & "." & infoVersion.FileMinorPart.ToString & "." & infoVersion.FileBuildPart.ToString & "." & infoVersion.FilePrivatePart.ToString
    Catch ex As Exception
    End Try

    Return strVersion
  End Function

  Public Shared Function MoveFile(sourceFilePath As String, destFilePath As String) As Boolean
    Try
      If Not IO.File.Exists(sourceFilePath) Then Return False

      ' File.Move throws when the destination exists, so nothing is overwritten and False is
      ' returned.
      IO.File.Move(sourceFilePath, destFilePath)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Shared Function ReadAllLines(filePath As String, ByRef outLines As List(Of String)) As Boolean
    ' Set before the Try, so on failure callers receive an empty list and never Nothing.
    outLines = New List(Of String)()
    Try
      If Not IO.File.Exists(filePath) Then Return False
      outLines = IO.File.ReadAllLines(filePath).ToList()
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Shared Function ReadAllText(ByVal pstrFilePath As String, ByRef pstrOutText As String) As Boolean
    pstrOutText = ""

    Try
      If Not IO.File.Exists(pstrFilePath) Then Return False
      pstrOutText = IO.File.ReadAllText(pstrFilePath)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Clears only the requested bits and leaves the others alone. If none of them are set, nothing
  ''' is written and True is returned.
  ''' </summary>
  Public Shared Function RemoveFileAttributes(ByVal pstrFilePath As String, ByVal pFileAttributes As FileAttributes) As Boolean
    Try
      If Not File.Exists(pstrFilePath) Then Return False

      Dim attrFile As FileAttributes = File.GetAttributes(pstrFilePath)
      If ((attrFile And pFileAttributes) = 0) Then Return True  'bereits nicht gesetzt

      ' For example, ReadOnly|Archive (1|32 = 33) with ReadOnly removed gives 32.
      File.SetAttributes(pstrFilePath, (CInt(attrFile) And Not CInt(pFileAttributes)))

      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Shared Function SetFileAttributeHidden(ByVal pstrFilePath As String, ByVal pbolHidden As Boolean) As Boolean
    If pbolHidden Then
      Return SetFileAttributes(pstrFilePath, FileAttributes.Hidden)
    Else
      Return RemoveFileAttributes(pstrFilePath, FileAttributes.Hidden)
    End If
  End Function

  Public Shared Function SetFileAttributeReadOnly(ByVal pstrFilePath As String, ByVal pbolReadOnly As Boolean) As Boolean
    If pbolReadOnly Then
      Return SetFileAttributes(pstrFilePath, FileAttributes.ReadOnly)
    Else
      Return RemoveFileAttributes(pstrFilePath, FileAttributes.ReadOnly)
    End If
  End Function

  Public Shared Function SetFileAttributes(ByVal pstrFilePath As String, ByVal pFileAttributes As FileAttributes) As Boolean
    Try
      If Not File.Exists(pstrFilePath) Then Return False

      Dim attrFile As FileAttributes = File.GetAttributes(pstrFilePath)
      ' The write is skipped only when all requested bits are present; if only some are, the
      ' missing ones are added.
      If ((attrFile And pFileAttributes) = pFileAttributes) Then Return True  'bereits gesetzt

      File.SetAttributes(pstrFilePath, (attrFile Or pFileAttributes))

      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Sets or clears Hidden on every file below pstrPath, through all subfolders; the folders
  ''' themselves keep their attributes. Files that could not be changed go into plisNotSet, yet the
  ''' method still returns True. It returns False only when the listing fails.
  ''' </summary>
  Public Shared Function SetFileAttributesHiddenInDir(ByVal pstrPath As String, ByVal pbolHidden As Boolean, ByRef plisNotSet As List(Of String)) As Boolean
    plisNotSet = New List(Of String)

    Try
      Dim blnErr As Boolean = False
      Dim objComputer As New Microsoft.VisualBasic.Devices.Computer
      For Each strFile As String In objComputer.FileSystem.GetFiles(pstrPath, FileIO.SearchOption.SearchAllSubDirectories, "*.*")
        If pbolHidden Then
          blnErr = FileHelper.SetFileAttributes(strFile, FileAttributes.Hidden)
        Else
          blnErr = FileHelper.RemoveFileAttributes(strFile, FileAttributes.Hidden)
        End If
        If blnErr = False Then plisNotSet.Add(strFile)
      Next

      Return True
    Catch ex As Exception
      'SilentErr
      Return False
    End Try
  End Function

  Public Shared Function SetFileAttributesReadOnlyInDir(ByVal pstrPath As String, ByVal pbolReadOnly As Boolean, ByRef plisNotSet As List(Of String)) As Boolean
    plisNotSet = New List(Of String)

    Try
      Dim blnErr As Boolean = False
      Dim objComputer As New Microsoft.VisualBasic.Devices.Computer
      ' "*.*" matches every file; the per-file result decides whether the path goes into
      ' plisNotSet.
      For Each strFile As String In objComputer.FileSystem.GetFiles(pstrPath, FileIO.SearchOption.SearchAllSubDirectories, "*.*")
        If pbolReadOnly Then
          blnErr = FileHelper.SetFileAttributes(strFile, FileAttributes.ReadOnly)
        Else
          blnErr = FileHelper.RemoveFileAttributes(strFile, FileAttributes.ReadOnly)
        End If
        If blnErr = False Then plisNotSet.Add(strFile)
      Next

      Return True
    Catch ex As Exception
      'SilentErr
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Read-only is cleared first so a protected file can be overwritten. For a new file, that call
  ''' returns False, which is ignored, and WriteAllText then creates the file.
  ''' </summary>
  Public Shared Function WriteAllText(ByVal filePath As String, ByVal fileText As String) As Boolean
    Try
      SetFileAttributeReadOnly(filePath, False)
      IO.File.WriteAllText(filePath, fileText)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' File.GetAttributes accepts both files and folders, so both are handled here. Errors are
  ''' swallowed so one entry that cannot be changed does not stop the cleanup.
  ''' </summary>
  Private Shared Sub ClearReadOnlyAttribute(ByVal path As String)
    Try
      File.SetAttributes(path, File.GetAttributes(path) And Not FileAttributes.ReadOnly)
    Catch ex As Exception
    End Try
  End Sub

End Class

End Namespace
