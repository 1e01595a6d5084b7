' Carries out the setup steps as shared functions that the setup form calls one at a time, reading
' paths and the chosen programs from AppSettings. ErmittleZuKopierendeProgramme sets ZipName and
' both versions on each chosen ProgramInfo. DeleteFilesFromInstallPath, CopyFilesAndFolders and
' InstallationStarten open zips by that ZipName, so it must run first. SchreibeSetupINIDateien
' afterwards records the new versions, which the next run reads back as VorVersion. Programs whose
' InstallationsPfad is the INSTALLATION marker are add-ins: the copy steps skip them and only
' InstallationStarten handles them. Most steps collect failures and carry on rather than stopping
' at the first one.
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.Win32
Imports Common.VB.Classes

Namespace Classes
''' <summary>
''' Installations-Engine des Setups: Registry, Pfade, installierte Programme, Kopieren der Clients und des Restore-Ordners,
''' Entpacken der Programm-Zips (&lt;Name&gt;*.zip im Restore-Ordner) in die Installationspfade, INI-Dateien, Start von Velvelor.
''' Fehler kommen als Liste der nicht erledigten Einträge bzw. als Text in prefstrErrMsg zurück.
''' </summary>
Public Class HelperFunctionsSetup

    ''' <summary>
    ''' Die Programme in der Reihenfolge der Auswahl-Kästchen von frmMain (Index 0 bis 12)
    ''' </summary>
    Private Shared ReadOnly ProgrammNamen As String() = {"Velvelor", "WinOP", "WinPlaner", "WinArchiv", "OneNoteAddIn", "WinBarcode",
                                                         "WinGALLENEX", "WordAddIn", "WinBZP", "WinControl", "WinTelefonie", "WinTelefoniePlus", "WinCAD"}
    ''' <summary>
    ''' Used by GetInstallPath whenever AppSettings.VelvelorPfad is empty.
    ''' </summary>
    Private Const STANDARD_VELVELOR_PFAD As String = "C:\Calvario\Programme\Velvelor\"
    ''' <summary>
    ''' Marker that GetInstallPath returns instead of a folder for the two add-ins. The filters
    ''' below compare InstallationsPfad with it to separate add-ins from copied programs.
    ''' </summary>
    Private Const INSTALLATION As String = "INSTALLATION"
    Private Const REG_KEY_SYSTEM As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System"

#Region "Start"
    ''' <summary>
    ''' EnableLinkedConnections = 1 (wirkt erst nach einem Neustart): ist der Wert neu gesetzt, ist ein Neustart nötig;
    ''' kann er nicht gesetzt werden, False und der Schlüssel in prefstrRegKeysNichtGesetzt.
    ''' </summary>
    Public Shared Function SetzeRegistryEintraegeVorStart(ByRef prefbolNeustart As Boolean, ByRef prefstrRegKeysNichtGesetzt As String) As Boolean
        ' Both ByRef results are reset first, so the caller never sees values from an earlier
        ' call.
        prefbolNeustart = False
        prefstrRegKeysNichtGesetzt = ""
        ' A missing value reads as Nothing and becomes 0, so only an existing 1 returns early,
        ' without asking for a restart.
        If CInt(If(RegistryHelper.GetRegValue32(RegistryHive.LocalMachine, REG_KEY_SYSTEM, "EnableLinkedConnections", False), 0)) = 1 Then Return True
        Try
            ' Writing under HKLM can fail, for instance without administrator rights. The Catch
            ' then reports the full key.
            RegistryHelper.SetRegValue32(RegistryHive.LocalMachine, REG_KEY_SYSTEM, "EnableLinkedConnections", 1, True)
            prefbolNeustart = True
            Return True
        Catch ex As Exception
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            prefstrRegKeysNichtGesetzt = "HKLM\" & REG_KEY_SYSTEM & "\EnableLinkedConnections"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Server-Pfad von Velvelor: HKLM\Software\Codex\Pfade, Wert "Velvelor" ("" wenn nicht installiert)
    ''' </summary>
    Public Shared Function GetVelvelorInstallPath() As String
        Return If(RegistryHelper.GetRegString32(RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False), "")
    End Function

    ''' <summary>
    ''' SQL-Server, Benutzer und Passwort aus &lt;pstrVelvelorPfad&gt;\calsavex.ini [Version] (leerer Server = JET)
    ''' </summary>
    Public Shared Sub GetSQLServerInfos(pstrVelvelorPfad As String, ByRef prefstrSQLServer As String, ByRef prefstrSQLUser As String,
                                        ByRef prefstrSQLPasswort As String, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' A Nothing path becomes "", so the INI name is then relative to the current
            ' directory.
            Dim strIni As String = Path.Combine(If(pstrVelvelorPfad, ""), "calsavex.ini")
            ' Each key defaults to "", so a missing key or file yields empty values rather than an
            ' error.
            prefstrSQLServer = IniFileHelper.ReadFromIni("Version", "SQLServer", "", strIni)
            prefstrSQLUser = IniFileHelper.ReadFromIni("Version", "SQLUser", "", strIni)
            prefstrSQLPasswort = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", strIni)
        Catch ex As Exception
            ' On an exception, each ByRef value keeps whatever it held before or was already read.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    ''' <summary>
    ''' Alle Zip-Dateien in den Clients- und Restore-Ordnern des Setups
    ''' </summary>
    Public Shared Function GetListeAllerClientRestoreZips() As List(Of String)
        Dim lisZips As New List(Of String)
        For Each strPfad As String In {AppSettings.CDPfadClients, AppSettings.CDPfadRestore}
            ' A missing folder is skipped. Only the folders themselves are searched, not their
            ' subfolders.
            If Directory.Exists(strPfad) Then lisZips.AddRange(Directory.GetFiles(strPfad, "*.zip"))
        Next
        Return lisZips
    End Function

    ''' <summary>
    ''' Programme, die in &lt;Velvelor&gt;\Setups\InstallInfo.ini [PROGRAMME] mit 1 eingetragen sind
    ''' </summary>
    Public Shared Function ErmittleInstallierteProgramme(pstrVelvelorPfad As String, ByRef prefstrErrMsg As String) As List(Of ProgramInfo)
        prefstrErrMsg = ""
        Dim lisProgramme As New List(Of ProgramInfo)
        Try
            ' No path gives an empty list, not an error.
            If String.IsNullOrEmpty(pstrVelvelorPfad) Then Return lisProgramme
            Dim strIni As String = Path.Combine(pstrVelvelorPfad, "Setups\InstallInfo.ini")
            For Each strName As String In ProgrammNamen
                ' Only the exact value "1" counts. "0", other text or a missing key leave the
                ' program out.
                If IniFileHelper.ReadFromIni("PROGRAMME", strName, "", strIni) = "1" Then
                    ' The path comes from GetInstallPath, which works from
                    ' AppSettings.VelvelorPfad, not from pstrVelvelorPfad.
                    lisProgramme.Add(New ProgramInfo With {.Name = strName, .InstallationsPfad = GetInstallPath(strName)})
                End If
            Next
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return lisProgramme
    End Function
#End Region

#Region "Auswahl"
    Public Shared Function GetProgramNameByIndex(pintIndex As Integer) As String
        ' Valid indexes are 0 to 12, as in ProgrammNamen; anything else throws
        ' IndexOutOfRangeException.
        Return ProgrammNamen(pintIndex)
    End Function

    ''' <summary>
    ''' Velvelor und WinOP liegen im Velvelor-Pfad, die anderen Programme daneben (&lt;Eltern-Ordner&gt;\&lt;Name&gt;\),
    ''' die Add-Ins werden installiert
    ''' </summary>
    Public Shared Function GetInstallPath(pstrProgrammName As String) As String
        ' Trailing backslashes are cut off so that each case below can add exactly one.
        Dim strVelvelorPfad As String = If(String.IsNullOrEmpty(AppSettings.VelvelorPfad), STANDARD_VELVELOR_PFAD, AppSettings.VelvelorPfad).TrimEnd("\"c)
        Select Case UCase(pstrProgrammName)
            Case UCase("Velvelor"), UCase("WinOP")
                Return strVelvelorPfad & "\"
            Case UCase("OneNoteAddIn"), UCase("WordAddIn")
                Return INSTALLATION
            Case Else
                ' Example: base "D:\Apps\Main\" is trimmed to "D:\Apps\Main". The part up to and
                ' including its last backslash is "D:\Apps\", which gets the name, so "WinCAD"
                ' gives "D:\Apps\WinCAD\".
                Return strVelvelorPfad.Substring(0, strVelvelorPfad.LastIndexOf("\") + 1) & pstrProgrammName & "\"
        End Select
    End Function

    ''' <summary>
    ''' Meldung, wenn Word oder OneNote offen sind und ihr Add-In installiert werden soll
    ''' </summary>
    Public Shared Function PruefeOfficeProgrammeOffen(ByRef prefstrMsg As String) As Boolean
        prefstrMsg = ""
        ' A running process counts only if its add-in is among the chosen programs.
        Dim bolWordOffen As Boolean = IstAusgewaehlt("WordAddIn") AndAlso ProcessHelper.IsProcessRunning("WINWORD")
        Dim bolOneNoteOffen As Boolean = IstAusgewaehlt("OneNoteAddIn") AndAlso ProcessHelper.IsProcessRunning("ONENOTE")
        If bolWordOffen And bolOneNoteOffen Then
            prefstrMsg = "Bitte schließen Sie zuerst Word und OneNote, damit alle von Velvelor benötigten Dateien umkopiert werden können"
        ElseIf bolWordOffen Then
            prefstrMsg = "Bitte schließen Sie zuerst Word, damit alle von Velvelor benötigten Dateien umkopiert werden können."
        ElseIf bolOneNoteOffen Then
            prefstrMsg = "Bitte schließen Sie zuerst OneNote, damit alle von Velvelor benötigten Dateien umkopiert werden können."
        End If
        ' True exactly when one of the three messages was set.
        Return Not String.IsNullOrEmpty(prefstrMsg)
    End Function

    Private Shared Function IstAusgewaehlt(pstrName As String) As Boolean
        ' Case-insensitive name match against the chosen programs.
        Return AppSettings.ProgrammeInstallieren.Any(Function(pi) String.Equals(pi.Name, pstrName, StringComparison.InvariantCultureIgnoreCase))
    End Function

    ''' <summary>
    ''' Prozessnamen der Calvario-Programme (WinOP läuft als OP), dazu Velvelor der Vorjahre ab 2017
    ''' </summary>
    Public Shared Function GetListeAllerCalvarioProgramme() As List(Of String)
        ' The add-ins have no process entry in this list.
        Dim lisProgramme As New List(Of String) From {"Velvelor", "OP", "WinPlaner", "WinArchiv", "WinBarcode", "WinBZP", "WinControl",
                                                      "WinTelefonie", "WinTelefoniePlus", "WinGALLENEX", "WinCAD"}
        ' Adds one name with the year appended for each year from the loop start through
        ' AppSettings.AktuellesJahr; a lower current year adds none.
        For i As Integer = 2017 To AppSettings.AktuellesJahr
            lisProgramme.Add("Velvelor" & i.ToString)
        Next
        Return lisProgramme
    End Function

    ''' <summary>
    ''' Beendet die Programme; zurück kommen die, die nicht beendet werden konnten
    ''' </summary>
    Public Shared Function AlleProgrammeSchliessen(plisProgramme As List(Of String), pProgressBar As ProgressBar, ByRef prefstrMsg As String) As List(Of String)
        Dim lisNichtGeschlossen As New List(Of String)
        Dim objProgress As New ProgressBarHelper(pProgressBar)
        objProgress.SetProgressbar(0, plisProgramme.Count, 0, 1)
        For Each strProgramm As String In plisProgramme
            ' A program counts as not closed when the kill reports failure or the process is still
            ' running afterwards. OrElse skips the second check once the first has failed.
            If Not ProcessHelper.KillProcess(strProgramm, False, 10) OrElse ProcessHelper.IsProcessRunning(strProgramm) Then lisNichtGeschlossen.Add(strProgramm)
            objProgress.ProgressBarPerformStep()
        Next
        ' The message lists the programs that did close. Except also drops duplicates.
        prefstrMsg = String.Join(", ", plisProgramme.Except(lisNichtGeschlossen))
        Return lisNichtGeschlossen
    End Function
