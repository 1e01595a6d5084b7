Namespace Common.VB.Classes

	''' <summary>
	''' Path-Hilfsklasse.
	''' </summary>
	Public Class PathHelper

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Ändert den Pfad auf ein anderes Laufwerk.
		''' </summary>
		''' <param name="pstrPath">Der zu ändernde Pfad.</param>
		''' <param name="pbolChangeUNCPath">Bei TRUE wird ein UNC-Pfad in einen 
		''' Laufwerks- pfad geändert. Bei FALSE wird ein Laufwerkspfad in einen 
		''' UNC-Pfad geändert.</param>
		''' <param name="pstrAppFilePath">Optionaler Dateipfad der aktuellen Anwendung.
		''' Wenn nicht angegeben, wird dieser Pfad verwendet.</param>
		''' <returns>
		''' Gibt den geänderten Pfad zurück.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function ChangeDrive(pstrPath As String, pbolChangeUNCPath As Boolean,
										   Optional pstrAppFilePath As String = "") As String

			' The input is the default result. Every early exit and any exception inside the Try
			' return it unchanged.
			Dim strResult As String = pstrPath

			Try

				Dim strAppFilePath As String


				If (Not String.IsNullOrEmpty(pstrPath)) Then

					strAppFilePath = pstrAppFilePath
					If (String.IsNullOrEmpty(strAppFilePath)) Then
						' GetEntryAssembly is Nothing when the process has no managed entry
						' assembly. Reading Location then throws, and the Catch returns pstrPath
						' unchanged.
						strAppFilePath = (System.Reflection.Assembly.GetEntryAssembly()).Location
					End If

					If (Not String.IsNullOrEmpty(strAppFilePath)) Then

						strAppFilePath = Replace(strAppFilePath, "file:///", "",
														 , , CompareMethod.Text)
						strAppFilePath = Replace(strAppFilePath, "file:", "",
														 , , CompareMethod.Text)

						If (Not String.IsNullOrEmpty(strAppFilePath)) Then

							' The "\\" UNC test and the prefix comparison with the mapped UNC
							' roots both need backslashes.
							strAppFilePath = Replace(strAppFilePath, "/", "\", , , CompareMethod.Text)

							Dim strAppDrive As String = ""

							' Only the application's own path decides the drive. pstrPath itself
							' is not examined here.
							If (strAppFilePath.StartsWith("\\")) Then
								' UNC-Pfad

								If (pbolChangeUNCPath) Then
									' -----
									' Laufwerk finden

									Dim dictDriveMappings As Dictionary(Of String, String) = GetDriveMappings()

									' Appending "\" to both sides makes a match end at a folder
									' boundary. A mapping to "\\srv\share" matches
									' "\\srv\share\App" but not "\\srv\share2\App". FirstOrDefault
									' yields a pair with Key Nothing when no mapping matches.
									Dim driveMapping As KeyValuePair(Of String, String) = dictDriveMappings.FirstOrDefault(
									Function(kvp As KeyValuePair(Of String, String))
										Return (strAppFilePath & "\").StartsWith(kvp.Value & "\",
										  System.StringComparison.InvariantCultureIgnoreCase)
									End Function)

									If (Not String.IsNullOrEmpty(driveMapping.Key)) Then
										' Mapping keys are WMI DeviceIDs such as "Z:", and only
										' the letter is kept.
										strAppDrive = Left(driveMapping.Key, 1)
									Else
										' No drive letter is mapped to the application share, so
										' there is nothing to substitute.
										Exit Try
									End If
								Else
									' A UNC application path with pbolChangeUNCPath False returns
									' the input as given.
									Exit Try
								End If
							Else
								' Laufwerkspfad
								strAppDrive = Left(strAppFilePath, 1)
							End If

							' Only the first character of pstrPath is replaced, so pstrPath is
							' expected to start with a drive letter. Example: an application on
							' "Z:\Apps\a.exe" and pstrPath "C:\Data\x.txt" give "Z:\Data\x.txt".
							strResult = strAppDrive & Mid$(pstrPath, 2)
						End If
					End If
				End If


			Catch ex As Exception

			End Try

			Return strResult

		End Function
		
		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Erzeugt einen eindeutigen Dateipfad, indem Suffixe angehängt werden, sofern 
		''' die Datei bereits existiert.
		''' </summary>
		''' <param name="pstrFilePath">Der zu ändernde Dateipfad.</param>
		''' <returns>
		''' Gibt den eindeutigen Dateipfad zurück.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function CreateUniqueFilePath(pstrFilePath As String) As String

			Dim strResult As String = ""


			Dim strCheck As String = pstrFilePath
			Dim i As Integer = 0

			' Both files and folders count as taken. The loop has no upper bound and ends only
			' when a free name is found.
			While (IO.Directory.Exists(strCheck) Or IO.File.Exists(strCheck))

				i += 1
				' Every candidate is built from the original name, so suffixes never pile up.
				' "C:\a\b.txt" is tried as "C:\a\b_0001.txt", then "C:\a\b_0002.txt". The "0000"
				' format pads to four digits and grows past 9999, e.g. "b_10000.txt".
				Dim strPathPart As String = IO.Path.GetDirectoryName(pstrFilePath)
				Dim strFileName As String = IO.Path.GetFileNameWithoutExtension(pstrFilePath) & "_" & i.ToString("0000") &
												IO.Path.GetExtension(pstrFilePath)

				strCheck = IO.Path.Combine(strPathPart, strFileName)
			End While


			' A free input path is returned unchanged, without a suffix. Nothing is created, so
			' the name is only known to be free at the moment of the check.
			strResult = strCheck

			Return strResult

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Konvertiert einen lokalen Datei-Pfad in eine URL-Schreibweise.
		''' </summary>
		''' <param name="pstrFilePath">Der zu konvertierende Datei-Pfad.</param>
		''' <returns>
		''' Gibt die URL-Schreibweise zurück.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function FilePathToURL(pstrFilePath As String) As String

			Dim strResult As String = ""


			If (Not String.IsNullOrEmpty(pstrFilePath)) Then

				Dim lstParts As New List(Of String)

				' Each backslash-separated segment is encoded on its own. The separators therefore
				' become "/" and are never encoded.
				Array.ForEach(pstrFilePath.Split(New Char() {CChar("\")}),
					Sub(str As String)
						' Segments containing ":", such as the drive "C:", stay raw so the colon
						' is kept. UrlEncode writes spaces as "+", which a file URL would read
						' literally, so they become "%20". ISO-8859-1 turns "ü" into the single
						' byte "%fc" instead of the UTF-8 pair "%c3%bc".
						lstParts.Add(If(Not str.Contains(":"), _
											 Web.HttpUtility.UrlEncode(str, Text.Encoding.GetEncoding("ISO-8859-1")).Replace("+", "%20"), _
											str))
					End Sub)

				strResult = "file:///" & String.Join("/", lstParts)
			End If

			Return strResult

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Gibt den Dateipfad der aktuellen Anwendung zurück.
		''' </summary>
		''' <returns>
		''' Gibt den Dateipfad der aktuellen Anwendung zurück.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetAppFilePath() As String
			Dim assCurrent As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly
			' GetEntryAssembly is Nothing when the process has no managed entry assembly. This
			' library's own assembly location is used then.
			If assCurrent Is Nothing Then
				assCurrent = Reflection.Assembly.GetExecutingAssembly
			End If
			Return assCurrent.Location
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Ermittelt den Rechnernamen.
		''' </summary>
		''' <returns>
		''' Gibt den Rechnernamen zurück.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetComputerName() As String

			Dim derPc As Microsoft.VisualBasic.Devices.Computer = New Microsoft.VisualBasic.Devices.Computer

			Return derPc.Name

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Ermittelt aus einem lokalen bzw. UNC-Pfad den Rechnernamen.
		''' </summary>
		''' <param name="pstrPath">Der Pfad vom dem der Rechnername ermittelt wird.</param>
		''' <returns>
		''' Gibt den Rechnernamen zurück.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetComputerNameFromPath(pstrPath As String) As String

			Dim strResult As String = ""
			' This local name is the result for paths on local drives.
			Dim strPcName As String = GetComputerName()

			' Paths on mapped network drives are turned into UNC paths first, so the server name
			' can be read from them.
			Dim strUNC As String = GetUNCPath(pstrPath)

			' Only an empty pstrPath reaches this. A Nothing pstrPath already fails inside
			' GetUNCPath.
			If String.IsNullOrEmpty(strUNC) Then
				Throw New System.Exception("Fehler: Programm-Pfad nicht gefunden:" & vbNewLine & pstrPath)
			End If

			' Example: "\\srv\share\app.exe" gives "srv".
			If strUNC.StartsWith("\\") Then

				' Bei UNC-Pfad den Rechnernamen aus dem UNC-Pfad entnehmen
				strPcName = ((strUNC.TrimStart("\"c)).Split("\"c))(0)
			End If

			strResult = strPcName

			Return strResult

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Ermittelt die Liste von freigegebenen Netzlaufwerken.
		''' </summary>
		''' <returns>
		''' Gibt die Liste der Netzlaufwerke zurück. Dabei enthält der Key das Laufwerk
		''' und der Value den UNC-Pfad.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetDriveMappings() As Dictionary(Of String, String)

			' Every call runs a new WMI query, and nothing is cached.
			Dim dictResult As New Dictionary(Of String, String)

			Dim dictMappings As New Dictionary(Of String, String)
			' DriveType 4 is a network drive in Win32_LogicalDisk. DeviceID is the drive, such as
			' "Z:", and ProviderName is its UNC root, such as "\\srv\share".
			Dim query As New Management.WqlObjectQuery(
			  "select DriveType,DeviceID,ProviderName from Win32_LogicalDisk where DriveType=4")

			Dim insScope As New Management.ManagementScope("\\.\root\CIMV2")

			' Impersonate lets WMI act with the caller's identity.
			insScope.Options.Impersonation = Management.ImpersonationLevel.Impersonate
			insScope.Options.EnablePrivileges = True

			Using insSearch As New Management.ManagementObjectSearcher(insScope, query)
			Using colResults As Management.ManagementObjectCollection = insSearch.Get

			For Each objManagement As Management.ManagementObject In colResults

				' Keys use the default comparer, so lookups are case-sensitive: "z:" does not find
				' "Z:".
				dictMappings.Add(objManagement.Item("DeviceID").ToString, objManagement.Item("ProviderName").ToString)
			Next
			End Using
			End Using

			dictResult = dictMappings
			Return dictResult

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Ermittelt ob die angegebene Anwendung in einem Netzlaufwerk 
		''' </summary>
		''' <param name="pstrUNCPath">Der UNC-Pfad von dem der freigegebene Pfad (inkl. 
		''' Laufwerk) ermittelt wird.</param>
		''' <returns>
		''' Gibt den freigegebenen Pfad (inkl. Laufwerk) zurück. 
		''' Sofern der freigegebene Pfad vom UNC-Pfad nicht ermittelt werden kann, wird
		''' ein Leerstring zurück gegeben.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetMappedDrivePath(pstrUNCPath As String) As String
			Dim strUNCPath As String = pstrUNCPath

			' Only UNC input is translated. Empty input and drive paths give "".
			If String.IsNullOrEmpty(strUNCPath) OrElse Not strUNCPath.StartsWith("\\") Then
				Return String.Empty
			End If


			Dim dictMappings As Dictionary(Of String, String) = GetDriveMappings()

			Dim driveMapping As KeyValuePair(Of String, String) = dictMappings.FirstOrDefault(
			Function(kvp As KeyValuePair(Of String, String))
				' This uses the same folder-boundary match as ChangeDrive, and the comparison
				' ignores case.
				Return (strUNCPath & "\").StartsWith(kvp.Value & "\",
				  System.StringComparison.InvariantCultureIgnoreCase)
			End Function)

			' When nothing matches, FirstOrDefault yields a default pair whose Key and Value are
			' Nothing.
			If String.IsNullOrEmpty(driveMapping.Key) Or
			 String.IsNullOrEmpty(driveMapping.Value) Then
				Return String.Empty
			End If

			' Example: "Z:" mapped to "\\srv\share" and input "\\srv\share\Plans\a.txt" give
			' "Z:\Plans\a.txt". The cut uses the mapping's length, so the remainder keeps the
			' input's casing.
			Return (driveMapping.Key & strUNCPath.Substring(driveMapping.Value.Length))
		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Ermittelt den Pfad des Programmdaten-Ordners.
		''' </summary>
		''' <returns>
		''' Gibt den Programmdaten-Pfad zurück.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetProgramDataDirectory() As String

			Dim strResult As String = ""

			' =====
			' Pfad des Programmdaten-Ordners ermitteln

			strResult = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).ToString()

			strResult = strResult

			Return strResult

		End Function

		''' ----------------------------------------------------------------------------- 
		''' <summary>
		''' Ermittelt von allen Programmen einen gemeinsamen Pfad im Temp-Ordner.
		''' </summary>
		''' <returns>
		''' Gibt den Temp-Pfad zurück.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetTempPath() As String

			' This is the same fallback as in GetAppFilePath when no managed entry assembly
			' exists.
			Dim asmCurrent As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly
			If asmCurrent Is Nothing Then
				asmCurrent = Reflection.Assembly.GetExecutingAssembly
			End If
			' The simple assembly name, without extension or version.
			Dim strAppName As String = asmCurrent.GetName.Name

			' Select Case True runs the first Case that is True. These assembly names, compared
			' ignoring case, get the folder name given here instead of their own.
			Select Case True
				Case String.Equals(strAppName, "Geräteverwaltung", StringComparison.InvariantCultureIgnoreCase)
					strAppName = "WinControl"
				Case String.Equals(strAppName, "Velvelor", StringComparison.InvariantCultureIgnoreCase)
					strAppName = "VelvelorStart"
				Case String.Equals(strAppName, "Setup", StringComparison.InvariantCultureIgnoreCase)
					strAppName = "CodexSetup"
				Case String.Equals(strAppName, "InfoDB.WPF", StringComparison.InvariantCultureIgnoreCase)
					strAppName = "InfoDB"
			End Select


			' Temp-Verzeichnis ermitteln
			Dim strTempPath As String = System.IO.Path.GetTempPath.TrimEnd("\"c) & "\" & strAppName

			' The base temp path's trailing "\" is trimmed before joining, so "C:\Temp\" and
			' "InfoDB.WPF" give "C:\Temp\InfoDB". The result has no trailing "\", and the folder
			' is not created here.
			Return strTempPath

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Ermittelt aus einem lokalen bzw. UNC-Pfad den UNC-Pfad.
		''' </summary>
		''' <param name="pstrPath">Der Pfad vom dem der UNC-Pfad ermittelt wird.</param>
		''' <returns>
		''' Gibt den UNC-Pfad zurück.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetUNCPath(pstrPath As String) As String
			Dim strResult As String = ""

			' A Nothing pstrPath throws here. Paths of up to two characters, such as "Z:", come
			' back unchanged without a lookup.
			If (pstrPath.Length > 2) Then
				If (pstrPath.Substring(0, 2) = "\\") Then
					strResult = pstrPath
					Return strResult
				End If
			Else
				strResult = pstrPath
				Return strResult
			End If


			Dim dictMappings As Dictionary(Of String, String) = GetDriveMappings()

			' The first two characters, such as "Z:", are matched against the DeviceID keys. The
			' lookup is case-sensitive, so "z:\a" stays unchanged.
			Dim strSearchPath As String = pstrPath.Substring(0, 2)
			' Example: "Z:\Plans\a.txt" with "Z:" mapped to "\\srv\share" gives
			' "\\srv\share\Plans\a.txt". Paths on local drives are returned as given.
			If (dictMappings.ContainsKey(strSearchPath)) Then
				' Laufwerk ist ein Netzlaufwerk
				strResult = pstrPath.Replace(strSearchPath, dictMappings(strSearchPath).ToString)
			Else
				' Laufwerk ist ein lokales Laufwerk
				strResult = pstrPath
			End If

			Return strResult

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Ermittelt den Pfad des Windows-Ordners.
		''' </summary>
		''' <returns>
		''' Gibt den Windows-Pfad zurück.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function GetWindowsDirectory() As String

			Dim strResult As String = ""

			strResult = Environment.GetFolderPath(Environment.SpecialFolder.Windows).ToString()

			strResult = strResult

			Return strResult

		End Function

		Public Shared Function OpenFileBrowser(pstrDir As String, pstrTitle As String, pstrFileExt As String,
													pbolMultiSelect As Boolean) As String()

			' The typed Nothing selects the IWin32Window overload. A bare Nothing would be
			' ambiguous with the WPF Window overload.
			Return OpenFileBrowser(CType(Nothing, Windows.Forms.IWin32Window), pstrDir, pstrTitle, pstrFileExt, pbolMultiSelect)

		End Function
		
		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Zeigt einen Datei-Browser an.
		''' </summary>
		''' <param name="pstrDir">Der Start-Ordner.</param>
		''' <param name="pstrTitle">Der Titel des Browsers.</param>
		''' <param name="pstrFileExt">Die Dateiendungen die für den Browser definiert werden 
		''' sollen.</param>
		''' <param name="pbolMultiSelect">Bei TRUE wird die Mehrfachauswahl erlaubt.</param>
		''' <returns>
		''' Gibt die ausgewählte Datei zurück.</returns>
		''' <remarks>
		''' Beispiel für die Angabe von pstrFileExt:
		''' "Dateiendung1 Text|*.Dateiendung1|Dateiendung2 Text|*.Dateiendung2|Alle Dateien|*.*"
		''' Dabei wird zuerst der Text vom Filter angegeben und anschließend durch das Zeichen "|"
		''' die Dateiendung angegeben</remarks>
		''' -----------------------------------------------------------------------------
		Public Shared Function OpenFileBrowser(pParentWindow As Windows.Window, pstrDir As String, pstrTitle As String,
													pstrFileExt As String, pbolMultiSelect As Boolean) As String()

			Dim strResult(-1) As String
			Dim parentHandle As Win32WindowWrapper = Nothing

			' Logik des Aufrufers
			If Not IsNothing(pParentWindow) Then
				' The WPF window's HWND is passed on so the window owns the dialog, which then
				' stays modal to it. The handle is zero while the window has not been shown yet.
				parentHandle = New Win32WindowWrapper(
					 New Windows.Interop.WindowInteropHelper(pParentWindow).Handle)
			End If


			strResult = OpenFileBrowser(parentHandle, pstrDir, pstrTitle, pstrFileExt, pbolMultiSelect)


			OpenFileBrowser = strResult

		End Function

		''' <summary>
		''' Opens the file explorer.
		''' </summary>
		Public Shared Function OpenFileBrowser(pParentWindow As Windows.Forms.IWin32Window, pstrDir As String,
													pstrTitle As String, pstrFileExt As String,
													pbolMultiSelect As Boolean) As String()

			' Cancelling returns this empty array, never Nothing.
			Dim strResult(-1) As String

			Using dlgBrowser As New Windows.Forms.OpenFileDialog

			With dlgBrowser

				.Multiselect = pbolMultiSelect

				.InitialDirectory = pstrDir

				.Title = pstrTitle

				' A Filter whose parts do not form pairs of text and pattern throws
				' ArgumentException here.
				.Filter = pstrFileExt

				Dim result As Windows.Forms.DialogResult

				If Not IsNothing(pParentWindow) Then

					result = .ShowDialog(pParentWindow)
				Else
					' Without an owner, ShowDialog uses the currently active window.
					result = .ShowDialog()

				End If

				If result = System.Windows.Forms.DialogResult.OK Then

					' FileNames holds all chosen files. Without multiselect it holds exactly one.
					strResult = dlgBrowser.FileNames

				End If
			End With
			End Using

			Return strResult

		End Function

		Public Shared Function OpenFolderBrowser(pstrDir As String, pbolAllowAddNewFolder As Boolean, pstrTitle As String) As String

			' The typed Nothing selects the IWin32Window overload, as in OpenFileBrowser.
			Return OpenFolderBrowser(CType(Nothing, Windows.Forms.IWin32Window), pstrDir, pbolAllowAddNewFolder, pstrTitle)

		End Function
		
		''' -----------------------------------------------------------------------------
		''' <param name="pstrDir">Der Start-Ordner.</param>
		''' <param name="pbolAllowAddNewFolder">Bei TRUE kann zusätzlich ein neuer Ordner 
		''' hinzugefügt werden.</param>
		''' <param name="pstrTitle">Der Titel des Browsers.</param>
		''' <returns>
		''' Gibt den ausgewählten Ordner zurück.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function OpenFolderBrowser(pParentWindow As Windows.Window, pstrDir As String,
													pbolAllowAddNewFolder As Boolean, pstrTitle As String) As String

			Dim strResult As String = ""
			Dim parentHandle As Win32WindowWrapper = Nothing

			' Logik des Aufrufers
			If Not IsNothing(pParentWindow) Then
				parentHandle = New Win32WindowWrapper(
					 New Windows.Interop.WindowInteropHelper(pParentWindow).Handle)
			End If


			strResult = OpenFolderBrowser(parentHandle, pstrDir, pbolAllowAddNewFolder, pstrTitle)


			OpenFolderBrowser = strResult

		End Function

		''' <summary>
		''' Opens a folder explorer.
		''' </summary>
		Public Shared Function OpenFolderBrowser(pParentWindow As Windows.Forms.IWin32Window, pstrDir As String,
													pbolAllowAddNewFolder As Boolean, pstrTitle As String) As String

			' Cancelling returns "".
			Dim strResult As String = ""

			Using dlgBrowser As New Windows.Forms.FolderBrowserDialog

			With dlgBrowser

				' SelectedPath also serves as the start folder.
				.SelectedPath = pstrDir

				.ShowNewFolderButton = pbolAllowAddNewFolder

				' Anzeigetext, der zur Auswahl des Ordners angezeigt wird
				.Description = pstrTitle

				Dim result As Windows.Forms.DialogResult

				If Not IsNothing(pParentWindow) Then

					result = .ShowDialog(pParentWindow)
				Else
					result = .ShowDialog()

				End If


				If result = Windows.Forms.DialogResult.OK Then

					strResult = dlgBrowser.SelectedPath

				End If
			End With
			End Using


			Return strResult

		End Function

		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Entfernt alle ungültigen Zeichen aus einem Dateinamen.
		''' </summary>
		''' <param name="pstrFileName">Der zu prüfende Dateiname.</param>
		''' <param name="pstrSubstString">Die Zeichenfolge mit der die ungültigen
		''' Zeichen ersetzt werden sollen.</param>
		''' <returns>Gibt den geänderten Dateinamen zurück.</returns>
		''' -----------------------------------------------------------------------------
		Public Shared Function ReplaceInvalidFileNameChars(pstrFileName As String,
													 pstrSubstString As String) As String

			Dim strFileName As String = pstrFileName

			' The set includes "\", "/" and ":", so a full path passed here also loses its
			' separators and the drive colon.
			Dim lstInvalidChars As List(Of Char) = IO.Path.GetInvalidFileNameChars.ToList()

			If Not String.IsNullOrEmpty(strFileName) Then

				lstInvalidChars.ForEach(
					 Sub(c As Char)
						 ' Example: "a:b?.txt" with "_" gives "a_b_.txt". A Nothing or ""
						 ' substitute removes the characters instead.
						 strFileName = strFileName.Replace(CStr(c), pstrSubstString)
					 End Sub)
			End If

			Return strFileName

		End Function
		
		Public Shared Function SaveFileBrowser(pstrDir As String, pstrFileName As String, pstrTitle As String,
													  pstrDefaultExt As String, pstrFileExt As String) As String

			' The typed Nothing selects the IWin32Window overload, as in OpenFileBrowser.
			Return SaveFileBrowser(CType(Nothing, Windows.Forms.IWin32Window), pstrDir, pstrFileName, pstrTitle, pstrDefaultExt, pstrFileExt)

		End Function
		
		''' -----------------------------------------------------------------------------
		''' <summary>
		''' Zeigt einen Datei-Browser an zum Speichern einer Datei.
		''' </summary>
		''' <param name="pstrDir">Der Start-Ordner.</param>
		''' <param name="pstrFileName">Der Dateiname, der angezeigt werden soll.</param>
		''' <param name="pstrTitle">Der Titel des Browsers.</param>
		''' <param name="pstrDefaultExt">Die Standardendung der Datei.</param>
		''' <param name="pstrFileExt">Die Dateiendungen die für den Browser definiert werden 
		''' sollen.</param>
		''' <returns>
		''' Gibt die ausgewählte Datei zurück.</returns>
		''' <remarks>
		''' Beispiel für die Angabe von pstrFileExt:
		''' "Dateiendung1 Text|*.Dateiendung1|Dateiendung2 Text|*.Dateiendung2|Alle Dateien|*.*"
		''' Dabei wird zuerst der Text vom Filter angegeben und anschließend durch das Zeichen "|"
		''' die Dateiendung angegeben</remarks>
		''' -----------------------------------------------------------------------------
		Public Shared Function SaveFileBrowser(pParentWindow As Windows.Window, pstrDir As String,
													pstrFileName As String, pstrTitle As String,
													pstrDefaultExt As String, pstrFileExt As String) As String

			Dim strResult As String = ""
			Dim parentHandle As Win32WindowWrapper = Nothing

			' Logik des Aufrufers
			If Not IsNothing(pParentWindow) Then
				parentHandle = New Win32WindowWrapper(
					 New Windows.Interop.WindowInteropHelper(pParentWindow).Handle)
			End If


			strResult = SaveFileBrowser(parentHandle, pstrDir, pstrFileName, pstrTitle, pstrDefaultExt, pstrFileExt)


			SaveFileBrowser = strResult

		End Function

		''' <summary>
		''' Opens a file explorer.
		''' </summary>
		Public Shared Function SaveFileBrowser(pParentWindow As Windows.Forms.IWin32Window, pstrDir As String,
													pstrFileName As String, pstrTitle As String,
													pstrDefaultExt As String, pstrFileExt As String) As String

			' Cancelling returns "".
			Dim strResult As String = ""

			Using dlgBrowser As New Windows.Forms.SaveFileDialog

			With dlgBrowser

				' DefaultExt is appended when the user types a name without an extension.
				.DefaultExt = pstrDefaultExt

				.InitialDirectory = pstrDir

				.FileName = pstrFileName

				.Title = pstrTitle

				.Filter = pstrFileExt

				Dim result As Windows.Forms.DialogResult

				If Not IsNothing(pParentWindow) Then

					result = .ShowDialog(pParentWindow)
				Else
					result = .ShowDialog()

				End If


				If result = System.Windows.Forms.DialogResult.OK Then

					strResult = dlgBrowser.FileName

				End If
			End With
			End Using


			Return strResult

		End Function

	End Class

End Namespace
