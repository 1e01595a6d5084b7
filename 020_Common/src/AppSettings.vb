' Holds shared, process-wide state: file paths, settings flags, the active archive member, the
' selected customer and a buffered log. Most settings are read lazily from the registry, ini files
' or app config, then cached in nullable or empty-checked backing fields. The server path from the
' registry is the root of the ini paths used by BenutzeOutlook, DocumentsPath and
' VelvelorKonfigPfad. VelvelorKonfigPfad also needs DataAccess to be assigned, because it reads
' FirmenNr. Log lines collect in memory until FlushLogEntries appends them to a file.
Imports System.IO
Imports CommonWin.Classes
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Interfaces

Public Class AppSettings

    Public Shared ReadOnly Property ActitveBereich As Integer
        Get
            ' With no active member, the global project-repair overview area is returned.
            ' Otherwise the member's own BereichDetail is used.
            If IsNothing(ActiveMember) Then
                Return GlobalSettings.BereichDetail.PrjRepÜbersicht
            Else
                Return ActiveMember.BereichDetail
            End If
        End Get
    End Property

    Public Shared Property ActiveMember As ArchivMember

    Public Shared Property ArchivMembers As List(Of ArchivMember)

    Private Shared _BenutzeOutlook As Boolean?
    Public Shared ReadOnly Property BenutzeOutlook As Boolean
        Get
            ' The nullable field makes the ini read happen only once per process, so later edits
            ' to the ini file are not picked up.
            If (Not _BenutzeOutlook.HasValue) Then
                Dim value As String = IniFileHelper.ReadFromIni("Sonstiges", "BenutzeOutlook", "", VelvelorPfadServer + "\calsavex.ini")

                ' Any value other than exactly "0" counts as true, including an empty or missing
                ' entry.
                _BenutzeOutlook = Not String.Equals(value, "0")
            End If
            Return _BenutzeOutlook.Value
        End Get
    End Property

    '
    ' Gibt den Computerbenutzer zurück
    '
    Private Shared _ComputerUser As String
    Public Shared ReadOnly Property ComputerUser As String
        Get
            If String.IsNullOrEmpty(_ComputerUser) Then
                _ComputerUser = System.Environment.MachineName & "\" & System.Environment.UserName
            End If
            Return _ComputerUser
        End Get
    End Property

    Public Shared Property DataAccess As DataAccess

    Public Shared Property DefaultBereich As String

    Public Shared Property DefaultPrjNr As String

    'DocumentsPath ini
    Private Shared _DocumentsPath As String
    Public Shared ReadOnly Property DocumentsPath As String
        Get
            If String.IsNullOrEmpty(_DocumentsPath) Then
                Dim strDocPath = IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", VelvelorPfadServer + "\calsavex.ini")
                ' Trailing backslashes are trimmed so callers can append "\name". An empty ini
                ' value falls back to the server path plus "\Dokumente". That gives just
                ' "\Dokumente" when the server path itself is empty.
                _DocumentsPath = If(Not String.IsNullOrEmpty(strDocPath), strDocPath.TrimEnd("\"c), VelvelorPfadServer & "\Dokumente")
            End If

            Return _DocumentsPath
        End Get
    End Property

    Public Shared Property DruckListen As New Common.VB.Classes.Reporting.ReportFilesViewModel

    Public Shared Property EinstellungenFirma As XArchivEinstellungen

    Public Shared ReadOnly Property FirmenNr As Integer
        Get
            ' Dereferences DataAccess, so this throws until DataAccess has been assigned.
            Return DataAccess.FirmenNr
        End Get
    End Property

#Region "Properties zur Speicherung des Kunden / Interessenten"

    Public Shared Property Kunde As WinArchivData.KundeAdresse
    Public Shared Property KundeLieferantInteressent As String
    Public Shared Property KundeLieferantInteressentNr As String

#End Region

    Public Shared Property Lizenzierung As LIC_Check_Interfaces.ILizenzierung

    Private Shared _LogEntries As New List(Of String)

    Public Shared Sub AddLogEntry(pstrLogEntry As String)
        ' Each entry is prefixed with a dd.MM.yyyy HH:mm:ss timestamp and ComputerUser, separated
        ' by spaces.
        Dim strZeileInhalt = $"{DateTime.Now:dd.MM.yyyy HH:mm:ss} {AppSettings.ComputerUser} {pstrLogEntry}"
        _LogEntries.Add(strZeileInhalt)
    End Sub

    Public Shared Sub FlushLogEntries()
        ' Nothing is written, and no file is created, when the buffer is empty.
        If _LogEntries.Count > 0 Then
            Dim logs = String.Join(vbNewLine, _LogEntries)
            Dim logfile As String = My.Application.Info.DirectoryPath & "\WinArchiv_Log.txt"

            ' AppendAllText creates the file if it is missing. The leading newline separates this
            ' batch from earlier content.
            File.AppendAllText(logfile, vbNewLine & logs)

            ' The buffer is cleared only after the write succeeds, so entries survive a failed
            ' append.
            _LogEntries.Clear()
        End If
    End Sub

    '
    ' Bestimmt die Key-Version der WinArchiv.mdb
    '
    Private Shared _mdbVersion As Single

    Public Shared ReadOnly Property MailAutoImport As CommonWinArchiv.Classes.MailAutoImportBase = New MailAutoImportWinArchiv()

    Private Shared _MailAutoImportDeaktiviert As Boolean?
    Public Shared ReadOnly Property MailAutoImportDeaktiviert As Boolean
        Get
            If (Not _MailAutoImportDeaktiviert.HasValue) Then

                Dim value As String = AppConfigHelper.GetAppSetting("MailAutoImportDeaktiviert", String.Empty)

                ' Only "true" in any letter case enables this flag. A missing setting or any other
                ' text leaves it false.
                _MailAutoImportDeaktiviert = (UCase(value) = "TRUE")
            End If
            Return _MailAutoImportDeaktiviert.Value
        End Get
    End Property

    Public Shared ReadOnly Property MailUeberwachungBenutzerSpez As Boolean
        Get
            ' This value is not cached, so the ini file is read on every access. Only the exact
            ' value "-1" gives true.
            Return IniFileHelper.ReadFromIni("WinArchiv", "MailUeberwachungBenutzerSpez", "", VelvelorKonfigPfad) = "-1"
        End Get
    End Property

    Public Shared Property PrjNrLastSelected As String

    Public Shared Property ProjektReparatur As String

    Public Shared Property StartAktion As Aktionen

    Private Shared _Stichtag As Date

    Private Shared _UserSettings As ISettings = Nothing
    Public Shared ReadOnly Property UserSettings As ISettings
        Get
            If IsNothing(_UserSettings) Then
                ' Wraps My.Settings on first use, and the same instance is returned afterwards.
                _UserSettings = New UserConfigSettings(My.Settings)
            End If
            Return _UserSettings
        End Get
    End Property

    ''' <summary>
    ''' Gibt den Velvelor-Konfigurationpfad zurück
    ''' </summary>
    Public Shared ReadOnly Property VelvelorKonfigPfad As String
        Get
            ' FirmenNr is padded to three digits, so company 7 gives
            ' "<server>\Daten\Konfig007.ini".
            Return VelvelorPfadServer + "\Daten\Konfig" & FirmenNr.ToString("000") & ".ini"
        End Get
    End Property

    '
    ' Pfad für Velvelor auf dem lokalen Client-Rechner
    '
    Private Shared _VelvelorPfadClient As String
    Public Shared ReadOnly Property VelvelorPfadClient As String
        Get
            If String.IsNullOrEmpty(_VelvelorPfadClient) Then
                _VelvelorPfadClient = PathHelper.GetProgramDataDirectory & "\Codex\Client\Velvelor"
            End If
            Return _VelvelorPfadClient
        End Get
    End Property

    Private Shared _VelvelorPfadServer As String
    Public Shared ReadOnly Property VelvelorPfadServer As String
        Get
            If String.IsNullOrEmpty(_VelvelorPfadServer) Then

                ' Reads the 32-bit registry view under HKEY_LOCAL_MACHINE.
                Dim directory1 As String = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "VelveLor", False)
                ' When the registry value is missing, the field stays empty. The registry is then
                ' queried again on each access, and dependent paths start with a bare backslash.
                _VelvelorPfadServer = If(String.IsNullOrEmpty(directory1), String.Empty, directory1.TrimEnd("\"c))
            End If
            Return _VelvelorPfadServer
        End Get
    End Property

    '
    ' Pfad für WinLizenzierung auf dem lokalen Client-Rechner
    '
    Private Shared _WinLizenzierungPfad As String
    Public Shared ReadOnly Property WinLizenzierungPfad As String
        Get
            If String.IsNullOrEmpty(_WinLizenzierungPfad) Then
                _WinLizenzierungPfad = PathHelper.GetProgramDataDirectory & "\Codex\Client\WinLizenzierung"
            End If
            Return _WinLizenzierungPfad
        End Get
    End Property

    Public Enum Aktionen
        KeineAktion
        MailAutoImport
        MailOrdnerAuswahl
    End Enum

End Class
