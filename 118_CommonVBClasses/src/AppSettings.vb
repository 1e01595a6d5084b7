' Holds application-wide state as shared members: string constants for categories, sources and
' start types, plain properties that callers fill in, and settings that are loaded on first use.
' The server path is read once from the LocalMachine registry hive and cached with a trailing
' backslash. The INI-based getters (DokuPath and the SQL values) each read it first to build the
' path to "calsavex.ini", so it is resolved before any of them. Each loaded value is kept in a
' private shared field and reused while that field is non-empty. MitDeckBlatt derives its answer
' from the current Quelle and Kategorie.
Imports System.Web

Public Class AppSettings

    Public Enum eDatabaseTypen
        SQL = 0
        JET = 1
        Undefined = 2
    End Enum

#Region "Felder"

    ''' <summary>
    ''' Kategorie_Bestellung and Quelle_Bestellung hold the same text, as do Kategorie_Reparatur and
    ''' Quelle_Reparatur, so a match only has meaning against the property the constant belongs to.
    ''' </summary>
    Public Const Kategorie_Angebot = "ANGEBOT"
    Public Const Kategorie_Auftragsbestätigung = "AUFTRAGSBESTÄTIGUNG"
    Public Const Kategorie_BestellAnfrage = "ANFRAGE"
    Public Const Kategorie_Bestellung = "BESTELLUNG"
    Public Const Kategorie_Rechnung = "RECHNUNG"
    Public Const Kategorie_Reparatur = "REPARATUR"
    Public Const Kategorie_Subunternehmer = "SUBUNTERNEHMER"
    Public Const Quelle_Bestellung = "BESTELLUNG"
    Public Const Quelle_Projekt = "PROJEKT"
    Public Const Quelle_ProjektNachtrag = "PROJEKTNACHTRAG"
    Public Const Quelle_Reparatur = "REPARATUR"
    Public Const StartTyp_Anschreiben = "ANSCHREIBEN"
    Public Const StartTyp_AnschreibenSub = "ANSCHREIBENSUB"
    Public Const StartTyp_Deckblatt = "DECKBLATT"
    Public Const StartTyp_Schlusstext = "SCHLUSSTEXT"
    Public Const StartTyp_SchlusstextSub = "SCHLUSSTEXTSUB"
    Public Const Textbaustein_Kategorie_Anschreiben_Schlusstext = "AS"

    Public Shared Property ArchitektenAnschreibenDefault As String
    ''' <summary>
    ''' Unlike the shared properties around it, this is per instance: each AppSettings object keeps
    ''' its own value in _VelvelorPasswd.
    ''' </summary>
    Public Property VelvelorPassword As String
        Get
            Return _VelvelorPasswd
        End Get
        Set(value As String)
            _VelvelorPasswd = value
        End Set
    End Property
    ''' <summary>
    ''' Stays Undefined until a caller assigns a database type.
    ''' </summary>
    Public Shared Property DatabaseTyp As eDatabaseTypen = eDatabaseTypen.Undefined
    Public Shared Property Datenfelder As List(Of String)
    Public Shared Property DefaultText As String
    Public Shared Property FirmenNr As String
    Public Shared Property Kategorie As String
    Public Shared Property KundeNr As String
    Public Shared Property KundenArt As String
    Public Shared Property NachtragNr As Integer
    Public Shared Property PrjRepNr As String
    Public Shared Property RTFTexteAnschreiben As List(Of RTFText)
    Public Shared Property RTFTexteSchlusstexte As List(Of RTFText)
    Public Shared Property SchlusstextDefault As String
    Public Shared Property StartTyp As String
    Public Shared Property SubunternehmerNr As String
    Public Shared Property Quelle As String
    Public Shared Property Textbausteine As List(Of Textbaustein)       'Texte für Bearbeitung

    ''' <summary>
    ''' WinRTFLight (075): what the editor works on (RTF_Id, one of RTF_Ids), the RTF file (DateiPfad) or the
    ''' database (ConnectionString) and whether PrjRepNr is a repair ("R…") or a project ("P…").
    ''' </summary>
    Public Class RTF_Ids
        Public Const WinPlanerBildDoku = "1000"
        Public Const DateiSpeichern = "DATEISPEICHERN"
    End Class
    Public Shared Property RTF_Id As String
    Public Shared Property DateiPfad As String
    Public Shared Property ConnectionString As String
    Public Shared Property Reparatur As Boolean

    ''' <summary>
    ''' The parameters as given on the command line: PrjRepNr keeps its prefix until CheckPrjRepNr takes it off.
    ''' </summary>
    Public Class CommandLineArgs
        Public Shared ReadOnly Property PrjRepNr As String
            Get
                Return AppSettings.PrjRepNr
            End Get
        End Property
    End Class

    Public Shared ReadOnly Property MitDeckBlatt() As Boolean
        Get
            ' Example: Quelle "PROJEKT" with Kategorie "SUBUNTERNEHMER" gives False, and with
            ' "ANGEBOT" gives True. "PROJEKTNACHTRAG" gives True whatever the Kategorie. An unset
            ' Quelle matches none of the constants and falls to Case Else, giving False.
            Select Case Quelle
                Case Quelle_Bestellung
                    Return False
                Case Quelle_Projekt
                    Return Kategorie <> Kategorie_Subunternehmer
                Case Quelle_ProjektNachtrag
                    Return True
                Case Quelle_Reparatur
                    Return False
                Case Else
                    Return False
            End Select
        End Get
    End Property

