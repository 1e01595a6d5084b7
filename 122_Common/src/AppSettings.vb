' Holds process-wide state in shared members: some are plain values set by callers, and others are
' resolved lazily and cached on first read. The server paths form a chain: VelvelorPathServer
' comes from the registry, PhotoAppSynchroPathServer and then LockFilesPathServer are built on it,
' and DokuPath and the Beta flags read calsavex.ini under it. Once one of these path caches is
' non-empty it is kept for the rest of the process, so the registry value must be present before
' the first read. EinstellungenGlobal must be assigned before PerformWebSync or RegKeyCode is
' read. The DataObjects namespace below supplies the plain data classes these lists hold.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Interfaces
Imports Dokumentenmanagement.API
Imports Microsoft.Win32

Public Class AppSettings

#Region "Public Fields"

#End Region

#Region "Public Enums"

#End Region

#Region "Public Constants"
    ''' <summary>
    ''' DBProviderSQL and DB_PROVIDER_SQL both hold "SQL", so comparing a provider value against
    ''' either one gives the same result.
    ''' </summary>
    Public Const DBProviderSQL = "SQL"


    Public Const DB_PROVIDER_JET = "JET"

    Public Const DB_PROVIDER_SQL = "SQL"
    ''' <summary>
    ''' Relative folder names with a trailing backslash, meant to be appended to a base path that
    ''' already ends in a backslash.
    ''' </summary>
    Public Const DokuOrdnerTemp = "DOKU_DOWNLOAD_TMP\"

    Public Const FTPSERVER As String = "ftp://files.vendor.example/Dokumente"
    Public Const FTPSERVERPASSWORD As String = "<FTP_PASSWORD>"
    Public Const FTPSERVERUSER As String = "ftpuser"
    Public Const MaxWayPointsRoureCalc As Integer = 25
    Public Const PrjOrdnerKeinProjekt = "KEIN PROJEKT\"
    Public Const Protokoll_Trennlinie = "============================================================================================================================================"
    ''' <summary>
    ''' Subkey under HKEY_LOCAL_MACHINE from which VelvelorPathServer reads the value named
    ''' "VelveLor".
    ''' </summary>
    Public Const VelveLorPathRegistryKey = "Software\Codex\Pfade"

#End Region

#Region "Private Fields"

    ''' <summary>
    ''' The empty string acts as the marker for "not resolved yet"; each lazy getter below retries
    ''' its resolution while its field is still empty.
    ''' </summary>
    Private Shared _DokuPath As String = ""

    Private Shared _LockFilesPathServer As String = ""

    Private Shared _PhotoAppSynchroPathServer As String = ""

    Private Shared _VelvelorPathClient As String = ""

    Private Shared _VelvelorPathServer As String = ""

