' Keeps a client installation in line with its settings: it runs the registration and desktop-link
' tools from the local program folder, reconciles per-program values under the Pfade and Setup
' registry keys, corrects stored program paths, sets permissions on the shared data folder and
' derives the network and local base paths. SetupPfadeErmitteln fills the path properties of
' AppSettings.Instance, including VelvelorPfadLokal, which RegistrierungenAusfuehren reads to find
' its tools, so it has to run first. Each of the two registry routines is a public wrapper that
' calls a private Intern function with check-only mode switched off. Exceptions are caught and
' logged, and most methods also hand the message back through a ByRef string.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Security.AccessControl

Namespace Classes
Partial Public Class HelperFunctions
    ''' <summary>
    ''' Runs up to four external tools in a fixed order and reports progress in four steps. A
    ''' failing tool does not stop the sequence: its error-stream text is appended as one line per
    ''' tool to prefstrErrorMsg. Only an exception ends the run early, and the remaining steps are
    ''' then skipped.
    ''' </summary>
    Public Shared Sub RegistrierungenAusfuehren(pbolSystemDateienRegistrieren As Boolean, pProgress As Common.VB.Classes.ProgressViewModel, ByRef prefstrErrorMsg As String)
        Dim ProcOptions As String = ""
        Dim ProcName As String = ""
        Dim iErrOut As Integer
        Dim strErrorStream As String = ""

        ' The message is reset here so that callers only see errors from this run.
        prefstrErrorMsg = ""

        Try
            pProgress.Clear()
            ' Four matches the four CurrentStep increments below; they also happen when a tool is
            ' skipped, so the bar still reaches its end.
            pProgress.StepsCount = 4
            pProgress.ProgressMsg1 = "Velvelor-Dateien registrieren"

            ' VelvelorPfadLokal ends with a backslash (SetupPfadeErmitteln adds it), so the tool
            ' file name can be appended directly.
            ProcName = AppSettings.Instance.VelvelorPfadLokal & "CDRegister.exe"
            ' The trailing backslash is trimmed before the closing quote because standard Windows
            ' command-line parsing reads \" as an escaped quote, which would swallow the end of
            ' the argument.
            ProcOptions = "/SILENT /dir=""" & AppSettings.Instance.VelvelorPfadLokal.TrimEnd("\"c) & """"
            Common.VB.Classes.ProcessHelper.StartProcess(ProcName, ProcOptions, True, iErrOut, strErrorStream, ProcessWindowStyle.Normal, 0, True)
            If Not String.IsNullOrEmpty(strErrorStream) Then
                prefstrErrorMsg = prefstrErrorMsg & "Fehler Velvelor-Dateien registrieren: " & strErrorStream & vbNewLine
            End If

            pProgress.CurrentStep += 1

            ' The WinOP tool only runs when the installed-programs list contains "WinOP", compared
            ' without regard to case.
            If AppSettings.Instance.ProgrammeInstalliert.Any(Function(progName As String) String.Equals(progName, "WinOP", StringComparison.OrdinalIgnoreCase)) Then
                pProgress.ProgressMsg1 = "WinOP-Dateien registrieren"
                ProcName = AppSettings.Instance.VelvelorPfadLokal & "CDOPRegister.exe"
                ProcOptions = "/SILENT /dir=""" & AppSettings.Instance.VelvelorPfadLokal.TrimEnd("\"c) & """"
                Common.VB.Classes.ProcessHelper.StartProcess(ProcName, ProcOptions, True, iErrOut, strErrorStream, ProcessWindowStyle.Normal, 0, True)
                If Not String.IsNullOrEmpty(strErrorStream) Then
                    prefstrErrorMsg = prefstrErrorMsg & "Fehler WinOP-Dateien registrieren: " & strErrorStream & vbNewLine
                End If
            End If

            pProgress.CurrentStep += 1
            pProgress.ProgressMsg1 = "Desktop-Verknüpfungen erstellen"
            ProcName = AppSettings.Instance.VelvelorPfadLokal & "CDSetDesktopLinks.exe"
            ProcOptions = "/SILENT /dir=""" & AppSettings.Instance.VelvelorPfadLokal.TrimEnd("\"c) & """"
            Common.VB.Classes.ProcessHelper.StartProcess(ProcName, ProcOptions, True, iErrOut, strErrorStream, ProcessWindowStyle.Normal, 0, True)
            If Not String.IsNullOrEmpty(strErrorStream) Then
                prefstrErrorMsg = prefstrErrorMsg & "Fehler Desktop-Verknüpfungen erstellen: " & strErrorStream & vbNewLine
            End If

            pProgress.CurrentStep += 1
            ' System files are registered only on request, and then with exactly one of two tools:
            ' the x64 tool on a 64-bit OS, otherwise the x32 tool.
            If pbolSystemDateienRegistrieren Then
                pProgress.ProgressMsg1 = "System-Dateien registrieren"
                If Common.VB.Classes.OSVersionHelper.Is64BitOS Then
                    ProcName = AppSettings.Instance.VelvelorPfadLokal & "CDRegister_x64.exe"
                    ProcOptions = "/SILENT /dir=""" & AppSettings.Instance.VelvelorPfadLokal.TrimEnd("\"c) & """"
                    Common.VB.Classes.ProcessHelper.StartProcess(ProcName, ProcOptions, True, iErrOut, strErrorStream, ProcessWindowStyle.Normal, 0, True)
                    If Not String.IsNullOrEmpty(strErrorStream) Then
                        prefstrErrorMsg = prefstrErrorMsg & "Fehler Velvelor-System-Dateien registrieren: " & strErrorStream & vbNewLine
                    End If
                Else
                    ProcName = AppSettings.Instance.VelvelorPfadLokal & "CDRegister_x32.exe"
                    ProcOptions = "/SILENT /dir=""" & AppSettings.Instance.VelvelorPfadLokal.TrimEnd("\"c) & """"
                    Common.VB.Classes.ProcessHelper.StartProcess(ProcName, ProcOptions, True, iErrOut, strErrorStream, ProcessWindowStyle.Normal, 0, True)
                    If Not String.IsNullOrEmpty(strErrorStream) Then
                        prefstrErrorMsg = prefstrErrorMsg & "Fehler Velvelor-System-Dateien registrieren: " & strErrorStream & vbNewLine
                    End If
                End If
            End If
            pProgress.CurrentStep += 1

        Catch ex As Exception
            ' The exception text is appended after any tool errors already collected, so earlier
            ' messages are kept.
            prefstrErrorMsg = prefstrErrorMsg & ex.Message.ToString
            Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Information, "")
        End Try
    End Sub

    ''' <summary>
    ''' Always performs the real update: check-only mode is passed as False, and the Boolean result
    ''' of the internal function is discarded.
    ''' </summary>
    Public Shared Sub RegistryEintraegeAktualisieren(plisProgrammeInstalliert As List(Of String), plisAlleRegistryProgrammEintraege As List(Of String), pstrVelvelorPfadNetz As String, pstrAppPathOfCaller As String, pbolRestartedAsAdmin As Boolean, ByRef prefstrErrorMsg As String)
        RegistryEintraegeAktualisierenIntern(plisProgrammeInstalliert, plisAlleRegistryProgrammEintraege, pstrVelvelorPfadNetz, pstrAppPathOfCaller, pbolRestartedAsAdmin, False, prefstrErrorMsg)
    End Sub
    ''' <summary>
    ''' Returns True when at least one registry value needed changing. When pbolNurPruefen is True
    ''' nothing is written and the function returns on the first needed change. Otherwise obsolete
    ''' entries are removed first and then missing ones are added. On an exception it returns
    ''' whatever had been found so far.
    ''' </summary>
    Private Shared Function RegistryEintraegeAktualisierenIntern(plisProgrammeInstalliert As List(Of String), plisAlleRegistryProgrammEintraege As List(Of String), pstrVelvelorPfadNetz As String, pstrAppPathOfCaller As String, pbolRestartedAsAdmin As Boolean, pbolNurPruefen As Boolean, ByRef prefstrErrorMsg As String) As Boolean
        prefstrErrorMsg = ""
        Dim bolKorrektur As Boolean = False
        Try
            Dim lisVarEintraegeErwartet As List(Of String) = ErmittleRegistryProgrammEintraegeErwartet(plisProgrammeInstalliert, plisAlleRegistryProgrammEintraege)
            Dim lisVarEintraegeVorhanden As List(Of String) = ErmittleRegistryProgrammEintraegeVorhanden(plisAlleRegistryProgrammEintraege)
            ' Missing entries are derived from the expected and present lists. Obsolete entries
            ' are derived from the installed programs and the present entries.
            Dim lisVarEintraegeFehlend As List(Of String) = ErmittleRegistryProgrammEintraegeFehlend(lisVarEintraegeErwartet, lisVarEintraegeVorhanden)
            Dim lisVarEintraegeObsolet As List(Of String) = ErmittleRegistryProgrammEintraegeObsolet(plisProgrammeInstalliert, lisVarEintraegeVorhanden)

            'Obsolete Information löschen
            For Each strObsolet As String In lisVarEintraegeObsolet
                ' An obsolete name is deleted from the Pfade key and from the Setup key
                ' separately, each only if a value exists there. Any non-Nothing value counts as
                ' existing, including an empty string.
                If Not IsNothing(Common.VB.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", strObsolet, True)) Then
                    If Not pbolNurPruefen Then
                        Common.VB.Classes.RegistryHelper.DelRegValue32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", strObsolet, True)
                    End If
                    bolKorrektur = True
                    ' In check mode the first hit already answers the question, so the remaining
                    ' names are not read.
                    If pbolNurPruefen Then Exit For
                End If
                If Not IsNothing(Common.VB.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Setup", strObsolet, True)) Then
                    If Not pbolNurPruefen Then
                        Common.VB.Classes.RegistryHelper.DelRegValue32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Setup", strObsolet, True)
                    End If
                    bolKorrektur = True
                    If pbolNurPruefen Then Exit For
                End If
            Next

            ' Stops here so that check mode does not go on to scan the missing entries once
            ' obsolete ones have already produced a True result.
            If pbolNurPruefen And bolKorrektur Then
                Return bolKorrektur
            End If

            'Fehlende Information ergänzen
            For Each strVarEintragName As String In lisVarEintraegeFehlend
                Dim strRegPathValue As String = Common.VB.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", strVarEintragName, True)
                'Hier Achtung: Unterscheidung: Name is nothing oder leer !!
                If String.IsNullOrEmpty(strRegPathValue) Then
                    If Not pbolNurPruefen Then
                        ' The path is built by CreateRegAppPath from the entry name, the network
                        ' path and the caller's path. The same helper supplies the expected value
                        ' in RegistryPfadEintraegeKorrigierenIntern, so both routines write the
                        ' same path.
                        strRegPathValue = HelperFunctions.CreateRegAppPath(strVarEintragName, pstrVelvelorPfadNetz, pstrAppPathOfCaller, pbolRestartedAsAdmin)
                        Common.VB.Classes.RegistryHelper.SetRegValue32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", strVarEintragName, strRegPathValue, True)
                    End If
                    bolKorrektur = True
                    If pbolNurPruefen Then Exit For
                End If
                Dim strRegSetupValue As String = Common.VB.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Setup", strVarEintragName, True)
                ' Any Setup value other than "3", including a missing one, is overwritten with
                ' "3". The path and Setup checks are independent, so an entry that already has a
                ' path can still get its Setup value corrected.
                If strRegSetupValue <> "3" Then
                    If Not pbolNurPruefen Then
                        strRegSetupValue = "3"
                        Common.VB.Classes.RegistryHelper.SetRegValue32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Setup", strVarEintragName, strRegSetupValue, True)
                    End If
                    bolKorrektur = True
                    If pbolNurPruefen Then Exit For
                End If
            Next
            Return bolKorrektur
        Catch ex As Exception
            ' Only the exception text is returned. Values changed before the failure stay changed.
            prefstrErrorMsg = ex.Message.ToString
            Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Information, "")
            Return bolKorrektur
        End Try
    End Function

    ''' <summary>
    ''' Corrects stored paths for real (check-only mode False) and discards the Boolean result.
    ''' </summary>
    Public Shared Sub RegistryPfadEintraegeKorrigieren(plisAlleRegistryProgrammEintraege As List(Of String), pstrVelvelorPfadNetz As String, penuDbProvider As Common.VB.Classes.DataAccess.EnumDBType, pstrAppPathOfCaller As String, pbolRestartedAsAdmin As Boolean, ByRef prefstrErrorMsg As String)
        RegistryPfadEintraegeKorrigierenIntern(plisAlleRegistryProgrammEintraege, pstrVelvelorPfadNetz, False, penuDbProvider, pstrAppPathOfCaller, pbolRestartedAsAdmin, prefstrErrorMsg)
    End Sub
    ''' <summary>
    ''' Only names that already have a Pfade value are considered; new entries are never created
    ''' here. The expected path comes from CreateRegAppPath, and an empty or UNC expected path
    ''' (starting with \\) is never written.
    ''' </summary>
    Private Shared Function RegistryPfadEintraegeKorrigierenIntern(plisAlleRegistryProgrammEintraege As List(Of String), pstrVelvelorPfadNetz As String, pbolNurPruefen As Boolean, penuDbProvider As Common.VB.Classes.DataAccess.EnumDBType, pstrAppPathOfCaller As String, pbolRestartedAsAdmin As Boolean, ByRef prefstrErrorMsg As String) As Boolean
        prefstrErrorMsg = ""
        Dim bolKorrektur As Boolean = False
        Try
            For Each strVarEintragName As String In plisAlleRegistryProgrammEintraege
                Dim strRegKey As String = Common.VB.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", strVarEintragName, True)
                If Not IsNothing(strRegKey) Then
                    'Pfade Korrigieren
                    Dim strExpectedPfad As String = HelperFunctions.CreateRegAppPath(strVarEintragName, pstrVelvelorPfadNetz, pstrAppPathOfCaller, pbolRestartedAsAdmin)
                    If Not String.IsNullOrEmpty(strExpectedPfad) Then
                        If Not strExpectedPfad.StartsWith("\\") Then
                            ' The rule depends on the provider. For a non-JET provider, any
                            ' case-insensitive difference causes a rewrite. For JET, only a stored
                            ' UNC value is replaced. Example: with JET, a stored
                            ' "\\server\share\app\" is replaced by the expected local path, while
                            ' a stored "D:\other\" is kept. With another provider, "c:\app\"
                            ' against "C:\App\" is equal and is left alone.
                            If (Not penuDbProvider = Common.VB.Classes.DataAccess.EnumDBType.JET And Not String.Equals(strRegKey, strExpectedPfad, StringComparison.OrdinalIgnoreCase)) Or (penuDbProvider = Common.VB.Classes.DataAccess.EnumDBType.JET And strRegKey.StartsWith("\\")) Then
                                If Not pbolNurPruefen Then
                                    Common.VB.Classes.RegistryHelper.SetRegValue32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", strVarEintragName, strExpectedPfad, True)
                                End If
                                bolKorrektur = True
                                If pbolNurPruefen Then Exit For
                            End If
                        End If
                    End If
                End If
            Next
            Return bolKorrektur
        Catch ex As Exception
            prefstrErrorMsg = ex.Message.ToString
            Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Information, "")
            Return bolKorrektur
        End Try
    End Function

    ''' <summary>
    ''' Replaces the access rules of the data folder under ProgramData. Authenticated users get
    ''' Modify, while the two built-in groups get FullControl; all three rules apply to subfolders
    ''' and files. If the folder does not exist, nothing happens. Any failure, such as missing
    ''' rights, is only logged.
    ''' </summary>
    Public Shared Sub SetFolderPermission()
        Try
            Dim folderPath As String = IO.Path.Combine(Common.VB.Classes.PathHelper.GetProgramDataDirectory, "Codex")

            If Directory.Exists(folderPath) Then
                Dim folderInfo As DirectoryInfo = New DirectoryInfo(folderPath)
                Dim oAC As DirectorySecurity = New DirectorySecurity

                ' The rules are added to a new, empty DirectorySecurity rather than the folder's
                ' current one, so the resulting list contains only these three rules.
                oAC.AddAccessRule(New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.AuthenticatedUserSid, Nothing),
                                                            FileSystemRights.Modify,
                                                            InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit,
                                                            PropagationFlags.None,
                                                            AccessControlType.Allow))
                oAC.AddAccessRule(New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.BuiltinAdministratorsSid, Nothing),
                                                            FileSystemRights.FullControl,
                                                            InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit,
                                                            PropagationFlags.None,
                                                            AccessControlType.Allow))
                oAC.AddAccessRule(New FileSystemAccessRule(New SecurityIdentifier(WellKnownSidType.BuiltinDomainSid, Nothing),
                                                            FileSystemRights.FullControl,
                                                            InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit,
                                                            PropagationFlags.None,
                                                            AccessControlType.Allow))
                ' The first argument marks the list as protected, so rules from the parent folder
                ' no longer flow into this folder.
                oAC.SetAccessRuleProtection(True, True) 'keine ererbten besitzrechte

                ' Writing the security object replaces the folder's access list as a whole, and
                ' the change reaches child items through the inheritance flags above.
                folderInfo.SetAccessControl(oAC)
            End If
        Catch ex As Exception
            Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Information, "")
        End Try
    End Sub

    ''' <summary>
    ''' Derives all base paths once and stores them in AppSettings.Instance for the other methods.
    ''' The network paths always end in a single backslash, and so does the local path.
    ''' </summary>
    Public Shared Sub SetupPfadeErmitteln(ByRef prefstrErrMsg As String)
        prefstrErrMsg = String.Empty
        Try
            With AppSettings.Instance
                'Netzknoten-Pfade
                Dim VelvelorPfadNetz As String = If(String.IsNullOrEmpty(.AppPath), My.Application.Info.DirectoryPath, .AppPath)
                ' TrimEnd removes every trailing backslash before exactly one is added back. For
                ' example, "X:\App\\" becomes "X:\App\", and "X:\App" also becomes "X:\App\".
                .VelvelorPfadNetz = VelvelorPfadNetz.TrimEnd("\"c) & "\"
                ' Path.Combine receives a base that already ends with a backslash, so the result
                ' is, for example, "X:\App\Setups\Restore\", keeping its trailing backslash from
                ' the literal.
                .VelvelorPfadNetzRestore = IO.Path.Combine(VelvelorPfadNetz.TrimEnd("\"c) & "\", "Setups\Restore\")
                .VelvelorPfadNetzClients = IO.Path.Combine(VelvelorPfadNetz.TrimEnd("\"c) & "\", "Setups\Clients\")
                .VelvelorPfadNetzSetup = IO.Path.Combine(VelvelorPfadNetz.TrimEnd("\"c) & "\", "Setups\")
                'Lokale Pfade
                .VelvelorPfadLokal = IO.Path.Combine(Common.VB.Classes.PathHelper.GetProgramDataDirectory, "Codex\Client\Velvelor\")
            End With
        Catch ex As Exception
            ' On an exception the properties already assigned keep their new values, while the
            ' rest keep their old ones.
            prefstrErrMsg = ex.Message
            Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Information, "")
        End Try
    End Sub

End Class
End Namespace
