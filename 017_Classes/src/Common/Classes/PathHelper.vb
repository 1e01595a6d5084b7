' Helper functions for file paths and for standard Windows Forms dialogs. CreateUniqueFilePath
' appends a counter to a file name until no file or folder of that name exists; GetUNCPath turns a
' mapped network drive letter into its UNC share by asking WMI for network drives, and
' GetComputerNameFromPath uses it to read the server name. Each dialog helper comes as a pair: the
' WPF Window overload wraps the window handle in Win32WindowWrapper and passes it to the
' IWin32Window overload, which shows the dialog owned by that window, or unowned without one, and
' returns an empty result on cancel.
Imports System.IO
Imports System.Management

Namespace Common.Classes
Public Class PathHelper

	Public Shared Function CreateUniqueFilePath(pstrFilePath As String) As String
		Dim strRet As String = ""
		Dim intCount As Integer
		Dim strPath, strPureName, strExtension, strPfad As String

		strPath = pstrFilePath
		intCount = 0

		' Example: if "C:\d\report.txt" exists, "C:\d\report_0001.txt" is tried, then _0002 and so
		' on; each candidate is built from the original path, so suffixes never pile up.
		Do While Directory.Exists(strPath) Or File.Exists(strPath)
			intCount += 1
			strPfad = Path.GetDirectoryName(pstrFilePath)
			strPureName = Path.GetFileNameWithoutExtension(pstrFilePath)
			strExtension = Path.GetExtension(pstrFilePath)
			' strPureName now holds the full file name: base name, four-digit counter and
			' extension.
			strPureName = strPureName & "_" & intCount.ToString("0000") & strExtension
			strPath = Path.Combine(strPfad, strPureName)
		Loop

		strRet = strPath

		Return strRet
	End Function

	Public Shared Function GetComputerNameFromPath(pstrPath As String) As String
		Dim strRet As String = ""
		Dim strComputer As String
		Dim strPath As String

		Dim computer As New Microsoft.VisualBasic.Devices.Computer
		' Without a UNC path the local computer name is the result.
		strComputer = computer.Name

		strPath = PathHelper.GetUNCPath(pstrPath)
		' GetUNCPath returns "" for an empty input or after it has caught an error, and that case
		' is turned into an exception here.
		If String.IsNullOrEmpty(strPath) Then
			Throw New Exception("Fehler: Programm-Pfad nicht gefunden:" & vbCrLf & pstrPath)
		End If

		If strPath.StartsWith("\\") Then
			' Example: "\\srv\share\dir" loses its leading backslashes and splits to "srv".
			strComputer = strPath.TrimStart("\"c).Split("\"c)(0)
		End If

		strRet = strComputer

		Return strRet
	End Function

	Public Shared Function GetUNCPath(pstrPath As String) As String
		Dim strRet As String = ""

		Try
			' Inputs of two characters or fewer, such as "C:", and paths already starting with
			' "\\" are returned unchanged.
			If pstrPath.Length > 2 Then
				If pstrPath.Substring(0, 2) = "\\" Then
					strRet = pstrPath
					Return strRet
				End If
			Else
				strRet = pstrPath
				Return strRet
			End If

			Dim drive_paths As New Hashtable(StringComparer.OrdinalIgnoreCase)
			' DriveType 4 selects network drives, whose ProviderName holds the share path.
			Dim query As New WqlObjectQuery("select DriveType,DeviceID,ProviderName from Win32_LogicalDisk where DriveType=4")
			Dim scope As New ManagementScope("\\.\root\CIMV2")
			scope.Options.Impersonation = ImpersonationLevel.Impersonate
			scope.Options.EnablePrivileges = True

			Using search As New ManagementObjectSearcher(scope, query)
				Using disks As ManagementObjectCollection = search.Get
					For Each disk As ManagementObject In disks
						Try
							' The map goes from drive ID like "Z:" to share; the table ignores
							' case, so "z:" matches as well.
							If disk("ProviderName") IsNot Nothing Then drive_paths.Add(disk("DeviceID").ToString, disk("ProviderName").ToString)
						Finally
							' Each WMI object is disposed in Finally, even when adding it to the
							' map throws.
							disk.Dispose()
						End Try
					Next disk
				End Using
			End Using

			Dim Dr As String = pstrPath.Substring(0, 2)
			If drive_paths.Contains(Dr) Then
				' Example: with Z: mapped to "\\srv\share", "Z:\docs\a.txt" becomes
				' "\\srv\share\docs\a.txt".
				strRet = pstrPath.Replace(Dr, drive_paths(Dr).ToString)
				Return strRet
			Else
				strRet = pstrPath
				Return strRet
			End If

		Catch ex As Exception
			Dim slogText As String = "Fehler: " & ex.Message & " in: PathHelper.GetUNCPath"
			' Errors are shown in a message box rather than thrown, and "" is returned.
			MsgBox(slogText, MsgBoxStyle.Critical, "Fehlermeldung...")
		End Try

		Return strRet
	End Function

	Public Shared Function OpenFileBrowser(pParentWindow As System.Windows.Window, pstrDir As String, pstrTitle As String, pstrFileExt As String, pbolMultiSelect As Boolean) As String()
		Dim astrRet() As String = {}
		Dim wrapWindow As Win32WindowWrapper = Nothing
		Dim winHelper As System.Windows.Interop.WindowInteropHelper

		' Without a parent window wrapWindow stays Nothing and the dialog opens without an owner.
		If Not IsNothing(pParentWindow) Then
			winHelper = New System.Windows.Interop.WindowInteropHelper(pParentWindow)
			wrapWindow = New Win32WindowWrapper(winHelper.Handle)
		End If
		' The cast routes the call to the IWin32Window overload, where the dialog is shown.
		astrRet = OpenFileBrowser(CType(wrapWindow, System.Windows.Forms.IWin32Window), pstrDir, pstrTitle, pstrFileExt, pbolMultiSelect)

		Return astrRet
	End Function

	Public Shared Function OpenFileBrowser(pParentWindow As System.Windows.Forms.IWin32Window, pstrDir As String, pstrTitle As String, pstrFileExt As String, pbolMultiSelect As Boolean) As String()
		Dim astrRet() As String = {}
		Dim dialog As New System.Windows.Forms.OpenFileDialog
		Dim diaRet As System.Windows.Forms.DialogResult

		dialog.Multiselect = pbolMultiSelect
		dialog.InitialDirectory = pstrDir
		dialog.Title = pstrTitle
		' Filter takes the Windows Forms "Text|*.txt" format; a malformed string makes
		' OpenFileDialog throw.
		dialog.Filter = pstrFileExt
		If Not IsNothing(pParentWindow) Then
			diaRet = dialog.ShowDialog(pParentWindow)
		Else
			diaRet = dialog.ShowDialog()
		End If
		' Cancel leaves the empty array; without multiselect FileNames holds one entry.
		If diaRet = System.Windows.Forms.DialogResult.OK Then
			astrRet = dialog.FileNames
		End If

		Return astrRet
	End Function

	Public Shared Function OpenFolderBrowser(pParentWindow As System.Windows.Window, pstrDir As String, pbolAllowAddNewFolder As Boolean, pstrTitle As String) As String
		Dim strRet As String = ""
		Dim wrapWindow As Win32WindowWrapper = Nothing
		Dim winHelper As System.Windows.Interop.WindowInteropHelper

		If Not IsNothing(pParentWindow) Then
			winHelper = New System.Windows.Interop.WindowInteropHelper(pParentWindow)
			wrapWindow = New Win32WindowWrapper(winHelper.Handle)
		End If
		strRet = OpenFolderBrowser(CType(wrapWindow, System.Windows.Forms.IWin32Window), pstrDir, pbolAllowAddNewFolder, pstrTitle)

		Return strRet
	End Function

	Public Shared Function OpenFolderBrowser(pParentWindow As System.Windows.Forms.IWin32Window, pstrDir As String, pbolAllowAddNewFolder As Boolean, pstrTitle As String) As String
		Dim strRet As String = ""
		Dim dialog As New System.Windows.Forms.FolderBrowserDialog
		Dim diaRet As System.Windows.Forms.DialogResult

		dialog.SelectedPath = pstrDir
		dialog.ShowNewFolderButton = pbolAllowAddNewFolder
		dialog.Description = pstrTitle
		If Not IsNothing(pParentWindow) Then
			diaRet = dialog.ShowDialog(pParentWindow)
		Else
			diaRet = dialog.ShowDialog()
		End If
		If diaRet = System.Windows.Forms.DialogResult.OK Then
			' Cancel returns "", so callers can test for an empty string.
			strRet = dialog.SelectedPath
		End If

		Return strRet
	End Function

	Public Shared Function SaveFileBrowser(pParentWindow As System.Windows.Window, pstrDir As String, pstrFileName As String, pstrTitle As String, pstrDefaultExt As String, pstrFileExt As String) As String
		Dim strRet As String = ""
		Dim wrapWindow As Win32WindowWrapper = Nothing
		Dim winHelper As System.Windows.Interop.WindowInteropHelper

		If Not IsNothing(pParentWindow) Then
			winHelper = New System.Windows.Interop.WindowInteropHelper(pParentWindow)
			wrapWindow = New Win32WindowWrapper(winHelper.Handle)
		End If
		strRet = SaveFileBrowser(CType(wrapWindow, System.Windows.Forms.IWin32Window), pstrDir, pstrFileName, pstrTitle, pstrDefaultExt, pstrFileExt)

		Return strRet
	End Function

	Public Shared Function SaveFileBrowser(pParentWindow As System.Windows.Forms.IWin32Window, pstrDir As String, pstrFileName As String, pstrTitle As String, pstrDefaultExt As String, pstrFileExt As String) As String
		Dim strRet As String = ""
		Dim dialog As New System.Windows.Forms.SaveFileDialog
		Dim diaRet As System.Windows.Forms.DialogResult

		' DefaultExt is added when the user types a name without extension.
		dialog.DefaultExt = pstrDefaultExt
		dialog.InitialDirectory = pstrDir
		dialog.FileName = pstrFileName
		dialog.Title = pstrTitle
		dialog.Filter = pstrFileExt
		If Not IsNothing(pParentWindow) Then
			diaRet = dialog.ShowDialog(pParentWindow)
		Else
			diaRet = dialog.ShowDialog()
		End If
		If diaRet = System.Windows.Forms.DialogResult.OK Then
			' Only an OK result returns the chosen path; otherwise "" comes back.
			strRet = dialog.FileName
		End If

		Return strRet
	End Function

End Class

''' <summary>
''' Wraps a raw window handle as an IWin32Window, so Forms dialogs can use a WPF window as their
''' owner.
''' </summary>
Public Class Win32WindowWrapper
	Implements System.Windows.Forms.IWin32Window

	Private _hwnd As IntPtr

	Public Sub New(ByVal handle As IntPtr)
		_hwnd = handle
	End Sub

	Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
		Get
			Return _hwnd
		End Get
	End Property
End Class
End Namespace
