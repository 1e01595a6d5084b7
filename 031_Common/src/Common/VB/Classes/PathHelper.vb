Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Management
Imports System.Text
Imports System.Web

Namespace Common.VB.Classes
''' <summary>
''' Static helpers for converting between mapped drives and UNC paths, building file paths and
''' showing WinForms file and folder dialogs. Every WMI lookup here queries the network drives of
''' the current user session.
''' </summary>
Public Class PathHelper

   ''' <summary>
   ''' Wandelt UNC in Laufwerksbasierten Pfad um, wenn möglich.
   ''' </summary>
   Public Shared Function ChangeDrive(pstrPath As String, pbolChangeUNCPath As Boolean, Optional pstrAppFilePath As String = "") As String
      ' Swaps only the drive letter of pstrPath for the letter the application runs from. Example:
      ' "C:\Data\x.txt" with the app at "D:\App\a.exe" gives "D:\Data\x.txt". Any failure,
      ' including an empty path or one without a drive letter, returns pstrPath unchanged.
      Dim strResult As String = pstrPath
      Try
         If String.IsNullOrEmpty(pstrPath) Then Exit Try
         If Microsoft.VisualBasic.Mid(pstrPath, 2, 1) <> ":" Then Exit Try

         Dim strThisAppPath = pstrAppFilePath
         If String.IsNullOrEmpty(strThisAppPath) Then
            strThisAppPath = Reflection.Assembly.GetEntryAssembly.Location
         End If
         If String.IsNullOrEmpty(strThisAppPath) Then Exit Try

         ' Location can arrive as a "file:" URI, so the scheme is stripped before the first
         ' character is read as a drive letter.
         strThisAppPath = Replace(strThisAppPath, "file:///", "", Compare:=CompareMethod.Text)
         strThisAppPath = Replace(strThisAppPath, "file:", "", Compare:=CompareMethod.Text)
         If String.IsNullOrEmpty(strThisAppPath) Then Exit Try

         ' Forward slashes are normalised so a UNC location is recognised by its leading "\\".
         strThisAppPath = Replace(strThisAppPath, "/", "\", Compare:=CompareMethod.Text)
         Dim strDriveLetter As String = ""
         If strThisAppPath.StartsWith("\\") Then
            'App wird bereits über UNC ausgeführt
            'Laufwerke ermitteln
            If pbolChangeUNCPath = False Then Exit Try
            'Laufwerksbuchstabe, über den das Programm gestartet wurde
            Dim kvDriveMapping = GetDriveMappings.FirstOrDefault(Function(kvp) ((strThisAppPath & "\").StartsWith(kvp.Value & "\", StringComparison.InvariantCultureIgnoreCase)))
            ' FirstOrDefault yields a pair with a Nothing key when no mapping matches. The
            ' trailing "\" on both sides keeps "\\srv\share" from matching "\\srv\share2".
            If String.IsNullOrEmpty(kvDriveMapping.Key) Then Exit Try
            strDriveLetter = Microsoft.VisualBasic.Left(kvDriveMapping.Key, 1)

         Else
            'Laufwerksbuchstabe
            strDriveLetter = Microsoft.VisualBasic.Left(strThisAppPath, 1)
         End If

         ' Mid from position 2 keeps everything after the drive letter.
         strResult = strDriveLetter & Microsoft.VisualBasic.Mid(pstrPath, 2)

      Catch ex As Exception
      End Try
      Return strResult
   End Function

   ''' <summary>
   ''' Ermittelt einen neuen Pfad, ausgehend von einem bestehenden, unter dem keine Datei/kein Ordner zu finden ist. In diesem Fall wird der Dateiname
   ''' um '_9999' (Count hoch, vierstellig mit führenden Nullen) ergänzt und zurückgegeben.
   ''' </summary>
   Public Shared Function CreateUniqueFilePath(pstrFilePath As String) As String
      ' Suffixes are always built from the original name, so they never stack. Example:
      ' "C:\a\report.pdf" becomes "C:\a\report_0001.pdf", then "report_0002.pdf". Past 9999 the
      ' number grows to five digits. Files and folders both count as taken, and there is no upper
      ' limit.
      Dim strResult As String = pstrFilePath
      Dim intCount As Integer = 0

      Do While Directory.Exists(strResult) Or System.IO.File.Exists(strResult)
         intCount += 1
         Dim strFilePath As String = Path.GetDirectoryName(pstrFilePath)
         Dim strFileName As String = Path.GetFileNameWithoutExtension(pstrFilePath) & "_" & intCount.ToString("0000") & Path.GetExtension(pstrFilePath)
         strResult = Path.Combine(strFilePath, strFileName)
      Loop
      Return strResult
   End Function

   Public Shared Function FilePathToURL(pstrFilePath As String) As String
      Dim strResult As String = ""
      If String.IsNullOrEmpty(pstrFilePath) = False Then
         'Jeden Abschnitt der Datei-URL mit einem Encode - Die Laufwerksbuchstaben (Dienen als Spalter) nicht
         Dim lstrResultlist As New List(Of String)
         Array.ForEach(pstrFilePath.Split("\"c), Sub(str)
                                                    If str.Contains(":") Then
                                                       lstrResultlist.Add(str)
                                                    Else
                                                       ' UrlEncode writes spaces as "+", which file URLs do
                                                       ' not decode, hence "%20". ISO-8859-1 encodes each
                                                       ' non-ASCII letter as one byte.
                                                       lstrResultlist.Add(HttpUtility.UrlEncode(str, Encoding.GetEncoding("ISO-8859-1")).Replace("+", "%20"))
                                                    End If
                                                 End Sub)

         strResult = "file:///" & String.Join("/", lstrResultlist)
      End If
      Return strResult
   End Function

   Public Shared Function GetAppFilePath() As String
      ' GetEntryAssembly is Nothing when the process was not started from a managed executable, so
      ' the executing assembly is used instead.
      Dim assCur As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
      If assCur Is Nothing Then
         assCur = Reflection.Assembly.GetExecutingAssembly()
      End If
      Return assCur.Location
   End Function

   Public Shared Function GetComputerName() As String
      Dim cmp As New Microsoft.VisualBasic.Devices.Computer
      Return cmp.Name
   End Function


   ''' <summary>
   ''' Ermittelt den Computername aus einem Pfad.
   ''' </summary>
   ''' <param name="pstrPath">Zu durchsuchender Pfad.</param>
   ''' <returns>Computername oder leerer String, wenn kein Computername ermittelt werden konnte.</returns>
   Public Shared Function GetComputerNameFromPath(pstrPath As String) As String
      ' Returns the server part of the UNC form, e.g. "\\srv01\share\x" gives "srv01". Local,
      ' unmapped paths give the local computer name. Throws when the path resolves to empty.
      Dim strResult As String = ""
      Dim strComputerName = GetComputerName()
      Dim strUNCPath As String = GetUNCPath(pstrPath)
      If String.IsNullOrEmpty(strUNCPath) Then Throw New Exception("Fehler: Programm-Pfad nicht gefunden:" & vbNewLine & pstrPath)

      If strUNCPath.StartsWith("\\") Then
         'Computername aus dem Pfad ermitteln.
         strComputerName = strUNCPath.TrimStart("\"c).Split("\"c)(0)
      End If

      strResult = strComputerName
      Return strResult
   End Function

   Public Shared Function GetDriveMappings() As Dictionary(Of String, String)
      Dim dicResult As New Dictionary(Of String, String)
      Dim dicMappings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

      ' DriveType 4 selects network drives. Keys are DeviceIDs such as "X:", values are the UNC
      ' roots from ProviderName.
      Dim ltyQueryObj = New WqlObjectQuery("select DriveType,DeviceID,ProviderName from Win32_LogicalDisk where DriveType=4")

      'Impersonation needed to run as a different user
      Dim lscope As New ManagementScope("\\.\root\CIMV2")
      lscope.Options.Impersonation = ImpersonationLevel.Impersonate
      lscope.Options.EnablePrivileges = True
      Using lsearcher As New ManagementObjectSearcher(lscope, ltyQueryObj), lcolDisks As ManagementObjectCollection = lsearcher.Get
         For Each mgmtObj As ManagementObject In lcolDisks
            Using mgmtObj
               If mgmtObj("ProviderName") IsNot Nothing Then dicMappings.Add(mgmtObj("DeviceID").ToString, mgmtObj("ProviderName").ToString)
            End Using
         Next
      End Using
      ' WMI is queried again on every call, so drives mapped at runtime are seen, at the cost of a
      ' query each time.
      dicResult = dicMappings
      Return dicResult
   End Function

   ''' <summary>
   ''' Ermittelt zu einem UNC-Pfad einen verbundenen Laufwerksbuchstaben (z.B. \192.0.1\Shared\foo.txt --> X:\foo.txt)
   ''' </summary>
   ''' <param name="pstrUNCPath">Zu prüfender Pfad.</param>
   ''' <returns>Verbundener Laufwerksbuchstabe, leerer String ist kein Laufwerk zugeordnet ist, der UNC-Pfad aus Programm-interner Sicht ungültig ist.</returns>
   Public Shared Function GetMappedDrivePath(pstrUNCPath As String) As String
      ' Example: "\\srv\share\foo.txt" with X: mapped to "\\srv\share" gives "X:\foo.txt". The
      ' share root alone gives "X:". Non-UNC or unmapped paths give "".
      Dim strResult As String
      If String.IsNullOrEmpty(pstrUNCPath) Then
         strResult = String.Empty
      ElseIf pstrUNCPath.StartsWith("\\") = False Then
         strResult = String.Empty
      Else
         Dim kvDriveMapping = GetDriveMappings.FirstOrDefault(Function(kvp) ((pstrUNCPath & "\").StartsWith(kvp.Value & "\", StringComparison.InvariantCultureIgnoreCase)))
         If String.IsNullOrEmpty(kvDriveMapping.Key) Or String.IsNullOrEmpty(kvDriveMapping.Value) Then
            strResult = String.Empty
         Else
            strResult = kvDriveMapping.Key & pstrUNCPath.Substring(kvDriveMapping.Value.Length)
         End If
      End If

      Return strResult
   End Function

   Public Shared Function GetProgramDataDirectory() As String
      Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).ToString()
   End Function
   Public Shared Function GetTempPath() As String
      ' Certain assembly names are mapped to a fixed folder name, so those programs use that
      ' folder; any other assembly uses its own name. The folder is not created here.
      Dim assCur As Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
      If assCur Is Nothing Then
         assCur = Reflection.Assembly.GetExecutingAssembly()
      End If
      Dim strAssName As String = assCur.GetName().Name
      Select Case True
         Case String.Equals(strAssName, "Geräteverwaltung", StringComparison.InvariantCultureIgnoreCase)
            strAssName = "WinControl"
         Case String.Equals(strAssName, "Velvelor", StringComparison.InvariantCultureIgnoreCase)
            strAssName = "VelvelorStart"
         Case String.Equals(strAssName, "Setup", StringComparison.InvariantCultureIgnoreCase)
            strAssName = "CodexSetup"
         Case String.Equals(strAssName, "InfoDB.WPF", StringComparison.InvariantCultureIgnoreCase)
            strAssName = "InfoDB"
      End Select
      ' GetTempPath ends with "\", which is trimmed and re-added so the result has exactly one
      ' separator, e.g. "%TEMP%\WinControl".
      Return Path.GetTempPath().TrimEnd("\"c) & "\" & strAssName
   End Function

   ''' <summary>
   ''' Gibt einen Pfad als UNC zurück.
   ''' </summary>
   Public Shared Function GetUNCPath(pstrPath As String) As String
      ' pstrPath must not be Nothing. Inputs of two characters or fewer, such as "X:", are
      ' returned as they are.
      Dim strResult As String = ""
      If pstrPath.Length <= 2 Then
         strResult = pstrPath
      ElseIf pstrPath.Substring(0, 2) = "\\" Then
         strResult = pstrPath
      Else
         Dim dicMappings As Dictionary(Of String, String) = GetDriveMappings()
         Dim strDrive As String = pstrPath.Substring(0, 2)
         ' The dictionary ignores the case of the drive, so "x:" finds "X:". "X:\foo.txt" with X:
         ' mapped to "\\srv\share" gives "\\srv\share\foo.txt".
         If dicMappings.ContainsKey(strDrive) Then
            strResult = pstrPath.Replace(strDrive, dicMappings(strDrive).ToString)
         Else
            strResult = pstrPath
         End If
      End If

      Return strResult
   End Function

   ''' <summary>
   ''' Gibt den Ordnerpfad von C:\Windows oder äquivalent zurück.
   ''' </summary>
   Public Shared Function GetWindowsDirectory() As String
      Return Environment.GetFolderPath(Environment.SpecialFolder.Windows).ToString()
   End Function

   ''' <summary>
   ''' Startet den Dialog zum Öffnen von Dateien.
   ''' </summary>
   Public Shared Function OpenFileBrowser(pstrDir As String, pstrTitle As String, pstrFileExt As String, pbolMultiSelect As Boolean) As String()
      ' Casting Nothing selects the IWin32Window overload; a bare Nothing would be ambiguous with
      ' the WPF Window overload.
      Return OpenFileBrowser(CType(Nothing, Windows.Forms.IWin32Window), pstrDir, pstrTitle, pstrFileExt, pbolMultiSelect)
   End Function

   ''' <summary>
   ''' Startet den Dialog zum Öffnen von Dateien.
   ''' </summary>
   Public Shared Function OpenFileBrowser(pParentWindow As Windows.Window, pstrDir As String, pstrTitle As String, pstrFileExt As String, pbolMultiSelect As Boolean) As String()
      Dim strResult() As String = {}
      Dim window As Win32WindowWrapper = Nothing
      If Not IsNothing(pParentWindow) Then
         ' The WPF window's handle is wrapped so the WinForms dialog is owned by it and stays in
         ' front of it.
         window = New Win32WindowWrapper(New System.Windows.Interop.WindowInteropHelper(pParentWindow).Handle)
      End If

      strResult = OpenFileBrowser(CType(window, Windows.Forms.IWin32Window), pstrDir, pstrTitle, pstrFileExt, pbolMultiSelect)
      Return strResult
   End Function

   ''' <summary>
   ''' Startet den Dialog zum Öffnen von Dateien.
   ''' </summary>
   Public Shared Function OpenFileBrowser(pParentWindow As Windows.Forms.IWin32Window, pstrDir As String, pstrTitle As String, pstrFileExt As String, pbolMultiSelect As Boolean) As String()
      ' Returns an empty array on cancel. Filter must use the "Text|*.ext" form, otherwise setting
      ' it throws.
      Dim strResult() As String = {}
      Dim ofdLoad As New Windows.Forms.OpenFileDialog
      With ofdLoad
         .Multiselect = pbolMultiSelect
         .InitialDirectory = pstrDir
         .Title = pstrTitle
         .Filter = pstrFileExt
      End With

      Dim result As DialogResult
      If Not IsNothing(pParentWindow) Then
         result = ofdLoad.ShowDialog(pParentWindow)
      Else
         result = ofdLoad.ShowDialog()
      End If

      If (result = DialogResult.OK) Then
         strResult = ofdLoad.FileNames()
      End If
      ofdLoad.Dispose()
      Return strResult
   End Function

   ''' <summary>
   ''' Startet den Dialog zum Öffnen von Ordnern.
   ''' </summary>
   Public Shared Function OpenFolderBrowser(pstrDir As String, pbolAllowAddNewFolder As Boolean, pstrTitle As String) As String
      Return OpenFolderBrowser(CType(Nothing, Windows.Forms.IWin32Window), pstrDir, pbolAllowAddNewFolder, pstrTitle)
   End Function

   ''' <summary>
   ''' Startet den Dialog zum Öffnen von Ordnern.
   ''' </summary>
   Public Shared Function OpenFolderBrowser(pParentWindow As Windows.Window, pstrDir As String, pbolAllowAddNewFolder As Boolean, pstrTitle As String) As String
      Dim strResult As String = ""
      Dim window As Win32WindowWrapper = Nothing
      If Not IsNothing(pParentWindow) Then
         window = New Win32WindowWrapper(New System.Windows.Interop.WindowInteropHelper(pParentWindow).Handle)
      End If
      strResult = OpenFolderBrowser(CType(window, Windows.Forms.IWin32Window), pstrDir, pbolAllowAddNewFolder, pstrTitle)
      Return strResult
   End Function

   ''' <summary>
   ''' Startet den Dialog zum Öffnen von Ordnern.
   ''' </summary>
   Public Shared Function OpenFolderBrowser(pParentWindow As Windows.Forms.IWin32Window, pstrDir As String, pbolAllowAddNewFolder As Boolean, pstrTitle As String) As String
      ' Returns "" when the dialog is cancelled.
      Dim strResult As String = ""
      Dim fbdLoad As New Windows.Forms.FolderBrowserDialog
      With fbdLoad
         .SelectedPath = pstrDir
         .ShowNewFolderButton = pbolAllowAddNewFolder
         .Description = pstrTitle
      End With

      Dim result As DialogResult
      If Not IsNothing(pParentWindow) Then
         result = fbdLoad.ShowDialog(pParentWindow)
      Else
         result = fbdLoad.ShowDialog()
      End If

      If result = DialogResult.OK Then
         strResult = fbdLoad.SelectedPath()
      End If
      fbdLoad.Dispose()
      Return strResult
   End Function

   ''' <summary>
   ''' Ersetzen der ungeeigneten Zeichen aus Path.GetInvalidFileNameChars()
   ''' </summary>
   ''' <param name="pstrFileName">Zu bearbeitender String / Dateinname</param>
   ''' <param name="pstrSubstString">String, der die ungeeigneten Zeichen ersetzt</param>
   ''' <returns>Bearbeiteter String / Dateiname ohne ungeeignete Zeichen</returns>
   Public Shared Function ReplaceInvalidFileNameChars(pstrFileName As String, pstrSubstString As String) As String
      ' The invalid set includes "\", "/" and ":", so full paths are flattened. Example: "a/b:c"
      ' with "_" gives "a_b_c". Null or empty input is returned unchanged.
      Dim lstrResult As String = pstrFileName
      Dim llstInvalidChars As List(Of Char) = Path.GetInvalidFileNameChars.ToList
      If Not String.IsNullOrEmpty(lstrResult) Then
         llstInvalidChars.ForEach(Sub(c) lstrResult = lstrResult.Replace(c, pstrSubstString))
      End If
      Return lstrResult
   End Function

   ''' <summary>
   ''' Startet den Dialog zum Speichern von Dateien.
   ''' </summary>
   Public Shared Function SaveFileBrowser(pstrDir As String, pstrFileName As String, pstrTitle As String, pstrDefaultExt As String, pstrFileExt As String) As String
      Return SaveFileBrowser(CType(Nothing, Windows.Forms.IWin32Window), pstrDir, pstrFileName, pstrTitle, pstrDefaultExt, pstrFileExt)
   End Function

   ''' <summary>
   ''' Startet den Dialog zum Speichern von Dateien.
   ''' </summary>
   Public Shared Function SaveFileBrowser(pParentWindow As Windows.Window, pstrDir As String, pstrFileName As String, pstrTitle As String, pstrDefaultExt As String, pstrFileExt As String) As String
      Dim strResult As String = ""
      Dim window As Win32WindowWrapper = Nothing
      If Not IsNothing(pParentWindow) Then
         window = New Win32WindowWrapper(New System.Windows.Interop.WindowInteropHelper(pParentWindow).Handle)
      End If
      strResult = SaveFileBrowser(CType(window, Windows.Forms.IWin32Window), pstrDir, pstrFileName, pstrTitle, pstrDefaultExt, pstrFileExt)
      Return strResult
   End Function

   ''' <summary>
   ''' Startet den Dialog zum Speichern von Dateien.
   ''' </summary>
   Public Shared Function SaveFileBrowser(pParentWindow As Windows.Forms.IWin32Window, pstrDir As String, pstrFileName As String, pstrTitle As String, pstrDefaultExt As String, pstrFileExt As String) As String
      ' Returns "" on cancel. DefaultExt is appended when the user types a name without an
      ' extension.
      Dim strResult As String = ""
      Dim sfdSave As New Windows.Forms.SaveFileDialog
      With sfdSave
         .DefaultExt = pstrDefaultExt
         .InitialDirectory = pstrDir
         .FileName = pstrFileName
         .Title = pstrTitle
         .Filter = pstrFileExt
      End With

      Dim result As DialogResult
      If Not IsNothing(pParentWindow) Then
         result = sfdSave.ShowDialog(pParentWindow)
      Else
         result = sfdSave.ShowDialog()
      End If
      If (result = DialogResult.OK) Then
         strResult = sfdSave.FileName()
      End If
      sfdSave.Dispose()
      Return strResult
   End Function

End Class
End Namespace
