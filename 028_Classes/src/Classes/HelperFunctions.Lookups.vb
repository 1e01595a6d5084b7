' Loads start-up settings and resolves program-specific names, files and versions for the partial
' HelperFunctions class. Command-line arguments are parsed once into the AppSettings singleton.
' Other methods map a program name to an executable file name or a version entry, pick the
' database type from calsavex.ini, and list files to keep from an INI file. The methods share no
' state beyond AppSettings.Instance and AppSettings.AktuellesJahr, so they can be called in any
' order. Most methods catch their own errors and return an empty value, but GetDbProvider throws
' on empty input and GetFileVersionFromZip lets extraction errors propagate.
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml.Serialization
Imports Common.VB.Classes
Imports Common.VB.Classes.ConfigValues
Imports Common.VB.Classes.Logging
Imports Common.VB.Classes.LanguageHelper
Imports Common.VB.Classes.FileHelper
Imports Common.VB.Classes.StandardValues
Imports Common.VB.Classes.DataAccess
Imports Common.VB.Classes.RegistryEntries
Imports Common.VB.frmSetup
Imports Common.VB.Classes.StandardValues.Language
Imports Classes.ConfigValues
Imports Microsoft.Win32
Imports Microsoft.SqlServer.Management.Smo
Imports Oracle.DataAccess.Client

