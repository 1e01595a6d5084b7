' Supplies the settings the logic layer reads: the user number, database connection settings and
' several folder locations. The database settings pass straight through to one DataAccess object
' created on first use, so DBPath, DBType, FirmenNr and the SQL credentials all read and write
' that same instance. Folder locations are worked out lazily from the common application data
' folder, the registry and ini files under the server path, and are cached once found.
' VelvelorClientName and VelvelorDokuPath are both built on VelvelorPathServer, so they depend on
' the registry value that property reads.
Namespace Logic.Configuration
Public Class Configuration
    Implements IConfiguration

    Private _BenutzerNr As Integer
    ''' <summary>
    ''' Assigned only by the DataAccess getter, on first read.
    ''' </summary>
    Private _DataAccess As Common.VB.Classes.DataAccess
    ''' <summary>
    ''' An empty string means not yet resolved; each getter fills its field on first read.
    ''' </summary>
    Private _WinArchivPath As String = ""
    Private _VelvelorClientName As String = ""
    Private _VelvelorDokuPath As String = ""
    Private _VelvelorPathClient As String = ""
    Private _VelvelorPathServer As String = ""

    Public Property BenutzerNr As Integer Implements IConfiguration.BenutzerNr
        Get
            Return _BenutzerNr
        End Get
        Set(value As Integer)
            _BenutzerNr = value
        End Set
    End Property

    Public ReadOnly Property DataAccess As Common.VB.Classes.DataAccess Implements IConfiguration.DataAccess
        Get
            ' Any of the pass-through properties below can be the first to touch DataAccess, so
            ' each goes through this getter and never the field directly.
            If IsNothing(_DataAccess) Then _
                _DataAccess = New Common.VB.Classes.DataAccess()

            Return _DataAccess
        End Get
    End Property

    Public Property DBPath As String Implements IConfiguration.DBPath
        Get
            Return DataAccess.DatabasePath
        End Get
        Set(value As String)
            DataAccess.DatabasePath = value
        End Set
    End Property

    Public Property DBType As Common.VB.Classes.DataAccess.EnumDBType Implements IConfiguration.DBType
        Get
            Return DataAccess.DBType
        End Get
        Set(value As Common.VB.Classes.DataAccess.EnumDBType)
            DataAccess.DBType = value
        End Set
    End Property

    Public Property FirmenNr As Integer Implements IConfiguration.FirmenNr
        Get
            Return DataAccess.FirmenNr
        End Get
        Set(value As Integer)
            DataAccess.FirmenNr = value
        End Set
    End Property

    Public Property SQLPassword As String Implements IConfiguration.SQLPassword
        Get
            Return DataAccess.Password
        End Get
        Set(value As String)
            DataAccess.Password = value
        End Set
    End Property

    Public Property SQLServerName As String Implements IConfiguration.SQLServerName
        Get
            Return DataAccess.Server
        End Get
        Set(value As String)
            DataAccess.Server = value
        End Set
    End Property

    Public Property SQLUserName As String Implements IConfiguration.SQLUserName
        Get
            Return DataAccess.User
        End Get
        Set(value As String)
            DataAccess.User = value
        End Set
    End Property

    Public ReadOnly Property WinArchivPath As String Implements IConfiguration.WinArchivPath
        Get
            ' CommonApplicationData is the machine-wide data folder, so this path is the same for
            ' every user.
            If String.IsNullOrEmpty(_WinArchivPath) Then _
                _WinArchivPath = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Codex\Client\WinArchiv")

            Return _WinArchivPath
        End Get
    End Property

    Public ReadOnly Property VelvelorClientName As String Implements IConfiguration.VelvelorClientName
        Get
            Dim strPath As String = ""

            ' Only a non-empty result is cached, so if the ini file or its entry is missing, the
            ' lookup is repeated on every read.
            If String.IsNullOrEmpty(_VelvelorClientName) Then
                ' Path.Combine adds a separator when VelvelorPathServer lacks one; if
                ' VelvelorPathServer is empty, the result is just the relative
                ' Setups\Restore\Version.ini.
                strPath = IO.Path.Combine(VelvelorPathServer, "Setups\Restore\Version.ini")
                _VelvelorClientName = Common.VB.Classes.IniFileHelper.ReadFromIni("Velvelor", "EXEName", "", strPath)
                ' Only the bare file name is kept, e.g. an entry of Client.exe yields Client; an
                ' empty entry stays empty.
                _VelvelorClientName = IO.Path.GetFileNameWithoutExtension(_VelvelorClientName)
            End If

            Return _VelvelorClientName
        End Get
    End Property

    Public ReadOnly Property VelvelorDokuPath As String Implements IConfiguration.VelvelorDokuPath
        Get
            If String.IsNullOrEmpty(_VelvelorDokuPath) Then
                ' The ini path is built by plain concatenation, so VelvelorPathServer must end in a
                ' path separator here. If the ini has no SQLDokuPath, the Dokumente folder under
                ' the server path is used.
                _VelvelorDokuPath = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", VelvelorPathServer & "calsavex.ini")
                If String.IsNullOrEmpty(_VelvelorDokuPath) Then _
                    _VelvelorDokuPath = IO.Path.Combine(VelvelorPathServer, "Dokumente")
            End If

            Return _VelvelorDokuPath
        End Get
    End Property

    Public ReadOnly Property VelvelorPathClient As String Implements IConfiguration.VelvelorPathClient
        Get
            ' Built the same way as WinArchivPath, under the same machine-wide folder.
            If String.IsNullOrEmpty(_VelvelorPathClient) Then _
                _VelvelorPathClient = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Codex\Client\Velvelor")

            Return _VelvelorPathClient
        End Get
    End Property

    Public ReadOnly Property VelvelorPathServer As String Implements IConfiguration.VelvelorPathServer
        Get
            ' An empty registry result is not cached, so the registry is read again on the next
            ' call.
            If String.IsNullOrEmpty(_VelvelorPathServer) Then
                _VelvelorPathServer = Common.VB.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine,
                                                                           "Software\Codex\Pfade",
                                                                           "Velvelor",
                                                                           False)
            End If
            Return _VelvelorPathServer
        End Get
    End Property

End Class
End Namespace
