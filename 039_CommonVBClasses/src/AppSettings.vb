''' <summary>
''' Settings of the print module: company and user as the host passes them (modStart), the Velvelor server folder
''' (HKLM\Software\Codex\Pfade "Velvelor", ending in "\") and from its calsavex.ini ([Version] SQLServer, SQLUser,
''' SQLPasswort) the database: SQL Server when the file names a server, Jet files when it names none, Undefined
''' without the file.
''' </summary>
Public Module AppSettings

    Public Property FirmenNr As String
    Public Property BenutzerNr As Integer

    Public ReadOnly Property VelvelorPathServer As String = If(New InstallInfo().GetVelvelorPathServer(), "").TrimEnd("\"c) & "\"

    Private ReadOnly Property CalsavexIni As String = VelvelorPathServer & "calsavex.ini"

    Public ReadOnly Property SQLServerName As String = IniFileHelper.ReadFromIni("Version", "SQLServer", "", CalsavexIni)
    Public ReadOnly Property SQLUserName As String = IniFileHelper.ReadFromIni("Version", "SQLUser", "", CalsavexIni)
    Public ReadOnly Property SQLPassword As String = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", CalsavexIni)

    Public ReadOnly Property DatabaseType As eDatabaseType
        Get
            If Not IO.File.Exists(CalsavexIni) Then Return eDatabaseType.Undefined
            Return If(String.IsNullOrEmpty(SQLServerName), eDatabaseType.Jet, eDatabaseType.SQL)
        End Get
    End Property

End Module