Namespace Classes
Partial Public Class HelperFunctions

    ''' <summary>
    ''' Versucht die Werte der Eigenschaften in AppSettings aus einer Liste von Kommandozeilen-Parametern zu laden.
    ''' Und speichert diese in der Singelton-Instanz der Klasse AppSettings.
    ''' </summary>
    ''' <returns>Wahr, wenn die Kommandozeilen-Parameter erfolgreich geladen werden konnten, sonst Falsch.</returns>
    ''' <remarks>Es werden auch Standard-Werte (Default-Values) für einige Eigenschaften gesetzt
    ''' </remarks>
    Public Shared Function GetAppSettingsCommandLines(pCmdLineArgs As String()) As Boolean
        ' Stays False unless parsing and every assignment finish, so a caught exception makes the
        ' method return False.
        Dim lSuccess As Boolean = False
        Try
            ' Die Kommandozeilenargumente als Eigenschaften von AppSettings parsen
            ' Bsp.: "AppPath=C:\Programme\XYZ"' durch AppSettings.Current.AppPath = "C:\Programme\XYZ" ersetzen.
            Dim lstrResult As String = ""
            ' Names are matched without regard to case, so "apppath=X" is found by the lookup for
            ' "AppPath". Add throws on a repeated name, such as "AppPath=A" followed by
            ' "apppath=B". The catch then returns False before any AppSettings value is assigned,
            ' because parsing runs before the assignments.
            Dim lcolCmdLineArguments As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            ' Kommandozeilenargumente parsen
            For i As Integer = 0 To pCmdLineArgs.Length - 1
                ' A Nothing array or element makes Length or IndexOf throw, which the catch turns
                ' into a False result.
                Dim SingleCommandLine As String = pCmdLineArgs(i)
                ' Only the first "=" splits the argument. "AppPath=C:\a=b" gives the name
                ' "AppPath" and the value "C:\a=b".
                Dim lintPos As Integer = SingleCommandLine.IndexOf("=")
                ' An argument without "=", such as "RestartedAsAdmin", becomes a name with an
                ' empty value. "=x" gives an empty name with the value "x".
                Dim lstrArgName As String = If(lintPos < 0, SingleCommandLine, SingleCommandLine.Substring(0, lintPos))
                Dim lstrArgValue As String = If(lintPos < 0, "", SingleCommandLine.Substring(lintPos + 1))
                lcolCmdLineArguments.Add(lstrArgName, lstrArgValue)
            Next

            ' Each setting is reset before its lookup, so a value from an earlier call does not
            ' survive when the argument is missing this time.
            AppSettings.Instance.AppPath = ""
            If lcolCmdLineArguments.TryGetValue("AppPath", lstrResult) Then
                AppSettings.Instance.AppPath = lstrResult
            End If

            AppSettings.Instance.AppPathOfCaller = ""
            If lcolCmdLineArguments.TryGetValue("AppPathOfCaller", lstrResult) Then
                AppSettings.Instance.AppPathOfCaller = lstrResult
            End If

            ' The boolean switches depend only on whether the name is present, and the value is
            ' ignored. "RestartedAsAdmin=False" still sets True.
            AppSettings.Instance.RestartedAsAdmin = False
            If lcolCmdLineArguments.TryGetValue("RestartedAsAdmin", lstrResult) Then
                AppSettings.Instance.RestartedAsAdmin = True
            End If

            AppSettings.Instance.VelvelorPfadLokalAngelegt = False
            If lcolCmdLineArguments.TryGetValue("VelvelorPfadLokalAngelegt", lstrResult) Then
                AppSettings.Instance.VelvelorPfadLokalAngelegt = True
            End If

            AppSettings.Instance.VelvelorNichtStarten = False
            If lcolCmdLineArguments.TryGetValue("VelvelorNichtStarten", lstrResult) Then
                AppSettings.Instance.VelvelorNichtStarten = True
            End If

            ' Reached only when every lookup and assignment above has run without an exception.
            lSuccess = True
        Catch ex As Exception
            ' Failures are shown in a modal message box and are not written to the log, so a
            ' caller without a user interface gets only the False result.
            MsgBox("Fehler: " & ex.Message & Constants.vbNewLine & "In Modul: frmStart.GetAppSettingsCommandLines()", MsgBoxStyle.Critical, "Setup")
        End Try
        Return lSuccess
    End Function

    ''' <summary>
    ''' Decides how an installation stores its data by looking at the calsavex.ini in the given
    ''' network folder. An empty or Nothing path throws ArgumentException instead of returning
    ''' Undefined.
    ''' </summary>
    Public Shared Function GetDbProvider(ByVal pstrVelvelorPfadNetz As String) As EnumDBType
        If (String.IsNullOrEmpty(pstrVelvelorPfadNetz)) Then
            Throw New ArgumentException(String.Format("""{0}"" kann nicht NULL oder leer sein.", NameOf(pstrVelvelorPfadNetz)), NameOf(pstrVelvelorPfadNetz))
        End If

        ' Trimming before appending works with or without a trailing backslash. Both
        ' "\\srv\Velvelor" and "\\srv\Velvelor\" give "\\srv\Velvelor\calsavex.ini".
        Dim lstrCALSAVEXIni As String = pstrVelvelorPfadNetz.TrimEnd("\") & "\" & "calsavex.ini"
        ' A missing calsavex.ini is reported as Undefined rather than JET, so callers can tell "no
        ' installation found" from a file database.
        If (Not File.Exists(lstrCALSAVEXIni)) Then Return EnumDBType.Undefined
        ' Any non-empty value of the Version/SQLServer entry selects SQL. An empty or missing
        ' entry falls through to JET, as long as the file itself exists.
        If (Not String.IsNullOrEmpty(IniFileHelper.ReadFromIni("Version", "SQLServer", "", lstrCALSAVEXIni))) Then
            Return EnumDBType.SQL
        Else
            Return EnumDBType.JET
        End If
    End Function
    ''' <summary>
    ''' Maps a program name to the executable file that belongs to it, comparing both sides in upper
    ''' case so that "winplaner" and "WinPlaner" match. Names that are not listed return an empty
    ''' string.
    ''' </summary>
    Public Shared Function GetExeNameByProgramInstalled(ByVal pstrProgName As String) As String
        Try
            Dim lstrProgramExeName As String = String.Empty
            Dim lstrProgNameUCase As String = UCase$(pstrProgName)
            ' Velvelor is the only entry whose file name is built from a setting. Every other
            ' branch returns a fixed file name.
            If lstrProgNameUCase = UCase$("VelveLor") Then
                ' The Velvelor program file carries the current year, so AktuellesJahr = 2024 gives
                ' "Velvelor2024.exe".
                lstrProgramExeName = "Velvelor" & AppSettings.AktuellesJahr.ToString & ".exe"
            ElseIf lstrProgNameUCase = UCase$("WinArchivDMS") Then
                lstrProgramExeName = "WinArchivDMS.exe"
            ElseIf lstrProgNameUCase = UCase$("WinArchivDMSUpdate") Then
                lstrProgramExeName = "WinArchivDMSUpdate.exe"
            ElseIf lstrProgNameUCase = UCase$("IxtaRex") Then
                lstrProgramExeName = "IxtaRex.exe"
            ElseIf lstrProgNameUCase = UCase$("GoogleMapsBemassung") Then
                lstrProgramExeName = "GoogleMapsBemassung.exe"
            ElseIf lstrProgNameUCase = UCase$("OeNormXML") Then
                lstrProgramExeName = "OeNormXML.exe"
            ElseIf lstrProgNameUCase = UCase$("PhotoAppSynchro") Then
                lstrProgramExeName = "PhotoAppSynchro.exe"
            ElseIf lstrProgNameUCase = UCase$("ProjektAssistent") Then
                lstrProgramExeName = "ProjektAssistent.exe"
            ElseIf lstrProgNameUCase = UCase("WinCADImporter") Then
                lstrProgramExeName = "WinCADImporter.exe"
            ElseIf lstrProgNameUCase = UCase$("WinRTF") Then
                lstrProgramExeName = "WinRTF.exe"
            ElseIf lstrProgNameUCase = UCase("DATEVImportExport") Then
                lstrProgramExeName = "DATEVImportExport.exe"
            ElseIf lstrProgNameUCase = UCase$("ChefInfoSystem") Then
                lstrProgramExeName = "ChefInfoSystem.exe"
            ElseIf lstrProgNameUCase = UCase("GoBD") Then
                lstrProgramExeName = "GoBD.exe"
            ElseIf lstrProgNameUCase = UCase("LANNOVEL") Then
                ' The file name is not always the program name plus ".exe". For example, LANNOVEL,
                ' WinOP, WinControl, CodexOutlookAnbindung, AbgleichVelvelorConsole and IDS map to
                ' names that differ from the key.
                lstrProgramExeName = "LANNOVELSchnittstelle.exe"
            ElseIf lstrProgNameUCase = UCase$("DATEV LODAS") OrElse lstrProgNameUCase = UCase$("DATEV Lohn und Gehalt") Then
                lstrProgramExeName = "de.eltetor.dbToLodasAsciiConverter.starter.exe"
            ElseIf lstrProgNameUCase = UCase("KalkWerteKopieren") Then
                lstrProgramExeName = "KalkWerteKopieren.exe"
            ElseIf lstrProgNameUCase = UCase$("CodexDatanorm") Then
                lstrProgramExeName = "CodexDatanorm.exe"
            ElseIf lstrProgNameUCase = UCase$("WinBZP") Then
                lstrProgramExeName = "WinBZP.exe"
            ElseIf lstrProgNameUCase = UCase$("WinPlaner") Then
                lstrProgramExeName = "WinPlaner.exe"
            ElseIf lstrProgNameUCase = UCase$("WinReport") Then
                lstrProgramExeName = "WinReport.exe"
            ElseIf lstrProgNameUCase = UCase$("WinArchiv") Then
                lstrProgramExeName = "WinArchiv.exe"
            ElseIf lstrProgNameUCase = UCase$("WinOP") Then
                lstrProgramExeName = "OP.exe"
            ElseIf lstrProgNameUCase = UCase$("WinTelefonie") Then
                lstrProgramExeName = "WinTelefonie.exe"
            ElseIf lstrProgNameUCase = UCase$("WinTelefoniePlus") Then
                lstrProgramExeName = "WinTelefoniePlus.exe"
            ElseIf lstrProgNameUCase = UCase$("WinControl") Then
                lstrProgramExeName = "Geräteverwaltung.exe"
            ElseIf lstrProgNameUCase = UCase$("WinBarcode") Then
                lstrProgramExeName = "WinBarcode.exe"
            ElseIf lstrProgNameUCase = UCase$("WinGALLENEX") Then
                lstrProgramExeName = "WinGALLENEX.exe"
            ElseIf lstrProgNameUCase = UCase$("ProfiBuchen") Then
                lstrProgramExeName = "ProfiBuchen.exe"
            ElseIf lstrProgNameUCase = UCase$("AlvaRia") Then
                lstrProgramExeName = "AlvaRia.exe"
            ElseIf lstrProgNameUCase = UCase("CodexOutlookAnbindung") Then
                lstrProgramExeName = "Codex.AddressSynchronizer.UI.exe"
            ElseIf lstrProgNameUCase = UCase("DrohnenAufmass") Then
                lstrProgramExeName = "DrohnenAufmass.exe"
            ElseIf lstrProgNameUCase = UCase("WinConfig") Then
                lstrProgramExeName = "WinConfig.exe"
            ElseIf lstrProgNameUCase = UCase("AbgleichVelvelorConsole") Then
                lstrProgramExeName = "AbgleichVelvelor.Console.exe"
            ElseIf lstrProgNameUCase = UCase("MailAnhangImport") Then
                lstrProgramExeName = "MailAnhangImport.exe"
            ElseIf lstrProgNameUCase = UCase("ERechnungExport") Then
                lstrProgramExeName = "ERechnungExport.exe"
            ElseIf lstrProgNameUCase = UCase("IDS") Then
                lstrProgramExeName = "Codex.IDSWrapper.exe"
            ElseIf lstrProgNameUCase = UCase("WinMailPro") Then
                lstrProgramExeName = "WinMailPro.exe"
            End If
            ' An empty result means the name matched no branch, so callers must check for it
            ' before building a path.
            Return lstrProgramExeName
        Catch ex As Exception
            ' Errors are logged at Information level and reported as an empty name, the same
            ' result as for an unknown program.
            Common.VB.Classes.Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Information)
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Collects the file names listed for one ZIP archive in FilesNichtUeberschreiben.ini in the
    ''' restore folder, in key order.
    ''' </summary>
    Public Shared Function GetFilesNotToOverwrite(ByVal pstrZipName As String, ByVal pstrVelvelorPfadRestore As String) As List(Of String)
        Dim lstrEintrag As String = ""
        Dim i As Integer = 0
        Dim lstrZipNameOhneEndung As String = ""
        Dim llistFiles As New List(Of String)

        Try
            ' The section name is the ZIP name without its last extension, upper-cased below.
            ' "Velvelor.zip" gives "VELVELOR" and "a.b.zip" gives "A.B". A name without "." makes
            ' Substring throw, which returns an empty list.
            lstrZipNameOhneEndung = pstrZipName.Substring(0, pstrZipName.LastIndexOf("."))

            Do
                i += 1
                ' Keys are read as 1, 2, 3 and so on, and the first empty entry ends the loop. A
                ' gap in the numbering hides every later entry. The folder is concatenated without
                ' a separator, so pstrVelvelorPfadRestore must already end with "\".
                lstrEintrag = IniFileHelper.ReadFromIni(UCase$(lstrZipNameOhneEndung), i, "", pstrVelvelorPfadRestore & "FilesNichtUeberschreiben.ini")
                ' Keeps the empty read that ends the loop out of the result.
                If Not String.IsNullOrEmpty(lstrEintrag) Then
                    llistFiles.Add(lstrEintrag)
                End If
            Loop Until String.IsNullOrEmpty(lstrEintrag)

            Return llistFiles
        Catch ex As Exception
            ' An error returns an empty list, the same result as an archive with no entries.
            Return New List(Of String)
        End Try
    End Function
    ''' <summary>
    ''' Liest aus einer CODEX-Datei die Version im EXE-Header aus
    ''' </summary>
    ''' <param name="pstrZipFile">Versionsdatei als ZIP-Datei</param>
    Public Shared Function GetFileVersionFromZip(pstrZipFile As String, pstrZielOrdner As String, pstrFile As String) As String
        ' Extracts a single entry from the archive and returns the file version of the extracted
        ' copy. No handler wraps the calls, so extraction or read errors reach the caller.
        Dim strVersion As String = ""
        ' Overwrite.Always replaces any older copy already in the target folder, so the version
        ' read afterwards belongs to the archive entry.
        ZipFileHelper.ExtractToDirectorySingleEntry(pstrZipFile, pstrZielOrdner, pstrFile, ZipFileHelper.Overwrite.Always, strVersion, Nothing)
        ' The version comes from the file on disk at pstrZielOrdner combined with pstrFile, so the
        ' entry must be extracted under that exact name.
        GetFileVersionFromZip = FileHelper.GetFileVersion(System.IO.Path.Combine(pstrZielOrdner, pstrFile))
    End Function
    Public Shared Function GetListeAllerCodexProgramme() As List(Of String)
        ' ToList copies the base names into a new list, so the year entries added below do not
        ' change CodexProgramNames.AllProgramNames.
        Dim llistAllCodexPrograms As List(Of String) = CodexProgramNames.AllProgramNames.ToList
        ' Adds one year-specific Velvelor name per past year from 2017 up to, but not including,
        ' the current year. For example, AktuellesJahr = 2025 adds Velvelor2017 to Velvelor2024,
        ' which is 8 entries. A current year of 2017 or earlier adds none.
        For i As Integer = 2017 To AppSettings.AktuellesJahr - 1
            ' The years are appended without a separator, as in "Velvelor2017". The Velvelor name
            ' with the current year is not added here.
            llistAllCodexPrograms.Add(String.Format("{0}{1}", "Velvelor", i))
        Next
        Return llistAllCodexPrograms
    End Function
    Public Shared Function GetListeAllerRegistryProgrammEintraege() As List(Of String)
        ' Returns a new list of ten fixed names on every call, so callers may change it without
        ' affecting later calls.
        Return New List(Of String) From {"Velvelor", "OP", "WinPlaner", "WinArchiv", "WinBarcode", "WinBZP", "WinControl",
                                         "WinTelefonie", "WinTelefoniePlus", "WinGALLENEX"}
    End Function

    ''' <summary>
    ''' Looks up the installed version of one program in VersionClient.ini, using the program name
    ''' as the section and "Version" as the key. An empty result means the name is not listed, the
    ''' entry is empty or an exception was caught.
    ''' </summary>
    Public Shared Function GetVersionFromClientIni(ByVal pstrVelvelorPfadLokal As String,
                                                   ByVal pstrProgramName As String,
                                                   ByRef prefstrErrorMsg As String) As String
        Dim lstrFoundVersion As String = ""
        Dim lstrClientIniFile As String = ""
        ' Cleared first, so an empty message after the call means that no exception occurred, even
        ' when the version is empty.
        prefstrErrorMsg = ""
        Try
            ' A Nothing path makes TrimEnd throw, and the catch turns that into an empty version
            ' with a message.
            pstrVelvelorPfadLokal = pstrVelvelorPfadLokal.TrimEnd("\")
            ' VersionClient.ini is read from the parent folder of the local path. For example,
            ' "C:\Codex\Velvelor\" is trimmed to "C:\Codex\Velvelor" and gives "C:\Codex\". A path
            ' without any "\" makes Substring throw, and the catch returns "" with the message.
            lstrClientIniFile = pstrVelvelorPfadLokal.Substring(0, pstrVelvelorPfadLokal.LastIndexOf("\")) & "\"
            pstrVelvelorPfadLokal = pstrVelvelorPfadLokal & "\"
            ' Names are compared in upper case, so the match ignores case. The section passed to
            ' ReadFromIni keeps its original spelling. Any name without a Case returns "".
            Select Case UCase$(pstrProgramName)
                Case UCase$("Velvelor")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("Velvelor", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinOP")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinOP", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("IxtaRex")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("IxtaRex", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("GoogleMapsBemassung")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("GoogleMapsBemassung", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("OeNormXML")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("OeNormXML", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("PhotoAppSynchro")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("PhotoAppSynchro", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("ProjektAssistent")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("ProjektAssistent", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinCADImporter")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinCADImporter", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinRTF")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinRTF", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("DATEVImportExport")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("DATEVImportExport", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("ChefInfoSystem")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("ChefInfoSystem", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("GoBD")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("GoBD", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("LANNOVEL")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("LANNOVEL", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("DATEV LODAS")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("DATEV LODAS", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("DATEV Lohn und Gehalt")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("DATEV Lohn und Gehalt", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase("KalkWerteKopieren")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("KalkWerteKopieren", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase("CodexDatanorm")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("CodexDatanorm", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("CodexOutlookAnbindung")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("CodexOutlookAnbindung", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("DrohnenAufmass")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("DrohnenAufmass", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case (UCase("ProfiBuchen"))
                    lstrFoundVersion = IniFileHelper.ReadFromIni("ProfiBuchen", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case (UCase("AlvaRia"))
                    lstrFoundVersion = IniFileHelper.ReadFromIni("AlvaRia", "Version", "", lstrClientIniFile & "VersionClient.ini")
                ' This list is not the same as the one in GetExeNameByProgramInstalled.
                ' WinLizenzierung, CDVelvelorInstall and CDWinOPInstall have a version entry here
                ' but no executable there.
                Case UCase$("WinLizenzierung")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinLizenzierung", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinReport")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinReport", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinBZP")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinBZP", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinPlaner")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinPlaner", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinArchiv")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinArchiv", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinBarcode")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinBarcode", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinControl")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinControl", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinTelefonie")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinTelefonie", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinTelefoniePlus")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinTelefoniePlus", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinArchivDMS")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinArchivDMS", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinArchivDMSUpdate")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinArchivDMSUpdate", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase$("WinGALLENEX")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinGALLENEX", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase("WinConfig")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinConfig", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase("AbgleichVelvelorConsole")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("AbgleichVelvelorConsole", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase("MailAnhangImport")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("MailAnhangImport", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase("ERechnungExport")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("ERechnungExport", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase("IDS")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("IDS", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase("WinMailPro")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("WinMailPro", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase("CDVelvelorInstall")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("CDVelvelorInstall", "Version", "", lstrClientIniFile & "VersionClient.ini")
                Case UCase("CDWinOPInstall")
                    lstrFoundVersion = IniFileHelper.ReadFromIni("CDWinOPInstall", "Version", "", lstrClientIniFile & "VersionClient.ini")
            End Select

            ' Holds the value read for the matched program, or "" when no Case matched.
            Return lstrFoundVersion
        Catch ex As Exception
            ' The message is returned to the caller and also logged, so the caller can show it
            ' without reading the log.
            prefstrErrorMsg = ex.Message.ToString()
            Common.VB.Classes.Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Information)
            ' Returns "" on error, the same value as a missing entry, so callers must check
            ' prefstrErrorMsg to tell the two cases apart.
            Return ""
        End Try
    End Function

End Class
End Namespace