#End Region

#Region "Installation"
    ''' <summary>
    ''' Legt die Setups-Ordner von Velvelor und die in der Pfad-Auswahl bestätigten Pfade an; zurück kommen die,
    ''' die nicht angelegt werden konnten
    ''' </summary>
    Public Shared Function InstallationsPfadeAnlegen(ByRef prefstrErrMsg As String) As List(Of String)
        prefstrErrMsg = ""
        Dim lisNichtAngelegt As New List(Of String)
        ' The four fixed paths come first, then the extra paths from AppSettings.PfadeAnlegen.
        ' CreateDirectory does nothing for an existing folder and creates missing parent folders.
        For Each strPfad As String In {AppSettings.VelvelorPfad, AppSettings.VelvelorPfadSetup, AppSettings.VelvelorPfadClient, AppSettings.VelvelorPfadRestore}.Concat(AppSettings.PfadeAnlegen)
            Try
                Directory.CreateDirectory(strPfad)
            Catch ex As Exception
                lisNichtAngelegt.Add(strPfad)
                ' Overwritten on each failure, so only the last message remains, while the list
                ' names every path that failed.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        Next
        Return lisNichtAngelegt
    End Function

    Public Shared Function KopiereClients(pProgressBar As ProgressBar, pInfo As Action(Of String), ByRef prefstrErrMsg As String) As List(Of String)
        Return KopiereOrdner(AppSettings.CDPfadClients, AppSettings.VelvelorPfadClient, pProgressBar, pInfo, prefstrErrMsg)
    End Function

    Public Shared Function KopiereRestore(pProgressBar As ProgressBar, pInfo As Action(Of String), ByRef prefstrErrMsg As String) As List(Of String)
        Return KopiereOrdner(AppSettings.CDPfadRestore, AppSettings.VelvelorPfadRestore, pProgressBar, pInfo, prefstrErrMsg)
    End Function

    ''' <summary>
    ''' Kopiert alle Dateien (mit Unterordnern) von pstrQuelle nach pstrZiel; zurück kommen die, die nicht kopiert wurden
    ''' </summary>
    Private Shared Function KopiereOrdner(pstrQuelle As String, pstrZiel As String, pProgressBar As ProgressBar, pInfo As Action(Of String), ByRef prefstrErrMsg As String) As List(Of String)
        prefstrErrMsg = ""
        Dim lisNichtKopiert As New List(Of String)
        ' A missing source gives an empty list, not an error. Copying a folder onto itself is
        ' avoided by comparing full paths case-insensitively.
        If Not Directory.Exists(pstrQuelle) OrElse String.Equals(Path.GetFullPath(pstrQuelle), Path.GetFullPath(pstrZiel), StringComparison.InvariantCultureIgnoreCase) Then Return lisNichtKopiert
        Dim aryDateien As String() = Directory.GetFiles(pstrQuelle, "*", SearchOption.AllDirectories)
        Dim objProgress As New ProgressBarHelper(pProgressBar)
        objProgress.SetProgressbar(0, aryDateien.Length, 0, 1)
        For Each strDatei As String In aryDateien
            ' The relative part is cut from the source path and its leading separator removed,
            ' because Path.Combine would otherwise return it as a rooted path. Example: source
            ' "E:\Clients" and file "E:\Clients\a\b.dll" give "a\b.dll" under pstrZiel.
            Dim strZiel As String = Path.Combine(pstrZiel, strDatei.Substring(pstrQuelle.Length).TrimStart("\"c, "/"c))
            pInfo?.Invoke(strZiel)
            Try
                ' Target subfolders are created per file, and File.Copy overwrites existing files.
                Directory.CreateDirectory(Path.GetDirectoryName(strZiel))
                File.Copy(strDatei, strZiel, True)
            Catch ex As Exception
                lisNichtKopiert.Add(strDatei)
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            ' The bar advances for failed files too, so it always reaches the end.
            objProgress.ProgressBarPerformStep()
        Next
        Return lisNichtKopiert
    End Function

    ''' <summary>
    ''' Version eines Programms aus der Version.ini in pstrPfad ([Programm] Version, bzw. VersionServer für den Server-Stand)
    ''' </summary>
    Public Shared Function GetFileVersionFromRestoreIni(pstrProgramm As String, pstrIniDatei As String, pstrPfad As String,
                                                        pbolVersionServer As Boolean, ByRef prefstrErrMsg As String) As String
        prefstrErrMsg = ""
        Dim strIni As String = Path.Combine(pstrPfad, pstrIniDatei)
        ' A missing INI returns "" with a message, unlike a missing key, which returns ""
        ' silently.
        If Not File.Exists(strIni) Then
            prefstrErrMsg = strIni & " ist nicht vorhanden"
            Return ""
        End If
        Return IniFileHelper.ReadFromIni(pstrProgramm, If(pbolVersionServer, "VersionServer", "Version"), "", strIni)
    End Function

    ''' <summary>
    ''' Die gewählten Programme, für die im Restore-Ordner ein Zip (&lt;Name&gt;*.zip, das neueste nach Namen) liegt, mit der
    ''' neuen Version aus Version.ini und der bisherigen (VersionServer)
    ''' </summary>
    Public Shared Function ErmittleZuKopierendeProgramme(pProgressBar As ProgressBar, pInfo As Action(Of String), ByRef prefstrErrMsg As String) As List(Of ProgramInfo)
        prefstrErrMsg = ""
        Dim lisProgramme As New List(Of ProgramInfo)
        Dim strFehler As String = ""
        For Each pi As ProgramInfo In AppSettings.ProgrammeInstallieren
            pInfo?.Invoke(pi.Name)
            ' Among the zip names that start with the program name, the last in sorted order wins.
            ' For example, "WinBZP_1.zip" and "WinBZP_2.zip" give "WinBZP_2.zip".
            Dim strZip As String = AppSettings.ListerAllerClientRestoreZips.Select(Function(z) Path.GetFileName(z)).
                                   Where(Function(z) z.StartsWith(pi.Name, StringComparison.InvariantCultureIgnoreCase)).OrderBy(Function(z) z).LastOrDefault
            ' Programs without a zip are left out of the result.
            If String.IsNullOrEmpty(strZip) Then Continue For
            pi.ZipName = strZip
            ' Version is the one to install. VersionServer is the value SchreibeSetupINIDateien
            ' wrote into this same file after an earlier copy.
            pi.NeueVersion = GetFileVersionFromRestoreIni(pi.Name, "Version.ini", AppSettings.VelvelorPfadRestore, False, strFehler)
            pi.VorVersion = GetFileVersionFromRestoreIni(pi.Name, "Version.ini", AppSettings.VelvelorPfadRestore, True, strFehler)
            lisProgramme.Add(pi)
        Next
        Return lisProgramme
    End Function

    ''' <summary>
    ''' Löscht im Installationspfad jedes Programms die Dateien, die sein Zip neu bringt; zurück kommen die, die nicht
    ''' gelöscht werden konnten
    ''' </summary>
    Public Shared Function DeleteFilesFromInstallPath(pstrVelvelorPfad As String, plisProgramme As List(Of ProgramInfo), pProgressBar As ProgressBar,
                                                      pInfo As Action(Of String), ByRef prefstrErrMsg As String) As List(Of String)
        prefstrErrMsg = ""
        Dim lisNichtGeloescht As New List(Of String)
        ' Add-ins are skipped here, because InstallationStarten installs them through their own
        ' setup.
        For Each pi As ProgramInfo In plisProgramme.Where(Function(p) p.InstallationsPfad <> INSTALLATION)
            Try
                Using zip As ZipArchive = ZipFile.OpenRead(Path.Combine(AppSettings.VelvelorPfadRestore, pi.ZipName))
                    ' Entries with an empty Name are folders and are skipped. Only files the zip
                    ' brings are deleted, and other files in the target stay.
                    For Each entry As ZipArchiveEntry In zip.Entries.Where(Function(e) e.Name <> "")
                        Dim strDatei As String = Path.Combine(ZielPfad(pi, pstrVelvelorPfad), entry.FullName)
                        pInfo?.Invoke(strDatei)
                        ' A file that is not present is not an error. A failed delete records the
                        ' full path.
                        If File.Exists(strDatei) AndAlso Not FileHelper.DeleteFile(strDatei) Then lisNichtGeloescht.Add(strDatei)
                    Next
                End Using
            Catch ex As Exception
                ' If the zip cannot be read, the program name is recorded instead of a file path.
                lisNichtGeloescht.Add(pi.Name)
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        Next
        Return lisNichtGeloescht
    End Function

    ''' <summary>
    ''' Entpackt das Zip jedes Programms aus pstrRestorePfad in seinen Installationspfad (leer: pstrVelvelorPfad);
    ''' zurück kommen die Programme, die nicht vollständig kopiert wurden
    ''' </summary>
    Public Shared Function CopyFilesAndFolders(pstrRestorePfad As String, pstrVelvelorPfad As String, plisProgramme As List(Of ProgramInfo),
                                               pProgressBar As ProgressBar, pInfo As Action(Of String), ByRef prefstrErrMsg As String) As List(Of String)
        prefstrErrMsg = ""
        Dim lisNichtKopiert As New List(Of String)
        Dim objProgress As New ProgressBarHelper(pProgressBar)
        ' Add-ins are not unpacked here; InstallationStarten unpacks them into the setup folder.
        Dim lisKopieren As List(Of ProgramInfo) = plisProgramme.Where(Function(p) p.InstallationsPfad <> INSTALLATION).ToList
        objProgress.SetProgressbar(0, lisKopieren.Count, 0, 1)
        For Each pi As ProgramInfo In lisKopieren
            pInfo?.Invoke(pi.Name)
            Try
                ' A failure partway through an archive leaves the files extracted so far in place
                ' and records the program.
                Entpacken(Path.Combine(pstrRestorePfad, pi.ZipName), ZielPfad(pi, pstrVelvelorPfad))
            Catch ex As Exception
                lisNichtKopiert.Add(pi.Name)
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            objProgress.ProgressBarPerformStep()
        Next
        Return lisNichtKopiert
    End Function

    Private Shared Function ZielPfad(pi As ProgramInfo, pstrVelvelorPfad As String) As String
        Return If(String.IsNullOrEmpty(pi.InstallationsPfad), pstrVelvelorPfad, pi.InstallationsPfad)
    End Function

    Private Shared Sub Entpacken(pstrZip As String, pstrZiel As String)
        Using zip As ZipArchive = ZipFile.OpenRead(pstrZip)
            ' Folder entries, which have an empty Name, are skipped. Each file gets its folders
            ' created and is overwritten if it already exists.
            For Each entry As ZipArchiveEntry In zip.Entries.Where(Function(e) e.Name <> "")
                Dim strDatei As String = Path.Combine(pstrZiel, entry.FullName)
                Directory.CreateDirectory(Path.GetDirectoryName(strDatei))
                entry.ExtractToFile(strDatei, True)
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Installiert die Add-Ins: ihr Zip wird nach &lt;Setups&gt;\&lt;Name&gt;\ entpackt und die setup.exe darin gestartet
    ''' </summary>
    Public Shared Sub InstallationStarten(pForm As Form, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        ' Handles add-ins only, taken from ProgrammeZuKopieren, so each needs its ZipName.
        For Each pi As ProgramInfo In AppSettings.ProgrammeZuKopieren.Where(Function(p) p.InstallationsPfad = INSTALLATION)
            Try
                Dim strZiel As String = Path.Combine(AppSettings.VelvelorPfadSetup, pi.Name)
                Entpacken(Path.Combine(AppSettings.VelvelorPfadRestore, pi.ZipName), strZiel)
                Dim strErr As String = ""
                ' Errors reported by StartProcess are collected per program, and the loop goes on
                ' with the next add-in.
                ProcessHelper.StartProcess(Path.Combine(strZiel, "setup.exe"), "", True, 0, strErr)
                If Not String.IsNullOrEmpty(strErr) Then prefstrErrMsg &= pi.Name & ": " & strErr & vbNewLine
            Catch ex As Exception
                ' Messages are appended here, one line per program, so none of them is lost.
                prefstrErrMsg &= pi.Name & ": " & ErrorHelper.GetErrMsg(ex, False) & vbNewLine
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Trägt die kopierten Versionen als Server-Stand in &lt;Restore&gt;\Version.ini ein ([Programm] VersionServer)
    ''' </summary>
    Public Shared Sub SchreibeSetupINIDateien(pForm As Form, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Dim strIni As String = Path.Combine(AppSettings.VelvelorPfadRestore, "Version.ini")
        ' Programs without a new version are skipped, so VersionServer keeps its old value for
        ' them.
        For Each pi As ProgramInfo In AppSettings.ProgrammeZuKopieren.Where(Function(p) p.NeueVersion <> "")
            ' ErmittleZuKopierendeProgramme reads this VersionServer back as VorVersion on the
            ' next run, so this step belongs after a successful copy.
            If Not IniFileHelper.WriteToIni(pi.Name, "VersionServer", pi.NeueVersion, strIni) Then prefstrErrMsg &= strIni & ": " & pi.Name & vbNewLine
        Next
    End Sub

    ''' <summary>
    ''' Trägt die installierten Programme (ohne Add-Ins) in &lt;Setups&gt;\InstallInfo.ini [PROGRAMME] mit 1 ein
    ''' </summary>
    Public Shared Sub SchreibeInstallInfoINIDateien(pForm As Form, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Dim strIni As String = Path.Combine(AppSettings.VelvelorPfadSetup, "InstallInfo.ini")
        ' Uses ProgrammeInstallieren, the chosen programs, without checking whether a zip was
        ' found for them. Add-ins are left out.
        For Each pi As ProgramInfo In AppSettings.ProgrammeInstallieren.Where(Function(p) p.InstallationsPfad <> INSTALLATION)
            ' The value "1" is the one ErmittleInstallierteProgramme accepts.
            If Not IniFileHelper.WriteToIni("PROGRAMME", pi.Name, "1", strIni) Then prefstrErrMsg &= strIni & ": " & pi.Name & vbNewLine
        Next
    End Sub

    Public Shared Sub VelvelorStartAufrufen(pstrVelvelorPfad As String, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        ' StartProcess writes its own error text into prefstrErrMsg.
        ProcessHelper.StartProcess(Path.Combine(pstrVelvelorPfad, "Velvelor.exe"), "", False, 0, prefstrErrMsg)
    End Sub
#End Region

End Class
End Namespace