#End Region

    ''' <summary>
    ''' These start as "" rather than Nothing, so the getters can test Length. An empty value means
    ''' "not loaded yet".
    ''' </summary>
    Private Shared _DokuPath As String = ""
    Private Shared _SQLPassword As String = ""
    Private Shared _SQLServerName As String = ""
    Private Shared _SQLUser As String = ""
    Private Shared _VelvelorPathServer As String = String.Empty
    Private _VelvelorPasswd As String

    Public Shared ReadOnly Property DokuPath As String
        Get
            ' The value is read from the [Version] section, key SQLDokuPath. If that is missing,
            ' it falls back to the Dokumente folder under the server path. The final step
            ' collapses any trailing backslashes to exactly one, e.g. "D:\Doku\\" becomes
            ' "D:\Doku\". The result is never empty after that, so the INI file is read only once.
            If String.IsNullOrEmpty(_DokuPath) Then
                _DokuPath = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", VelvelorPathServer & "calsavex.ini")
                If String.IsNullOrEmpty(_DokuPath) Then
                    _DokuPath = VelvelorPathServer & "Dokumente"
                End If
                _DokuPath = _DokuPath.TrimEnd("\"c) & "\"
            End If
            Return _DokuPath
        End Get
    End Property

    Public Shared ReadOnly Property SQLPassword As String
        Get
            ' An empty INI result leaves the field empty, so the file is read again on the next
            ' access. The same holds for SQLServerName and SQLUser.
            If _SQLPassword.Length = 0 Then
                _SQLPassword = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", VelvelorPathServer & "calsavex.ini")
            End If
            Return _SQLPassword
        End Get
    End Property

    Public Shared ReadOnly Property SQLServerName As String
        Get
            If _SQLServerName.Length = 0 Then
                _SQLServerName = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLServer", "", VelvelorPathServer & "calsavex.ini")
                ' Only one trailing backslash is removed, e.g. "SRV\INST\" becomes "SRV\INST".
                ' This differs from the TrimEnd used for the paths, which removes all of them.
                If Right(_SQLServerName, 1) = "\" Then
                    _SQLServerName = Left(_SQLServerName, _SQLServerName.Length - 1)
                End If
            End If
            Return _SQLServerName
        End Get
    End Property

    Public Shared ReadOnly Property SQLUser As String
        Get
            If _SQLUser.Length = 0 Then
                _SQLUser = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLUser", "", VelvelorPathServer & "calsavex.ini")
            End If
            Return _SQLUser
        End Get
    End Property

    Public Shared ReadOnly Property VelvelorPathServer As String
        Get
            ' A missing registry value stays empty and is looked up again on each access.
            ' Meanwhile the INI paths above reduce to the bare file name "calsavex.ini".
            If String.IsNullOrEmpty(_VelvelorPathServer) Then
                ' The value "VelveLor" is read under the Software\Codex\Pfade key of the
                ' LocalMachine hive.
                _VelvelorPathServer = Common.VB.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "VelveLor", False)
                If Not String.IsNullOrEmpty(_VelvelorPathServer) Then
                    ' The trailing backslash lets callers append file names like "calsavex.ini"
                    ' directly.
                    _VelvelorPathServer = _VelvelorPathServer.TrimEnd("\"c) & "\"
                End If
            End If
            Return _VelvelorPathServer
        End Get
    End Property

End Class