#End Region
#Region "Public Properties"
    Public Shared Property Aktion As String

    Public Shared Property AlteDokuAppLizenziert As Boolean

    Public Shared Property AltePhotoAppLizenziert As Boolean

    Public Shared Property AppCode As String

    Public Shared Property ApplicationExitCode As Integer

    Public Shared Property AppLicenseChecker As Calvario.AppLicenseCheck.Contract.IAppLicenseChecker

    Public Shared Property ArbeitszeitGruppen As List(Of ArbeitszeitGruppe)

    Public Shared Property CalvarioAppProLizenziert As Boolean

    ''' <summary>
    ''' Loaded for the current BenutzerNr through SynchroData.GetDataBenutzer on first access. A
    ''' non-empty error text is thrown as an exception with a truncated message and leaves the cache
    ''' unset, so the next access tries the lookup again.
    ''' </summary>
    Public Shared ReadOnly Property Benutzer As VelvelorPasswd
        Get
            If IsNothing(_Benutzer) Then
                Dim ErrMsg = ""
                _Benutzer = SynchroData.GetDataBenutzer(BenutzerNr, ErrMsg)

                If ErrMsg <> "" Then
                    Throw New Exception(ErrorHelper.TruncateErrMsg(ErrMsg))
                End If
                ' A lookup that finds nothing caches an empty VelvelorPasswd, so callers never get
                ' Nothing and the lookup is not repeated on every access.
                If IsNothing(_Benutzer) Then _Benutzer = New VelvelorPasswd
            End If
            Return _Benutzer
        End Get
    End Property

    Private Shared _Benutzer As VelvelorPasswd
    ''' <summary>
    ''' Nr aus Tabelle [tabPasswd]. Wird für die Serveranfragen benötigt.
    ''' </summary>
    Public Shared Property BenutzerNr As Integer
        Get
            Return _BenutzerNr
        End Get
        Set(value As Integer)
            ' Any assignment clears the cached Benutzer, even one with the same number, so the
            ' next read of Benutzer loads the user again from SynchroData.
            _BenutzerNr = value

            _Benutzer = Nothing
        End Set
    End Property

    Private Shared _BenutzerNr As Integer

    ''' <summary>Wenn in der calsavex.ini im Abschnitt [Beta] der Wert "ShowAbgleich" auf 1 steht, ist dieses Feature aktiv.</summary>
    ''' <remarks>Der Pfad zu der Datei wird aus der Registry gelesen.</remarks>
    Public Shared ReadOnly Property BetaShowAbgleich As Boolean
        Get
            ' The INI file is read on every access and the result is not cached. A missing file,
            ' section or key yields the default "", so the flag is True only when the stored text
            ' is exactly "1".
            Return IniFileHelper.ReadFromIni("Beta", "ShowAbgleich", "", AppSettings.VelvelorPathServer & "calsavex.ini") = "1"
        End Get
    End Property
    ''' <summary>
    ''' Follows the same rule as BetaShowAbgleich, but reads the "ZeitAppMdf" key from the [Beta]
    ''' section.
    ''' </summary>
    Public Shared ReadOnly Property BetaZeitAppMdf As Boolean
        Get
            Return IniFileHelper.ReadFromIni("Beta", "ZeitAppMdf", "", AppSettings.VelvelorPathServer & "calsavex.ini") = "1"
        End Get
    End Property

    Public Shared Property Bezeichnung As String
        Get
            Return _Bezeichnung
        End Get
        Set(value As String)
            ' Longer values are cut to their first 50 characters, so a 60-character text keeps
            ' characters 1 to 50. The value must not be Nothing, because its Length is read first.
            If value.Length > 50 Then value = value.Substring(0, 50)
            _Bezeichnung = value
        End Set
    End Property

    Private Shared _Bezeichnung As String

    Public Shared Property ConnectionStringSQL As String

    Public Shared Property DachAppStatus As String

    Public Shared Property DachAppXML As String

    Public Shared Property DataAccess As Common.VB.Classes.DataAccess

    Public Shared Property DataAccessTMA As Common.VB.Classes.DataAccess

    Public Shared Property DeviceList As String

    Public Shared Property DokuMan As IDokumentenmanagement

    ''' <summary>
    ''' Example: with the server path "\\srv\share\" and no SQLDokuPath entry, the result is
    ''' "\\srv\share\Dokumente\". If the server path is still empty at the first read, "Dokumente\"
    ''' is cached instead and is never resolved again, because the property has no setter.
    ''' </summary>
    Public Shared ReadOnly Property DokuPath As String
        Get
            If String.IsNullOrEmpty(_DokuPath) Then
                ' An SQLDokuPath entry in calsavex.ini takes precedence over the default folder under
                ' the server path.
                _DokuPath = IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", VelvelorPathServer & "calsavex.ini")
                If String.IsNullOrEmpty(_DokuPath) Then
                    _DokuPath = VelvelorPathServer & "Dokumente"
                End If
                ' TrimEnd removes every trailing backslash before exactly one is added, so
                ' "D:\Docs\\" becomes "D:\Docs\".
                _DokuPath = _DokuPath.TrimEnd("\"c) & "\"
            End If

            Return _DokuPath
        End Get
    End Property

    Public Shared Property DokuTyp As Integer

    Public Shared Property EinstellungenGlobal As XPASGlobalEinstellungen

    Public Shared Property FirmenNrFromCmdLine As Integer

    ''' <summary>
    ''' A new array is built on each call, so a caller that changes its copy does not affect other
    ''' callers. The entries are upper-case, so callers must compare extensions case-insensitively
    ''' or upper-case them first.
    ''' </summary>
    Public Shared ReadOnly Property ImageExtensions As String()
        Get
            Return New String() {".BMP", ".JPG", ".PNG"}
        End Get
    End Property

    Public Shared Property IsMasterDoku As Boolean

    Public Shared Property IsMasterPrj As Boolean

    ''' <summary>
    ''' Fetched from SynchroData only while the cache is empty. A value set by a caller takes
    ''' precedence, and setting Nothing or "" makes the next read fetch again. If the fetch itself
    ''' returns empty, every read asks again.
    ''' </summary>
    Public Shared Property KundeGUID As String
        Get
            If String.IsNullOrEmpty(_KundeGUID) Then
                _KundeGUID = SynchroData.GetKundeGUID()
            End If
            Return _KundeGUID
        End Get
        Set(value As String)
            _KundeGUID = value
        End Set
    End Property

    Private Shared _KundeGUID As String

    ''' <summary>
    ''' Uses the same lazy fetch-and-override pattern as KundeGUID, but fetches through
    ''' SynchroData.GetKundeNr.
    ''' </summary>
    Public Shared Property KundeNr As String
        Get
            If String.IsNullOrEmpty(_KundeNr) Then
                _KundeNr = SynchroData.GetKundeNr()
            End If
            Return _KundeNr
        End Get
        Set(value As String)
            _KundeNr = value
        End Set
    End Property

    Private Shared _KundeNr As String

    ''' <summary>
    ''' Returns False only when SyncWebServiceBaseUrl is blank and DatenWebServiceBaseUrl contains
    ''' the fixed host text, compared case-insensitively; in every other case it returns True. For
    ''' example, a blank sync URL with a data URL on another host gives True, and any non-blank sync
    ''' URL gives True. A Nothing data URL is treated as "".
    ''' </summary>
    Public Shared ReadOnly Property PerformWebSync As Boolean
        Get
            If IsNothing(EinstellungenGlobal) Then
                Throw New InvalidOperationException("AppSettings.PerformWebSync: globale Programm-Einstellungen (EinstellungenGlobal) wurden noch nicht initialsiert.")
            End If

            If String.IsNullOrWhiteSpace(EinstellungenGlobal.SyncWebServiceBaseUrl) Then
                If If(EinstellungenGlobal.DatenWebServiceBaseUrl, "").IndexOf("data.vendor.example", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    Return False
                End If
            End If

            Return True
        End Get
    End Property

    Public Shared Property Lizenzierung As LIC_Check_Interfaces.ILizenzierung

    ''' <summary>
    ''' Built from PhotoAppSynchroPathServer, so with the server path "\\srv\share\" the result is
    ''' "\\srv\share\PhotoAppSynchro\Sperrdateien\". It is cached from the first read on and
    ''' inherits an empty server path as a relative folder.
    ''' </summary>
    Public Shared ReadOnly Property LockFilesPathServer As String
        Get
            If String.IsNullOrEmpty(_LockFilesPathServer) Then
                _LockFilesPathServer = PhotoAppSynchroPathServer & "Sperrdateien\"
            End If
            Return _LockFilesPathServer
        End Get
    End Property

    ''' <summary>
    ''' Alle Lohnarten
    ''' </summary>
    Public Shared Property LohnartenStamm As List(Of DataObjects.Lohnart)

    Public Shared Property mdbVersion As Single

    Public Shared Property MitarbeiterStamm As List(Of Mitarbeiter)

    Public Shared ReadOnly Property PhotoAppSynchroPathServer As String
        Get
            If String.IsNullOrEmpty(_PhotoAppSynchroPathServer) Then
                ' Cached on first access. If VelvelorPathServer is still empty at that moment, the
                ' cached value is the bare relative folder name.
                _PhotoAppSynchroPathServer = VelvelorPathServer & "PhotoAppSynchro\"
            End If
            Return _PhotoAppSynchroPathServer
        End Get

    End Property

    Public Shared Property PrjNr As String

    Public Shared Property ProjektePlanBZPProjekte As List(Of DataObjects.Projekt)

    Public Shared Property ProjekteStamm As List(Of DataObjects.Projekt)

    ''' <summary>
    ''' Passes the value through from EinstellungenGlobal and throws until that object has been
    ''' assigned.
    ''' </summary>
    Public Shared ReadOnly Property RegKeyCode As String
        Get
            If IsNothing(EinstellungenGlobal) Then
                Throw New InvalidOperationException($"AppSettings.RegKeyCode: globale Programm-Einstellungen (EinstellungenGlobal) wurden noch nicht initialsiert.")
            End If
            Return EinstellungenGlobal.RegKeyCode
        End Get
    End Property

    Public Shared Property RegKeyCodeFromCmdLine As String

    Public Shared Property ShowReturnValue As Boolean

    Public Shared Property UpdateNrListe As List(Of String)

    Public Shared Property UploadFile As String

    Public Shared Property VSMSettings As ISettings

    ''' <summary>
    ''' Appends a fixed subpath that starts with a backslash to the ProgramData directory. The
    ''' result ends in a backslash and is cached after the first read.
    ''' </summary>
    Public Shared ReadOnly Property VelvelorPathClient As String
        Get
            If String.IsNullOrEmpty(_VelvelorPathClient) Then
                _VelvelorPathClient = PathHelper.GetProgramDataDirectory() & "\Calvario\Client\Velvelor\"
            End If
            Return _VelvelorPathClient
        End Get

    End Property

    ''' <summary>
    ''' While the registry value is missing or empty, the field stays "" and the registry is read
    ''' again on each access. Dependent paths that are built in the meantime still cache relative
    ''' names.
    ''' </summary>
    Public Shared ReadOnly Property VelvelorPathServer As String
        Get
            If String.IsNullOrEmpty(_VelvelorPathServer) Then
                'Versuch, den Velvelor-Pfad aus der Registry zu lesen
                Dim Path As String = RegistryHelper.GetRegString32(RegistryHive.LocalMachine, AppSettings.VelveLorPathRegistryKey, "VelveLor", False)
                If Not String.IsNullOrEmpty(Path) Then
                    ' Always ends in exactly one backslash, because callers append names such as
                    ' "calsavex.ini" directly.
                    _VelvelorPathServer = Path.TrimEnd("\"c) & "\"
                End If
            End If
            Return _VelvelorPathServer
        End Get
    End Property

    Public Shared Property XML As String

#End Region
#Region "Public Classes"
    ''' <summary>
    ''' The numbers are set explicitly, so integer values that are stored or compared keep their
    ''' meaning if the members are reordered.
    ''' </summary>
    Public Enum LohnartenStandard
        NotDefined = 0
        Arbeitszeit = 1
        Pausen = 2
        Schlechtwetter = 3
        Fahrzeit = 4
        Überstunden = 5
        Zusatz = 6

    End Enum

    ''' <summary>
    ''' Codes are grouped in blocks of one thousand per operation, and within most blocks the round
    ''' value marks success and higher values mark failures. The 9000 block holds missing-parameter
    ''' cases, and 9999 marks an unavailable network.
    ''' </summary>
    Public Enum ReturnValues
        NoAction = 0

        ConnectError = 1003
        ProjektNichtRegistriert = 1004
        InvalidAction = 1005

        XMLSuccess = 2000
        XMLFormatError = 2001
        UnexpectedError = 2002
        ImportKundeNotExist = 2003

        RegKeyCodeExist = 3000
        RegKeyCodeNotExist = 3001

        PhotoDownloadSuccess = 4000
        PhotosNotExist = 4002
        PhotoDownloadError = 4003

        RegKeyCodeDeleteSuccess = 5000
        RegKeyCodeDeleteError = 5001

        MitarbeiterLohnartUploadSuccess = 6000
        DokumentUploadSuccess = 6001
        DokumentUploadFailed = 6002
        DokumenteNotExist = 6003

        ZeitwerteDownloadSuccess = 7000
        ZeitwerteNotExist = 7002

        RegKeyCodeNotSet = 8001

        ParameterKundeNrNotExist = 9001
        ParameterXMLNotExist = 9002
        ParameterXMLFileNotExist = 9003
        ParameterRegKeyCodeNotExist = 9004
        ParameterPrjNrNotExist = 9005
        ParameterBezeichnungNotExist = 9006
        ParameterUploadFileNotExist = 9007
        ParameterAppCodeNotExist = 9008
        ParameterPrjNrKennungNotExist = 9009
        ParameterDachAppStatusNotExist = 9010
        ParameterAktionNotExist = 9011
        ParameterFirmenNrNotExist = 9012
        ParameterBenutzerNrNotExist = 9013
        ParameterUpdateNrNotExist = 9014

        NetWorkNotAvailable = 9999

        AppRegistriert = 10000
        AppNichtRegistriert = 10001
        AppGetRegFailed = 10002

        XMLCreated = 11000
        XMLNotCreated = 11001
        DeviceListEmpty = 11002

        AdresseUnknown = 12000
        AdresseKunde = 12001
        AdresseBaustelle = 12002

        KatalogUploadSuccess = 13000
        KatalogXMLFileNotExist = 13001
        KatalogXMLFileFormatError = 13002
        KatalogSQLError = 13003
        KatalogUploadFailedSonstige = 13004

        DachAppPrjListSuccess = 14000
        DachAppPrjListNoProjects = 14001
        DachAppPrjListFailed = 14002
        DachAppPrjListXMLFailed = 14003

        DachAppXMLContentSuccess = 15000
        DachAppXMLContentEmpty = 15001
        DachAppXMLContentPrjUnknown = 15002
        DachAppXMLContentSQLError = 15003
        DachAppXMLContentXMLCreateFailed = 15004

        DachAppStatusSuccess = 16000
        DachAppStatusPrjNrNotExist = 16001
        DachAppStatusSQLError = 16002

        StartPhotoAppNotifiyIconSuccess = 21000
    End Enum

#End Region

#Region "Private Methods"

#End Region

End Class

Namespace DataObjects
    ''' <summary>
    ''' Each string setter turns Nothing into "", and the fields start as "", so every string
    ''' property of a Projekt is never Nothing. ID_Projekt and AktVariante default to 0, ImportDatum
    ''' to DateTime's default value, and the Boolean flags to False.
    ''' </summary>
    Public Class Projekt

#Region "Private Fields"
        Private _PrjNr As String = ""
        Private _Suchbegriff As String = ""
        Private _KundeNr As String = ""
        Private _KundeNr2 As String = ""
        Private _Reparatur As Boolean
        Private _RepYesNo As String = ""
        Private _Typ As String = ""

        Private _Strasse As String = ""
        Private _PLZ As String = ""
        Private _Ort As String = ""
        Private _HName1 As String = ""
        Private _AktVariante As Integer
        Private _IsChecked As Boolean
        Private _ID_Projekt As Long
        Private _ImportDatum As DateTime
        Private _DachAppStatus As String = ""

#End Region

#Region "Public Properties"

        Public Property PrjNr As String
            Get
                Return _PrjNr
            End Get
            Set(value As String)
                _PrjNr = If(value, "")
            End Set
        End Property


        Public Property Suchbegriff As String
            Get
                Return _Suchbegriff
            End Get
            Set(value As String)
                _Suchbegriff = If(value, "")
            End Set
        End Property

        Public Property KundeNr As String
            Get
                Return _KundeNr
            End Get
            Set(value As String)
                _KundeNr = If(value, "")
            End Set
        End Property

        Public Property KundeNr2 As String
            Get
                Return _KundeNr2
            End Get
            Set(value As String)
                _KundeNr2 = If(value, "")
            End Set
        End Property

        Public Property Reparatur As Boolean
            Get
                Return _Reparatur
            End Get
            Set(value As Boolean)
                _Reparatur = value
            End Set
        End Property

        Public Property RepYesNo As String
            Get
                Return _RepYesNo
            End Get
            Set(value As String)
                _RepYesNo = If(value, "")
            End Set
        End Property

        Public Property Typ As String
            Get
                Return _Typ
            End Get
            Set(value As String)
                _Typ = If(value, "")
            End Set
        End Property

        Public Property Strasse As String
            Get
                Return _Strasse
            End Get
            Set(value As String)
                _Strasse = If(value, "")
            End Set
        End Property

        Public Property PLZ As String
            Get
                Return _PLZ
            End Get
            Set(value As String)
                _PLZ = If(value, "")
            End Set
        End Property

        Public Property Ort As String
            Get
                Return _Ort
            End Get
            Set(value As String)
                _Ort = If(value, "")
            End Set
        End Property

        Public Property HName1 As String
            Get
                Return _HName1
            End Get
            Set(value As String)
                _HName1 = If(value, "")
            End Set
        End Property

        Public Property AktVariante As Integer
            Get
                Return _AktVariante
            End Get
            Set(value As Integer)
                _AktVariante = value
            End Set
        End Property

        Public Property IsChecked As Boolean
            Get
                Return _IsChecked
            End Get
            Set(value As Boolean)
                _IsChecked = value
            End Set
        End Property

        Public Property ID_Projekt As Long
            Get
                Return _ID_Projekt
            End Get
            Set(value As Long)
                _ID_Projekt = value
            End Set
        End Property

        Public Property ImportDatum As DateTime
            Get
                Return _ImportDatum
            End Get
            Set(value As DateTime)
                _ImportDatum = value
            End Set
        End Property

        Public Property DachAppStatus As String
            Get
                Return _DachAppStatus
            End Get
            Set(value As String)
                _DachAppStatus = If(value, "")
            End Set
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Unlike Projekt, these are auto-properties without normalization, so the string properties
    ''' stay Nothing until they are assigned.
    ''' </summary>
    Public Class Dokument

#Region "Public Properties"

        Public Property ID_Dokument As Long
        Public Property IsSelected As Boolean
        Public Property PrjNr As String
        Public Property Suchbegriff As String
        Public Property ID_Projekt As Long
        Public Property DokuName As String
        Public Property FullDokuName As String
        Public Property FullDokuNameArchiv As String
        Public Property Bezeichnung As String
        Public Property ExportDatum As DateTime
        Public Property ImportDatum As DateTime
        Public Property KundeNr As String
        Public Property KundeNr2 As String
        Public Property Reparatur As Boolean
        Public Property Typ As Integer
        Public Property Download As Boolean
        ''' <summary>
        ''' Nach dem Abruf hier Fehlermeldung, z.B. Datei nicht gefunden
        ''' </summary>
        Public Property DownloadInfo As String

#End Region

    End Class


    Public Class Photo

#Region "Public Constants"

        Public Const BezKeinProjekt As String = "kein Projekt"

#End Region

#Region "Public Properties"

        Public Property IsSelected As Boolean
        Public Property Notizen As String
        Public Property ImageFilePath As String
        Public Property PrjNr As String
        Public Property AufnahmeDatum As DateTime
        Public Property Reparatur As Boolean
        Public Property GPS As String

#End Region

    End Class

    ''' <summary>
    ''' Photo-Statistik für das Logging.
    ''' </summary>
    Public Class PhotoStatistik

#Region "Public Properties"

        Public Property GeräteID As String
        Public Property PhotosDownload As Integer

#End Region

    End Class

    ''' <summary>
    ''' KolonneMitarbeiter starts as Nothing and must be assigned before items are added. The class
    ''' itself never sets Changed; callers maintain it.
    ''' </summary>
    Public Class Kolonne

#Region "Public Fields"

#End Region
#Region "Public Properties"

        ''' <summary>
        ''' Die DB-Id
        ''' </summary>
        Public Property ID_Kolonne As Long

        Public Property Bezeichnung As String
        Public Property Changed As Boolean
        Public Property KolonneMitarbeiter As List(Of KolonneMitarbeiter)

#End Region

    End Class

    Public Class KolonneMitarbeiter
#Region "Public Fields"

#End Region
#Region "Public Properties"

        ''' <summary>
        ''' Die DB-Id
        ''' </summary>
        Public Property ID_KolonneMitarbeiter As Long

        Public Property ID_Mitarbeiter As Long

#End Region

    End Class

    ''' <summary>
    ''' RegKey in der Tabelle [tabRegKeys] auf dem Server.
    ''' </summary>
    Public Class RegKey

#Region "Public Properties"

        Public Property AppTyp As String

        Public Property RegKeyRegister As String

        Public Property BildPfad As String

#End Region

    End Class


    ''' <summary>
    ''' Every setter maps Nothing to "". _Beschreibung has no initializer, however, so Beschreibung
    ''' returns Nothing until it is first assigned, while Bezeichnung and Nummer start as "".
    ''' </summary>
    Public Class Lohnart

#Region "Private Fields"

        Private _Bezeichnung As String = ""
        Private _Beschreibung As String
        Private _Nummer As String = ""

#End Region

#Region "Public Properties"

        Public Property Bezeichnung As String
            Get
                Return _Bezeichnung
            End Get
            Set(value As String)
                _Bezeichnung = If(value, "")
            End Set
        End Property

        Public Property Beschreibung As String
            Get
                Return _Beschreibung
            End Get
            Set(value As String)
                _Beschreibung = If(value, "")
            End Set
        End Property

        Public Property Nummer As String
            Get
                Return _Nummer
            End Get
            Set(value As String)
                _Nummer = If(value, "")
            End Set
        End Property

        Public Property RecordNr As Long
        Public Property IsDefault As Boolean
        Public Property LohnartTyp As Integer
        Public Property StundenNichtRechnen As Boolean
        Public Property FirmenNr As Integer

#End Region

    End Class
End Namespace
