Namespace Common.VB.Classes
	''' <summary>
	''' Wraps file and folder operations so that failures come back as False or as error text
	''' instead of exceptions.
	''' </summary>
	Public Class FileHelper

		''' <summary>
		''' Fügt mehrere Zeile an eine bestehende Datei an
		''' </summary>
		Public Shared Function AppendAllLines(filePath As String, lines As List(Of String)) As Boolean

			Try
				' Lines are joined with CRLF and each ends with a line break; a missing break at the
				' end of the existing file is added first, so the next append starts on a new line.
				' For example, "a" and "b" append "a" CRLF "b" CRLF. A missing file is created.
				Dim content As String = String.Join(ControlChars.CrLf, lines.ToArray)
				If lines.Count > 0 Then
					content &= ControlChars.CrLf
					If IO.File.Exists(filePath) Then
						Using fs As New IO.FileStream(filePath, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
							If fs.Length > 0 Then
								fs.Seek(-1, IO.SeekOrigin.End)
								If fs.ReadByte() <> 10 Then content = ControlChars.CrLf & content
							End If
						End Using
					End If
				End If
				IO.File.AppendAllText(filePath, content)
				Return True
			Catch ex As Exception
				Return False
			End Try

		End Function

		''' <summary>
		''' Kopieren eines Ordners
		''' </summary>
		Public Shared Function CopyDirectory(pstrSourceDirectoryPath As String, pstrDestDirectoryPath As String, pblnOverwrite As Boolean) As Boolean
			Try
				If Not IO.Directory.Exists(pstrSourceDirectoryPath) Then
					Return False
				ElseIf (Not pblnOverwrite AndAlso IO.Directory.Exists(pstrDestDirectoryPath)) Then
					Return False
				Else
					Dim fs As New Microsoft.VisualBasic.Devices.Computer
					fs.FileSystem.CopyDirectory(pstrSourceDirectoryPath, pstrDestDirectoryPath, pblnOverwrite)
					Return True
				End If
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Kopieren einer Datei
		''' </summary>
		Public Shared Function CopyFile(pstrSourceFilePath As String, pstrDestFilePath As String, pblnOverwrite As Boolean) As Boolean
			Try
				If Not IO.File.Exists(pstrSourceFilePath) Then
					Return False
				ElseIf (Not pblnOverwrite AndAlso IO.File.Exists(pstrDestFilePath)) Then
					Return False
				Else
					IO.File.Copy(pstrSourceFilePath, pstrDestFilePath, pblnOverwrite)
					Return True
				End If
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Erstellt ein Verzeichnis
		''' </summary>
		Public Shared Function CreateDirectory(pstrDir As String) As Boolean
			Try
				If IO.Directory.Exists(pstrDir) Then
					Return True
				Else
					IO.Directory.CreateDirectory(pstrDir)
					Return True
				End If
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Löschen eines Verzeichnis
		''' </summary>
		Public Shared Function DeleteDirectory(pstrDir As String, pbolRecursive As Boolean) As Boolean
			Try
				' Without pbolRecursive a non-empty folder cannot be deleted, and False is
				' returned.
				IO.Directory.Delete(pstrDir, pbolRecursive)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Löscht eine Datei
		''' </summary>
		Public Shared Function DeleteFile(pstrFilePath As String) As Boolean
			Try
				' File.Delete does not throw for a missing file, so this returns True in that
				' case. A read-only file throws and gives False.
				IO.File.Delete(pstrFilePath)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Löscht alle veralteten Dateien in einem Verzeichnis
		''' </summary>
		Public Shared Function DeleteObsoleteFilesInDir(dir As String, maxFileAge As TimeSpan, fileSearchPattern As String,
			ByRef prefstrErrMsg As String) As Boolean

			' True only when every matching file older than the limit was deleted. Files deleted
			' before a later failure stay deleted. Only the top level of dir is searched.
			Dim retBool As Boolean = False

			prefstrErrMsg = ""
			Try
				If Not IO.Directory.Exists(dir) Then
					prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" & vbCrLf & dir
					Exit Function
				End If
				Dim allFiles = IO.Directory.EnumerateFiles(dir, fileSearchPattern)
				' Example: a maxFileAge of 7 days deletes files last accessed more than 7 days
				' before now.
				Dim maxFileAgeDateTime As DateTime = DateTime.Now - maxFileAge
				Dim failedFiles As String = ""
				For Each file In allFiles
					' Age is measured by last access time here, whereas the folder cleanup uses
					' last write time.
					If IO.File.GetLastAccessTime(file) < maxFileAgeDateTime Then
						' ReadOnly is cleared first because File.Delete refuses read-only files.
						FileHelper.SetFileAttributeReadOnly(file, False)
						If Not FileHelper.DeleteFile(file) Then
							' Paths are collected with "|" as separator, which cannot occur in a
							' Windows path. Below, they are turned into one path per line.
							failedFiles &= file & "|"
						End If
					End If
				Next
				failedFiles = failedFiles.TrimEnd().TrimEnd("|"c)
				failedFiles = failedFiles.Replace("|", vbCrLf)
				If Not String.IsNullOrEmpty(failedFiles) Then
					prefstrErrMsg = "Folgende Dateien konnten nicht gelöscht werden:" & vbCrLf & failedFiles
					Exit Function
				End If
				prefstrErrMsg = ""
				retBool = True
			Catch ex As Exception
				prefstrErrMsg = ex.Message
			End Try

			Return retBool
		End Function

		''' <summary>
		''' Löscht alle veralteten Unterverzeichnisse in einem Verzeichnis
		''' </summary>
		Public Shared Function DeleteObsoleteFoldersInDir(dir As String, maxFolderAge As TimeSpan, folderSearchPattern As String,
			ByRef prefstrErrMsg As String) As Boolean

			' Same result rules as DeleteObsoleteFilesInDir, applied to the direct subfolders of
			' dir.
			Dim retBool As Boolean = False

			prefstrErrMsg = ""
			Try
				If Not IO.Directory.Exists(dir) Then
					prefstrErrMsg = "Folgendes Verzeichnis wurde nicht gefunden:" & vbCrLf & dir
					Exit Function
				End If
				' alle Unterverzeichnisse durchsuchen
				Dim allFolders = IO.Directory.EnumerateDirectories(dir, folderSearchPattern)
				Dim maxFolderAgeDateTime As DateTime = DateTime.Now - maxFolderAge
				Dim failedFiles As String = ""
				For Each folder In allFolders
					' Age is the last write time of the folder itself, not of its contents.
					If IO.Directory.GetLastWriteTime(folder) < maxFolderAgeDateTime Then
						Try
							IO.File.SetAttributes(folder, IO.File.GetAttributes(folder) And Not IO.FileAttributes.ReadOnly)
						Catch ex As Exception
						End Try
						' Only files directly in the folder get ReadOnly cleared. A read-only file
						' in a deeper subfolder can make the recursive delete fail, and the folder
						' is then listed as failed.
						Dim allFiles = IO.Directory.EnumerateFiles(folder)
						For Each file In allFiles
							FileHelper.SetFileAttributeReadOnly(file, False)
						Next
						If Not FileHelper.DeleteDirectory(folder, True) Then
							failedFiles &= folder & "|"
						End If
					End If
				Next
				failedFiles = failedFiles.TrimEnd().TrimEnd("|"c)
				failedFiles = failedFiles.Replace("|", vbCrLf)
				If Not String.IsNullOrEmpty(failedFiles) Then
					prefstrErrMsg = "Folgende Verzeichnisse konnten nicht gelöscht werden:" & vbCrLf & failedFiles
					Exit Function
				End If
				prefstrErrMsg = ""
				retBool = True
			Catch ex As Exception
				prefstrErrMsg = ex.Message
			End Try

			Return retBool
		End Function

		''' <summary>
		''' Errechnet Dateianzahl und Verzeichnisgrösse eines Ordners
		''' </summary>
		Public Shared Sub GetFileAndDirectorySizeOfFolder(pDir As IO.DirectoryInfo, pbolSubFolder As Boolean, ByRef plngTotalFileSize As Long, ByRef plngTotalError As Long, ByRef plngTotalFiles As Long, ByRef plngTotalDirs As Long)

			' The counters are added to and never reset, so the caller must start them at zero.
			' plngTotalDirs counts subfolders only, not pDir itself.
			Try

				For Each objFile As IO.FileInfo In pDir.GetFiles
					Try

						plngTotalFiles += 1
						plngTotalFileSize += objFile.Length

					Catch ex As Exception
						' A file that fails counts as one error and the loop continues.
						plngTotalError += 1
					End Try
				Next

				If pbolSubFolder = True Then
					For Each objDir As IO.DirectoryInfo In pDir.GetDirectories
						plngTotalDirs += 1
						GetFileAndDirectorySizeOfFolder(objDir, pbolSubFolder, plngTotalFileSize, plngTotalError, plngTotalFiles, plngTotalDirs)
					Next
				End If

			Catch ex As Exception
				' A folder that cannot be listed counts as one error, and its remaining files and
				' subfolders are skipped.
				plngTotalError += 1
			End Try

		End Sub

		''' <summary>
		''' Retourniert die Dateiversion
		''' </summary>
		Public Shared Function GetFileVersion(pstrFilePath As String) As String

			Dim strReturn As String = ""
			Try
				If Not IO.File.Exists(pstrFilePath) Then
					Return strReturn
				Else

					Dim oFileVersion As System.Diagnostics.FileVersionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(pstrFilePath)

					strReturn = oFileVersion.FileMajorPart.ToString & "." & oFileVersion.FileMinorPart.ToString & "." & oFileVersion.FileBuildPart.ToString & "." & oFileVersion.FilePrivatePart.ToString

				End If
			Catch ex As Exception
			End Try

			Return strReturn
		End Function

		''' <summary>
		''' Verschieben einer Datei
		''' </summary>
		Public Shared Function MoveFile(sourceFilePath As String, destFilePath As String) As Boolean
			Try
				If Not IO.File.Exists(sourceFilePath) Then
					Return False
				Else
					' File.Move throws when the destination exists, so an existing target yields
					' False.
					IO.File.Move(sourceFilePath, destFilePath)
					Return True
				End If
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Lesen einer Datei und Rückgabe als Aray von Strings
		''' </summary>
		Public Shared Function ReadAllLines(filePath As String, ByRef outLines As List(Of String)) As Boolean
			' outLines is never Nothing and stays empty on failure.
			outLines = New List(Of String)

			Try
				If Not IO.File.Exists(filePath) Then
					Return False
				Else
					outLines = IO.File.ReadAllLines(filePath).ToList
					Return True
				End If
			Catch ex As Exception
				Return False
			End Try

		End Function

		''' <summary>
		''' Lesen einer Datei in einen String
		''' </summary>
		Public Shared Function ReadAllText(ByVal pstrFilePath As String, ByRef pstrOutText As String) As Boolean
			' pstrOutText is "" on every failure.
			pstrOutText = ""
			Try
				If Not IO.File.Exists(pstrFilePath) Then
					Return False
				Else
					pstrOutText = IO.File.ReadAllText(pstrFilePath)
					Return True
				End If
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Löschen bestimmter Dateiattribute
		''' </summary>
		Public Shared Function RemoveFileAttributes(pstrFilePath As String, pFileAttributes As System.IO.FileAttributes) As Boolean
			Try
				If Not System.IO.File.Exists(pstrFilePath) Then
					Return False
				End If

				Dim attributes As System.IO.FileAttributes = System.IO.File.GetAttributes(pstrFilePath)
				' Returns True when none of the given bits is set. If only some are set, they are
				' cleared below. Example: ReadOnly|Archive minus ReadOnly leaves Archive.
				If (attributes And pFileAttributes) = 0 Then
					' attribute not set
					Return True
				End If

				' now set the flags without the given attributes
				System.IO.File.SetAttributes(pstrFilePath, (attributes And Not pFileAttributes))
				Return True

			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Datei verstecken/sichtbar machen
		''' </summary>
		''' <param name="pstrFilePath">Pfad zur Datei</param>
		''' <param name="pbolHidden">Hiddenflag true=verstecken, false=sichtbar machen</param>
		Public Shared Function SetFileAttributeHidden(pstrFilePath As String, pbolHidden As Boolean) As Boolean
			If pbolHidden Then
				Return SetFileAttributes(pstrFilePath, System.IO.FileAttributes.Hidden)
			Else
				Return RemoveFileAttributes(pstrFilePath, System.IO.FileAttributes.Hidden)
			End If
		End Function

		''' <summary>
		''' Datei schreibgeschützt/änderbar machen
		''' </summary>
		''' <param name="pstrFilePath">Pfad zur Datei</param>
		''' <param name="pbolReadOnly">ReadOnlyflag true=schreibgeschützt, false=änderbar</param>
		Public Shared Function SetFileAttributeReadOnly(pstrFilePath As String, pbolReadOnly As Boolean) As Boolean
			If pbolReadOnly Then
				Return SetFileAttributes(pstrFilePath, System.IO.FileAttributes.ReadOnly)
			Else
				Return RemoveFileAttributes(pstrFilePath, System.IO.FileAttributes.ReadOnly)
			End If
		End Function

		''' <summary>
		''' Dateiattribute setzen
		''' </summary>
		''' <param name="pstrFilePath">Pfad zur Datei</param>
		''' <param name="pFileAttributes">Kombination von Dateiattributen, kann durch verknüpfung mehrer FileAttributes erzeugt werden</param>
		Public Shared Function SetFileAttributes(pstrFilePath As String, pFileAttributes As System.IO.FileAttributes) As Boolean
			Try
				If Not IO.File.Exists(pstrFilePath) Then
					Return False
				End If

				Dim attributes As IO.FileAttributes = IO.File.GetAttributes(pstrFilePath)
				' The write is skipped only when all given bits are already set. Example: Archive
				' plus Hidden gives Archive|Hidden.
				If (attributes And pFileAttributes) = pFileAttributes Then
					' attribute already set
					Return True
				End If

				' FileAttribute hinzufügen, andere Flags werden nicht verändert
				IO.File.SetAttributes(pstrFilePath, attributes Or pFileAttributes)
				Return True

			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Versteckt bzw. macht sichtbar alle Dateien in einem Verzeichnis und Unterverzeichnis
		''' </summary>
		''' <param name="pstrPath">Pfad für den Ordner für die Operation</param>
		''' <param name="pbolHidden">Flag ob die Dateien versteckt/sichtbar gemacht werden, true=verstecken, false=sichtbar machen</param>
		''' <param name="plisNotSet">enthält am Ende all jene Dateien; die nicht versteckt/sichtbar gemacht werden konnten</param>
		Public Shared Function SetFileAttributesHiddenInDir(pstrPath As String, pbolHidden As Boolean, ByRef plisNotSet As List(Of String)) As Boolean
			plisNotSet = New List(Of String)
			Try
				Dim bolSuccess As Boolean = False
				Dim pc As New Microsoft.VisualBasic.Devices.Computer

				' Walks the whole tree. The result is True even when some files failed, so callers
				' must check plisNotSet. A missing folder throws and gives False.
				For Each file As String In pc.FileSystem.GetFiles(pstrPath, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, "*.*")
					If pbolHidden Then
						bolSuccess = SetFileAttributes(file, System.IO.FileAttributes.Hidden)
					Else
						bolSuccess = RemoveFileAttributes(file, System.IO.FileAttributes.Hidden)
					End If
					If Not bolSuccess Then
						plisNotSet.Add(file)
					End If
				Next

				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Setzt alle Dateien in einem Verzeichnis auf schreibgeschützt oder lesend/schreibend
		''' </summary>
		''' <param name="pstrPath">Pfad für den Ordner für die Operation</param>
		''' <param name="pbolReadOnly">Flag ob die Dateien schreibgeschützt oder lesend/schreibend gemacht werden</param>
		''' <param name="plisNotSet">enthält am Ende all jene Dateien; die nicht auf schreibgeschützt/lesend/schreibend gesetzt werden konnten</param>
		Public Shared Function SetFileAttributesReadOnlyInDir(pstrPath As String, pbolReadOnly As Boolean, ByRef plisNotSet As List(Of String)) As Boolean
			plisNotSet = New List(Of String)
			Try
				Dim bolSuccess As Boolean = False
				Dim pc As New Microsoft.VisualBasic.Devices.Computer

				' Same rules as SetFileAttributesHiddenInDir: True does not mean every file was
				' changed.
				For Each file As String In pc.FileSystem.GetFiles(pstrPath, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, "*.*")
					If pbolReadOnly Then
						bolSuccess = SetFileAttributes(file, System.IO.FileAttributes.ReadOnly)
					Else
						bolSuccess = RemoveFileAttributes(file, System.IO.FileAttributes.ReadOnly)
					End If
					If Not bolSuccess Then
						plisNotSet.Add(file)
					End If
				Next

				Return True

			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Schreiben einer Datei
		''' </summary>
		Public Shared Function WriteAllText(filePath As String, fileText As String) As Boolean
			Try
				' ReadOnly is cleared so an existing read-only file can be overwritten, and it
				' stays cleared afterwards. For a new file this returns False, which is ignored.
				SetFileAttributeReadOnly(filePath, False)
				IO.File.WriteAllText(filePath, fileText)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function


	End Class
End Namespace
