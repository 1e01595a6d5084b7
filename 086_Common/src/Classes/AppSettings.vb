' Holds the setup's process-wide state as Shared properties: program lists, path strings, space
' figures, the install mode and a setup status. Any part of the setup reads and writes the same
' values without passing them around. Lists and strings start out empty, so callers can add or
' append without null checks.
Namespace Classes
Public Class AppSettings
    ''' <summary>
    ''' Die gefundenen Programme, welche auf Client Desktops anzulegen sind
    ''' </summary>
    Public Shared Property ProgrammeZuKopieren As List(Of ProgramInfo) = New List(Of ProgramInfo)

    ''' <summary>
    ''' Die gefundenen Programme, die auf Client übertragen und installiert werden müssen.
    ''' </summary>
    Public Shared Property ProgrammeInstallieren As List(Of ProgramInfo) = New List(Of ProgramInfo)

    Public Shared Property ProgrammeLokalKopieren As List(Of ProgramInfo) = New List(Of ProgramInfo)
    Public Shared Property NecessarySpace As Long
    Public Shared Property AvailableSpace As Long
    ''' <summary>
    ''' The members are numbered from 1, so an InstallationsModus that was never set holds 0 and
    ''' matches none of them.
    ''' </summary>
    Public Enum EnumInstallModus
        Grundinstallation = 1
        WeitererArbeitsplatz = 2
        Notebook = 3
        Update = 4
    End Enum
    Public Shared Property InstallationsModus As EnumInstallModus
    Public Const SetupFehlerTraceSourceName As String = "SetupFehlerSource"
    ''' <summary>
    ''' These members also start at 1, so Status reads 0 until something assigns it.
    ''' </summary>
    Public Enum EnumSetupStatus
        Install = 1
        Fertig = 2
        SetupRegistriert = 3
        SetupBerechtigt = 4
        SetupNichtBerechtigt = 5
        NeueRegistrierungWebServer = 6
        KeineFirmenAdresse = 7
        KeinInternet = 8
        SchnellInstallation = 9
        FehlerSetupPruefung = 10
        KeinInternetKeineKundenNr = 11
        SetupBerechtigtJET = 12
    End Enum
    Public Shared Property Status As EnumSetupStatus
    Public Shared Property VelvelorPfad As String = ""
    Public Shared Property VelvelorPfadClient As String = ""
    Public Shared Property VelvelorPfadRestore As String = ""
    Public Shared Property VelvelorPfadSetup As String = ""
    Public Shared Property PfadeAnlegen As List(Of String) = New List(Of String)
    Public Shared Property VelvelorVersionRestoreIni As String = ""
    Public Shared Property CDPfad As String = ""
    Public Shared Property CDPfadClients As String = ""
    Public Shared Property CDPfadRestore As String = ""
    ''' <summary>
    ''' Initialised with New, so the list is never Nothing unless it is reassigned.
    ''' </summary>
    Public Shared Property ListerAllerClientRestoreZips As New List(Of String)
    Public Shared Property ListeAllerCalvarioProgramme As New List(Of String)
    Public Shared Property LokalArbeiten As Boolean
    Public Shared Property SqlServerInstallieren As Boolean

    ''' <summary>
    ''' Das aktuelle Jahr aufgrund des Setup Namens ermitteln
    ''' </summary> 
    Public Shared ReadOnly Property AktuellesJahr() As Integer
        Get
            ' The year is the last four characters of this constant. If it is renamed to something
            ' that does not end in four digits, CType throws an InvalidCastException.
            Const lstrName As String = "Velvelor2025"
            Return CType(lstrName.Substring(lstrName.Length - 4, 4), Integer)
        End Get
    End Property
End Class
End Namespace
