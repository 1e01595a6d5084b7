Imports System.IO
Imports System.IO.Compression
Imports Common.VB.Classes
Imports Microsoft.Win32

Namespace Classes
''' <summary>
''' Registry vor der Installation, Schließen der Programme, Kopieren der neuen Komponenten aus dem Restore-Ordner
''' (&lt;Programm&gt;*.zip, das neueste nach Namen; Versionen in Restore\Version.ini) und Eintragen der Versionen in die
''' VersionClient.ini.
''' </summary>
Partial Public Class HelperFunctions

    Private Const REG_KEY_SYSTEM As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Policies\System"

    ''' <summary>
    ''' EnableLinkedConnections = 1 (wirkt erst nach einem Neustart): ist der Wert neu gesetzt, ist ein Neustart nötig;
    ''' kann er nicht gesetzt werden, False und der Schlüssel in prefstrRegKeyNotSet.
    ''' </summary>
    Public Shared Function SetzeRegistryEintraegeVorNeuInstallation(ByRef prefbolReboot As Boolean, ByRef prefstrRegKeyNotSet As String) As Boolean
        prefbolReboot = False
        prefstrRegKeyNotSet = ""
        If CInt(If(RegistryHelper.GetRegValue32(RegistryHive.LocalMachine, REG_KEY_SYSTEM, "EnableLinkedConnections", False), 0)) = 1 Then Return True
        Try
            RegistryHelper.SetRegValue32(RegistryHive.LocalMachine, REG_KEY_SYSTEM, "EnableLinkedConnections", 1, True)
            prefbolReboot = True
            Return True
        Catch ex As Exception
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            prefstrRegKeyNotSet = "HKLM\" & REG_KEY_SYSTEM & "\EnableLinkedConnections"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Pfad eines Programms für HKLM\Software\Codex\Pfade: Velvelor und OP im Velvelor-Netzpfad, die anderen daneben.
    ''' Nach dem Neustart als Administrator gilt der Pfad des Aufrufers (dort sind die Netzlaufwerke des Benutzers).
    ''' </summary>
    Public Shared Function CreateRegAppPath(pstrName As String, pstrVelvelorPfadNetz As String, pstrAppPathOfCaller As String, pbolRestartedAsAdmin As Boolean) As String
        Dim strVelvelor As String = If(pbolRestartedAsAdmin AndAlso Not String.IsNullOrEmpty(pstrAppPathOfCaller), pstrAppPathOfCaller, pstrVelvelorPfadNetz).TrimEnd("\"c)
        If UCase(pstrName) = "VELVELOR" OrElse UCase(pstrName) = "OP" Then Return strVelvelor & "\"
        Return strVelvelor.Substring(0, strVelvelor.LastIndexOf("\") + 1) & pstrName & "\"
    End Function

    ''' <summary>
    ''' Version eines Programms aus &lt;Restore&gt;\Version.ini und das neueste Zip des Programms im Restore-Ordner
    ''' </summary>
    Public Shared Sub ErmittleFileVersionNetzAusIni(pstrVelvelorPfadNetzRestore As String, pstrProgramm As String, ByRef prefstrVersion As String,
                                                    ByRef prefstrZipName As String, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            prefstrVersion = IniFileHelper.ReadFromIni(pstrProgramm, "Version", "", Path.Combine(pstrVelvelorPfadNetzRestore, "Version.ini"))
            Dim strZip As String = Directory.GetFiles(pstrVelvelorPfadNetzRestore, pstrProgramm & "*.zip").Select(Function(z) Path.GetFileName(z)).OrderBy(Function(z) z).LastOrDefault
            If Not String.IsNullOrEmpty(strZip) Then prefstrZipName = strZip
        Catch ex As Exception
            prefstrVersion = ""
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Beendet die Programme; zurück kommen die, die nicht beendet werden konnten
    ''' </summary>
    Public Shared Function AlleProgrammeSchliessen(plisProgramme As List(Of String), pProgress As ProgressViewModel, ByRef prefstrErrMsg As String) As List(Of String)
        prefstrErrMsg = ""
        Dim lisNichtGeschlossen As New List(Of String)
        For Each strProgramm As String In If(plisProgramme, New List(Of String))
            If pProgress IsNot Nothing Then pProgress.ProgressMsg2 = strProgramm
            If Not ProgrammSchliessen(strProgramm) OrElse ProcessHelper.IsProcessRunning(strProgramm) Then lisNichtGeschlossen.Add(strProgramm)
        Next
        Return lisNichtGeschlossen
    End Function

    ''' <summary>
    ''' Löscht die Velvelor&lt;Jahr&gt;.exe der Vorjahre im lokalen Ordner; zurück kommen die, die nicht gelöscht wurden
    ''' </summary>
    Public Shared Function DeletePrevVelvelorExeFiles(pstrVelvelorPfadLokal As String, ByRef prefstrErrMsg As String) As List(Of String)
        prefstrErrMsg = ""
        Dim lisNichtGeloescht As New List(Of String)
        For i As Integer = 2017 To AppSettings.AktuellesJahr - 1
            Dim strDatei As String = Path.Combine(pstrVelvelorPfadLokal, "Velvelor" & i.ToString & ".exe")
            If File.Exists(strDatei) AndAlso Not FileHelper.DeleteFile(strDatei) Then lisNichtGeloescht.Add(strDatei)
        Next
        Return lisNichtGeloescht
    End Function

    ''' <summary>
    ''' Entpackt das Zip jedes Programms aus dem Restore-Ordner in den lokalen Ordner; Dateien aus
    ''' FilesNichtUeberschreiben.ini bleiben, wenn sie schon da sind. Zurück kommen (Datei, Fehler) der nicht kopierten.
    ''' </summary>
    Public Shared Function CopyFilesAndFolders(pstrVelvelorPfadNetzRestore As String, pstrVelvelorPfadLokal As String, plisProgramme As List(Of ProgramInfo),
                                               pProgress As ProgressViewModel, ByRef prefstrErrMsg As String) As List(Of Tuple(Of String, String))
        prefstrErrMsg = ""
        Dim lisFehler As New List(Of Tuple(Of String, String))
        If pProgress IsNot Nothing Then pProgress.StepsCount = plisProgramme.Count : pProgress.CurrentStep = 0
        For Each pi As ProgramInfo In plisProgramme
            If pProgress IsNot Nothing Then pProgress.ProgressMsg2 = pi.Name
            Try
                Dim lisBleiben As List(Of String) = GetFilesNotToOverwrite(pi.ZipName, pstrVelvelorPfadNetzRestore)
                Using zip As ZipArchive = ZipFile.OpenRead(Path.Combine(pstrVelvelorPfadNetzRestore, pi.ZipName))
                    For Each entry As ZipArchiveEntry In zip.Entries.Where(Function(e) e.Name <> "")
                        Dim strZiel As String = Path.Combine(pstrVelvelorPfadLokal, entry.FullName)
                        If File.Exists(strZiel) AndAlso lisBleiben.Any(Function(f) String.Equals(f, entry.FullName, StringComparison.InvariantCultureIgnoreCase)) Then Continue For
                        Try
                            Directory.CreateDirectory(Path.GetDirectoryName(strZiel))
                            entry.ExtractToFile(strZiel, True)
                        Catch ex As Exception
                            lisFehler.Add(Tuple.Create(strZiel, ex.Message))
                        End Try
                    Next
                End Using
            Catch ex As Exception
                lisFehler.Add(Tuple.Create(pi.ZipName, ex.Message))
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            If pProgress IsNot Nothing Then pProgress.CurrentStep += 1
        Next
        Return lisFehler
    End Function

    ''' <summary>
    ''' Trägt die Version jedes Programms aus &lt;Restore&gt;\Version.ini in die VersionClient.ini über dem lokalen Ordner
    ''' ein, die GetVersionFromClientIni liest
    ''' </summary>
    Public Shared Sub SetVersionToClientIni(plisProgramme As List(Of ProgramInfo), pstrVelvelorPfadLokal As String, pstrVelvelorPfadNetzClients As String,
                                            pProgress As ProgressViewModel, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Dim strLokal As String = pstrVelvelorPfadLokal.TrimEnd("\"c)
        Dim strClientIni As String = strLokal.Substring(0, strLokal.LastIndexOf("\") + 1) & "VersionClient.ini"
        Dim strVersionIni As String = Path.Combine(AppSettings.Instance.VelvelorPfadNetzRestore, "Version.ini")
        For Each pi As ProgramInfo In plisProgramme
            Dim strVersion As String = IniFileHelper.ReadFromIni(pi.Name, "Version", "", strVersionIni)
            If Not IniFileHelper.WriteToIni(pi.Name, "Version", strVersion, strClientIni) Then prefstrErrMsg &= strClientIni & ": " & pi.Name & vbNewLine
        Next
    End Sub

End Class

''' <summary>
''' Prozessnamen der Codex-Programme, die vor dem Kopieren geschlossen werden
''' </summary>
Public Class CodexProgramNames
    Public Shared ReadOnly Property AllProgramNames As String() = {"Velvelor", "OP", "WinPlaner", "WinArchiv", "WinBarcode", "WinBZP", "WinControl",
                                                                   "WinTelefonie", "WinTelefoniePlus", "WinGALLENEX", "WinArchivDMS", "WinReport"}
End Class
End Namespace

Namespace Velvelor
''' <summary>
''' Titel des Programms; seine letzten vier Zeichen sind das aktuelle Jahr (AppSettings.AktuellesJahr)
''' </summary>
Public Module Konstanten
    Public Const ConstAppTitle As String = "Velvelor2025"
End Module
End Namespace
