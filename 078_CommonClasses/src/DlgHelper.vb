' Static helpers for Windows paths and for WinForms file and folder dialogs. GetDriveMappings asks
' WMI for mapped network drives, as drive keys such as "Z:" with UNC share values. ChangeDrive,
' GetUNCPath and GetComputerNameFromPath use that table to move between drive letters and UNC
' paths. Each dialog has three overloads: no owner, a WPF Window, or a WinForms IWin32Window. The
' first two only pick or wrap an owner handle and hand off to the IWin32Window overload, which
' shows the dialog. The other helpers build unique file names, file URLs and special-folder paths.
Imports System.IO
Imports System.Management
Imports System.Net
Imports System.Windows

Public Class PathHelper

    ''' <summary>
    ''' Any exception is swallowed, so a failing step returns pstrPath unchanged. Example: pstrPath
    ''' "D:\data\x.txt" with the app at "C:\Prog\app.exe" gives "C:\data\x.txt".
    ''' </summary>
    Public Shared Function ChangeDrive(pstrPath As String, pbolChangeUNCPath As Boolean, Optional pstrAppFilePath As String = "") As String
        ' ########################################################################################################
        ' Bei absoluten Pfaden den Laufwerksbuchstaben durch den Laufwerksbuchstaben von pstrAppFilePath ersetzen.
        ' Wenn pbolChangeUNCPath = True werden UNC-Pfade anhand der Laufwerks-Mappings umgesetzt,
        '  ansonsten werden UNC-Pfade nicht geändert.
        ' ########################################################################################################
        Dim strPath = pstrPath

        Try
            If String.IsNullOrEmpty(pstrPath) Then Exit Try
            ' Only paths with a drive letter, where the second character is ':', are rewritten.
            ' Relative and UNC input is returned as it is.
            If Mid(pstrPath, 2, 1) <> ":" Then Exit Try

            Dim strAppFilePath = pstrAppFilePath

            If String.IsNullOrEmpty(strAppFilePath) Then
                ' If GetEntryAssembly returns Nothing, reading Location throws and the catch
                ' returns the path unchanged.
                strAppFilePath = System.Reflection.Assembly.GetEntryAssembly.Location
            End If

            If String.IsNullOrEmpty(strAppFilePath) Then Exit Try

            strAppFilePath = Replace(strAppFilePath, "file:///", "")
            strAppFilePath = Replace(strAppFilePath, "file:", "")

            If String.IsNullOrEmpty(strAppFilePath) Then Exit Try

            ' Forward slashes are normalised first, so that a URI-style "//server/share" is also
            ' found by the UNC test below.
            strAppFilePath = Replace(strAppFilePath, "/", "\")

            Dim strDrive = ""

            If strAppFilePath.StartsWith("\\") Then
                If pbolChangeUNCPath = False Then Exit Try

                Dim dic = GetDriveMappings()
                ' Both sides get a trailing "\" so that "\\srv\app" does not match a mapping for
                ' "\\srv\ap". The comparison ignores case, and the first matching mapping wins.
                ' Example: app "\\srv\apps\tool.exe" with "M:" mapped to "\\srv\apps" yields drive
                ' "M".
                Dim kvpDrive = dic.FirstOrDefault(Function(kvp) (strAppFilePath & "\").StartsWith(kvp.Value & "\", StringComparison.InvariantCultureIgnoreCase))

                ' With no match, FirstOrDefault returns a default pair whose Key is Nothing, so
                ' the path stays unchanged.
                If String.IsNullOrEmpty(kvpDrive.Key) Then Exit Try

                strDrive = Left(kvpDrive.Key, 1)
            Else
                strDrive = Left(strAppFilePath, 1)    'Laufwerksbuchstabe aus pstrAppFilePath ermitteln
            End If

            ' Mid from position 2 keeps the ':' and the rest, so only the drive letter itself is
            ' swapped.
            strPath = strDrive & Mid(pstrPath, 2)   'Laufwerksbuchstaben durch strDrive ersetzen
        Catch ex As Exception

        End Try

        Return strPath
    End Function

    Public Shared Function CreateUniqueFilePath(pstrFilePath As String) As String
        ' ##########################################################
        ' Ermittelt einen eindeutigen Backup-Dateinamen.
        ' Es wird ein Zähler nach Dateiname erzeugt.
        ' ##########################################################
        Dim strBackupFile = ""
        ' The loop starts with the given path and keeps counting while a file or a folder of that
        ' name exists.
        Dim strNewBackupFile = pstrFilePath
        Dim i = 0

        Do Until Directory.Exists(strNewBackupFile) = False And File.Exists(strNewBackupFile) = False
            i = i + 1
            Dim strDir = Path.GetDirectoryName(pstrFilePath)
            ' Each candidate is built from the original name, so suffixes never stack. Example:
            ' "C:\b\log.txt" gives "C:\b\log_0001.txt", then "_0002". The "0000" format pads to
            ' four digits and grows longer after 9999.
            Dim strFile = Path.GetFileNameWithoutExtension(pstrFilePath) + "_" + i.ToString("0000") + Path.GetExtension(pstrFilePath)
            strNewBackupFile = Path.Combine(strDir, strFile)
        Loop

        Return strNewBackupFile
    End Function

    Public Shared Function FilePathToURL(pstrFilePath As String) As String
        ' ######################################################################
        ' Konvertiert einen Pfad in file-Protokoll URL.
        ' Laufwerksbuchstaben werden nicht codiert.
        ' ######################################################################
        Dim strRet = ""

        If Not String.IsNullOrEmpty(pstrFilePath) Then
            Dim lstStrings = New List(Of String)
            Array.ForEach(pstrFilePath.Split("\"), Sub(str As String)
                                                       If str.Contains(":") Then
                                                           lstStrings.Add(str)
                                                       Else
                                                           lstStrings.Add(WebUtility.UrlEncode(str).Replace("+", "%20"))
                                                       End If
                                                   End Sub)
            strRet = "file:///" & String.Join("/", lstStrings)
        End If

        Return strRet
    End Function

    Public Shared Function GetAppFilePath() As String
        ' Falls back to this library's own assembly when GetEntryAssembly returns Nothing.
        Dim objAsm = Reflection.Assembly.GetEntryAssembly
        If objAsm Is Nothing Then
            objAsm = Reflection.Assembly.GetExecutingAssembly
        End If

        Return objAsm.Location
    End Function


    Public Shared Function GetComputerName() As String
        ' ########################################################
        '  Ermittelt den Namen des aktuellen Rechners
        ' ########################################################
        Dim objCM As Devices.Computer = New Devices.Computer
        ' Uses the VB Devices.Computer object, which reports the local machine name.
        Return objCM.Name
    End Function

    Public Shared Function GetComputerNameFromPath(pstrPath As String) As String
        ' ########################################################
        '  Ermittelt den Namen des Rechners des angegebenen 
        '   aktuellen Programm-Pfades
        ' ########################################################
        Dim strComputer = ""
        Dim strCurrentComputer = PathHelper.GetComputerName

        ' A mapped drive letter is first turned into its UNC form, so the server name can be read
        ' from it.
        Dim strUNCPath = PathHelper.GetUNCPath(pstrPath)

        ' Empty input comes back empty from GetUNCPath and is reported as an error here.
        If String.IsNullOrEmpty(strUNCPath) Then
            Throw New Exception("Fehler: Programm-Pfad nicht gefunden:" & vbCrLf & pstrPath)
        End If

        If strUNCPath.StartsWith("\\") Then
            ' "\\srv\share\x" becomes "srv\share\x" after trimming, and the first segment "srv" is
            ' returned. Local or unmapped drive paths fall through to the current computer.
            strComputer = strUNCPath.TrimStart("\").Split("\")(0)
        Else
            strComputer = strCurrentComputer
        End If

        Return strComputer
    End Function

    Public Shared Function GetWindowsDirectory() As String
        ' ####################################################
        ' Ermittelt das Windows Systeme Verzeichnis
        ' ####################################################
        Dim strTmpPath = ""
        ' SpecialFolder.Windows is the Windows folder itself, not System32.
        strTmpPath = System.Environment.GetFolderPath(Environment.SpecialFolder.Windows).ToString()
        Return strTmpPath
    End Function

    Public Shared Function GetProgramDataDirectory() As String
        ' ####################################################
        ' Ermittelt das ProgramData Verzeichnis
        ' ####################################################
        Dim strTmpPath = ""
        ' CommonApplicationData is the machine-wide ProgramData folder, shared by all users.
        strTmpPath = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData).ToString()
        Return strTmpPath
    End Function

    ''' <summary>
    ''' Every call runs a fresh WMI query, so ChangeDrive and GetUNCPath query WMI again on each
    ''' use.
    ''' </summary>
    Public Shared Function GetDriveMappings() As Dictionary(Of String, String)
        Dim dic = New Dictionary(Of String, String)
        Dim disks As New Dictionary(Of String, String)
        ' In Win32_LogicalDisk, DriveType 4 marks network drives. DeviceID is the letter with a
        ' colon ("Z:"), and ProviderName is the UNC share.
        Dim query As New WqlObjectQuery("select DriveType,DeviceID,ProviderName from Win32_LogicalDisk where DriveType=4")
        Dim scope As New ManagementScope("\\.\root\CIMV2")
        Dim search As ManagementObjectSearcher
        Dim obj As ManagementObject
        ' Impersonation lets the query run with the caller's identity, and with it the caller's
        ' drive mappings.
        scope.Options.Impersonation = ImpersonationLevel.Impersonate
        scope.Options.EnablePrivileges = True
        search = New ManagementObjectSearcher(scope, query)
        '### If its Logical Network Drive
        For Each obj In search.Get
            ' Entries without a ProviderName are skipped. Dictionary.Add throws if the same
            ' DeviceID comes twice.
            If obj("ProviderName") IsNot Nothing Then disks.Add(obj("DeviceID").ToString(), obj("ProviderName").ToString())
        Next
        dic = disks
        Return dic
    End Function

    Public Shared Function GetTempPath() As String
        ' ####################################################
        ' Ermittelt das Temp-Verzeichnis
        ' ####################################################
        Dim objAsm = Reflection.Assembly.GetEntryAssembly
        If objAsm Is Nothing Then
            objAsm = Reflection.Assembly.GetExecutingAssembly
        End If

        ' Example: a temp path "C:\Temp\" with entry assembly "MyApp" gives "C:\Temp\MyApp". The
        ' folder is not created here.
        Return Path.GetTempPath.TrimEnd("\") & "\" & objAsm.GetName.Name
    End Function

    Public Shared Function GetUNCPath(pstrPath As String) As String
        ' #################################################################
        ' Konvertiert Laufwerksbuchstaben in einen UNC-Pfad
        ' #################################################################
        Dim strPath = ""

        ' Input of two characters or fewer, such as "Z:", is returned as is. A path starting with
        ' "\\" is already UNC.
        If pstrPath.Length > 2 Then
            If pstrPath.Substring(0, 2) = "\\" Then
                Return pstrPath
            End If
        Else
            Return pstrPath
        End If

        Dim dic = GetDriveMappings()
        ' The first two characters are taken as the drive key. The dictionary uses the default
        ' comparer, so letter case must match the DeviceID from WMI.
        Dim strDrive = pstrPath.Substring(0, 2)

        If dic.ContainsKey(strDrive) Then
            ' Example: "Z:\docs\a.txt" with "Z:" mapped to "\\srv\share" gives
            ' "\\srv\share\docs\a.txt". Unmapped or relative paths are returned unchanged.
            Return pstrPath.Replace(strDrive, dic(strDrive).ToString)
        End If

        Return pstrPath
    End Function

    Public Shared Function OpenFileBrowser(pstrDir As String, pstrTitle As String, pstrFileExt As String, pbolMultiSelect As Boolean) As String()
        ' Casting Nothing to IWin32Window picks the WinForms overload for this call and shows the
        ' dialog without an owner.
        Return PathHelper.OpenFileBrowser(CType(Nothing, Windows.Forms.IWin32Window), pstrDir, pstrTitle, pstrFileExt, pbolMultiSelect)
    End Function

    Public Shared Function OpenFileBrowser(pParentWindow As Windows.Window, pstrDir As String, pstrTitle As String, pstrFileExt As String, pbolMultiSelect As Boolean) As String()
        '#######################################################
        ' Ruft den Dateiauswahldialog auf
        '#######################################################
        Dim strFiles As String() = New String() {}
        Dim owin As Win32WindowWrapper = Nothing

        If Not IsNothing(pParentWindow) Then
            ' WindowInteropHelper gives the native handle of the WPF window. Wrapped in
            ' Win32WindowWrapper, it can own the WinForms dialog.
            Dim wih = New Interop.WindowInteropHelper(pParentWindow)
            owin = New Win32WindowWrapper(wih.Handle)
        End If

        strFiles = OpenFileBrowser(CType(owin, Windows.Forms.IWin32Window), pstrDir, pstrTitle, pstrFileExt, pbolMultiSelect)

        Return strFiles
    End Function

    Public Shared Function OpenFileBrowser(pParentWindow As Windows.Forms.IWin32Window, pstrDir As String, pstrTitle As String, pstrFileExt As String, pbolMultiSelect As Boolean) As String()
        '#######################################################
        ' Ruft den Dateiauswahldialog auf
        '#######################################################
        Dim strFiles As String() = New String() {}
        Dim fdlg As New Forms.OpenFileDialog
        Dim dlgResult As Forms.DialogResult
        fdlg.Multiselect = pbolMultiSelect
        fdlg.InitialDirectory = pstrDir
        fdlg.Title = pstrTitle
        ' pstrFileExt must be in the WinForms filter format, such as "Text|*.txt". A malformed
        ' filter makes the setter throw.
        fdlg.Filter = pstrFileExt

        If Not IsNothing(pParentWindow) Then
            dlgResult = fdlg.ShowDialog(pParentWindow)
        Else
            dlgResult = fdlg.ShowDialog()
        End If

        ' Cancel returns an empty array, never Nothing. With multiselect off, FileNames holds one
        ' path.
        If dlgResult = Forms.DialogResult.OK Then
            strFiles = fdlg.FileNames
        End If

        Return strFiles
    End Function

    Public Shared Function OpenFolderBrowser(pstrDir As String,
                                             pbolAllowAddNewFolder As Boolean,
                                             pstrTitle As String) As String
        ' The typed Nothing selects the IWin32Window overload, so the dialog opens without an
        ' owner.
        Return PathHelper.OpenFolderBrowser(CType(Nothing, Windows.Forms.IWin32Window), pstrDir, pbolAllowAddNewFolder, pstrTitle)
    End Function

    Public Shared Function OpenFolderBrowser(pParentWindow As Windows.Window,
                                             pstrDir As String,
                                             pbolAllowAddNewFolder As Boolean,
                                             pstrTitle As String) As String
        ' #######################################################
        ' Ruft den Ordnerauswahldialog auf
        ' #######################################################
        Dim strRet = ""
        Dim owin As Win32WindowWrapper = Nothing

        If Not IsNothing(pParentWindow) Then
            Dim wih = New Interop.WindowInteropHelper(pParentWindow)
            ' Same WPF-to-Win32 owner wrapping as for the file dialog.
            owin = New Win32WindowWrapper(wih.Handle)
        End If

        strRet = OpenFolderBrowser(CType(owin, Windows.Forms.IWin32Window), pstrDir, pbolAllowAddNewFolder, pstrTitle)

        Return strRet
    End Function

    Public Shared Function OpenFolderBrowser(pParentWindow As Windows.Forms.IWin32Window,
                                             pstrDir As String,
                                             pbolAllowAddNewFolder As Boolean,
                                             pstrTitle As String) As String
        ' #######################################################
        '  Ruft den Ordnerauswahldialog auf
        ' #######################################################
        Dim strRet = ""
        Dim fldlg As New Forms.FolderBrowserDialog
        Dim dlgResult As Forms.DialogResult

        fldlg.SelectedPath = pstrDir
        fldlg.ShowNewFolderButton = pbolAllowAddNewFolder
        fldlg.Description = pstrTitle

        If Not IsNothing(pParentWindow) Then
            dlgResult = fldlg.ShowDialog(pParentWindow)
        Else
            dlgResult = fldlg.ShowDialog()
        End If

        ' Cancel returns "". OK returns the selected folder.
        If dlgResult = Forms.DialogResult.OK Then
            strRet = fldlg.SelectedPath
        End If

        Return strRet
    End Function

    Public Shared Function ReplaceInvalidFileNameChars(pstrFileName As String, pstrSubstString As String) As String
        ' ################################################################
        ' Alle im Dateiname ungültigen Zeichen werden ersetzt.
        ' ################################################################
        Dim lstChars = System.IO.Path.GetInvalidFileNameChars.ToList
        Dim strFileName = pstrFileName

        If Not String.IsNullOrEmpty(strFileName) Then
            ' Each invalid character is replaced by the whole substitute string, which may be
            ' longer than one character. Example: "a:b?c" with "_" gives "a_b_c". Backslashes
            ' count as invalid too, so a path collapses into a single name.
            lstChars.ForEach(Sub(c As Char)
                                 strFileName = strFileName.Replace(c, pstrSubstString)
                             End Sub)
        End If

        Return strFileName
    End Function

    Public Shared Function SaveFileBrowser(pstrDir As String,
                                           pstrFileName As String,
                                           pstrTitle As String,
                                           pstrDefaultExt As String,
                                           pstrFileExt As String) As String
        ' The typed Nothing routes to the IWin32Window overload with no owner.
        Return PathHelper.SaveFileBrowser(CType(Nothing, Windows.Forms.IWin32Window), pstrDir, pstrFileName, pstrTitle, pstrDefaultExt, pstrFileExt)
    End Function

    Public Shared Function SaveFileBrowser(pParentWindow As Windows.Window,
                                           pstrDir As String,
                                           pstrFileName As String,
                                           pstrTitle As String,
                                           pstrDefaultExt As String,
                                           pstrFileExt As String) As String
        ' #######################################################
        '  Ruft den Datei-Speichern-Dialog auf
        ' #######################################################
        Dim strRet = ""
        Dim owin As Win32WindowWrapper = Nothing

        If Not IsNothing(pParentWindow) Then
            Dim wih = New Interop.WindowInteropHelper(pParentWindow)
            ' The WPF window handle is wrapped so the WinForms save dialog can use it as owner.
            owin = New Win32WindowWrapper(wih.Handle)
        End If

        strRet = SaveFileBrowser(CType(owin, Windows.Forms.IWin32Window), pstrDir, pstrFileName, pstrTitle, pstrDefaultExt, pstrFileExt)
        Return strRet
    End Function

    Public Shared Function SaveFileBrowser(pParentWindow As Windows.Forms.IWin32Window,
                                           pstrDir As String,
                                           pstrFileName As String,
                                           pstrTitle As String,
                                           pstrDefaultExt As String,
                                           pstrFileExt As String) As String
        ' #######################################################
        ' Ruft den Datei-Speichern-Dialog auf
        ' #######################################################
        Dim strFile = ""
        Dim fdlg As New Forms.SaveFileDialog
        Dim dlgResult As Forms.DialogResult

        ' DefaultExt is added when the user types a name without an extension.
        fdlg.DefaultExt = pstrDefaultExt
        fdlg.InitialDirectory = pstrDir
        fdlg.FileName = pstrFileName
        fdlg.Title = pstrTitle
        fdlg.Filter = pstrFileExt

        If Not IsNothing(pParentWindow) Then
            dlgResult = fdlg.ShowDialog(pParentWindow)
        Else
            dlgResult = fdlg.ShowDialog()
        End If

        ' Cancel returns "". OK returns the full chosen path.
        If dlgResult = Forms.DialogResult.OK Then
            strFile = fdlg.FileName
        End If

        Return strFile
    End Function

End Class


''' <summary>
''' Wraps a raw window handle as an IWin32Window, so a WPF window can be passed as owner to WinForms
''' dialogs.
''' </summary>
Public Class Win32WindowWrapper
    Implements System.Windows.Forms.IWin32Window

    ''' <summary>
    ''' The handle is stored as given and not checked.
    ''' </summary>
    Private _hwnd As IntPtr

    Public Sub New(handle As IntPtr)
        _hwnd = handle
    End Sub

    Public ReadOnly Property Handle As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return _hwnd
        End Get
    End Property
End Class
