' Resolves configuration values on first access and caches them in shared fields. The root of
' almost every value is the server path, which comes from a local-machine registry entry. If that
' entry is missing, the first property that needs the path shows a message and ends the process.
' The SQL values come from calsavex.ini beneath that path, and DatabaseType builds on them: a
' configured SQL server means SQL, and an existing ini file alone means Jet.
Imports System.IO
Imports Common.Classes

''' <summary>
''' Shared, lazily loaded settings, mostly read from calsavex.ini under the server path.
''' </summary>
Public Class AppSettings

#Region "Member"
    Private Shared _SQLPassword As String = ""
    Private Shared _SQLServerName As String = ""
    Private Shared _SQLUserName As String = ""
    Private Shared _FirmenNr As String = ""
    Private Shared _WinArchivPath As String = ""
    Private Shared _VelvelorClientName As String = ""
    Private Shared _VelvelorDokuPath As String = ""
    Private Shared _VelvelorPathClient As String = ""
    Private Shared _VelvelorPathServer As String = ""
    ''' <summary>
    ''' Undefined doubles as the "not yet determined" marker, so DatabaseType re-evaluates for as
    ''' long as the field holds it.
    ''' </summary>
    Private Shared _DatabaseType As eDatabaseType = eDatabaseType.Undefined
#End Region

#Region "Enums"
    Public Enum eDatabaseType
        SQL
        Jet
        Undefined
    End Enum

#End Region

#Region "Properties"
    Public Shared ReadOnly Property DatabaseType As eDatabaseType
        Get
            ' SQLServerName is checked first, so a configured server wins even though the ini file
            ' also exists. A Jet result therefore means the ini exists but has no SQLServer value.
            ' When neither case applies, Undefined is stored again and the next read repeats the
            ' check.
            If (_DatabaseType = eDatabaseType.Undefined) Then
                If String.IsNullOrEmpty(SQLServerName) = False Then
                    _DatabaseType = eDatabaseType.SQL
                ElseIf IO.File.Exists(VelvelorPathServer & "calsavex.ini") Then
                    _DatabaseType = eDatabaseType.Jet
                Else
                    _DatabaseType = eDatabaseType.Undefined
                End If
            End If
            Return _DatabaseType
        End Get
    End Property

    ' #######################################################################################
    ' # Darf "Firmennr" verwendet werden?
    ' #######################################################################################
    Public Shared ReadOnly Property FirmenNr As String
        Get
            ' Unlike the other properties, this one is not cached, so every access re-reads the
            ' ini file. Format "0##" pads to at least three digits: 5 gives "005" and 1234 stays
            ' "1234". A non-numeric value makes CInt throw.
            _FirmenNr = IniFileHelper.ReadFromIni("Letzte_Firma", "Firma", "", VelvelorPathServer & "calsavex.ini")
            If String.IsNullOrEmpty(_FirmenNr) Then
                _FirmenNr = "001"
            Else
                _FirmenNr = Format(CInt(_FirmenNr), "0##")
            End If
            Return _FirmenNr
        End Get
    End Property

    Public Shared ReadOnly Property SQLPassword As String
        Get
            ' An empty ini value is never cached, so the file is read again on each access until a
            ' value appears. The same holds for SQLServerName and SQLUserName.
            If String.IsNullOrEmpty(_SQLPassword) Then
                _SQLPassword = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", VelvelorPathServer & "calsavex.ini")
            End If
            Return _SQLPassword
        End Get
    End Property

    Public Shared ReadOnly Property SQLServerName As String
        Get
            If String.IsNullOrEmpty(_SQLServerName) Then
                _SQLServerName = IniFileHelper.ReadFromIni("Version", "SQLServer", "", VelvelorPathServer & "calsavex.ini")
            End If
            Return _SQLServerName
        End Get
    End Property

    Public Shared ReadOnly Property SQLUserName As String
        Get
            If String.IsNullOrEmpty(_SQLUserName) Then
                _SQLUserName = IniFileHelper.ReadFromIni("Version", "SQLUser", "", VelvelorPathServer & "calsavex.ini")
            End If
            Return _SQLUserName
        End Get
    End Property

    Public Shared ReadOnly Property WinArchivPath As String
        Get
            If String.IsNullOrEmpty(_WinArchivPath) Then
                ' Built from the program data directory alone and needs no ini file or registry
                ' lookup, so it never touches VelvelorPathServer.
                _WinArchivPath = Common.VB.Classes.PathHelper.GetProgramDataDirectory & "\Codex\Client\WinArchiv\"
            End If

            Return _WinArchivPath
        End Get
    End Property

    Public Shared ReadOnly Property VelvelorClientName As String
        Get
            If String.IsNullOrEmpty(_VelvelorClientName) Then
                ' The EXEName value from Version.ini is reduced to its bare file name:
                ' "Client.exe" gives "Client". A missing value leaves the field empty, so the
                ' lookup runs again on the next access.
                Dim pPathTo_Velvelor_Version_Ini As String = VelvelorPathServer & "Setups\Restore\Version.ini"
                _VelvelorClientName = IniFileHelper.ReadFromIni("Velvelor", "EXEName", "", pPathTo_Velvelor_Version_Ini)
                _VelvelorClientName = Path.GetFileNameWithoutExtension(_VelvelorClientName)
            End If
            Return _VelvelorClientName
        End Get
    End Property

    Public Shared ReadOnly Property VelvelorDokuPath As String
        Get
            If String.IsNullOrEmpty(_VelvelorDokuPath) Then
                _VelvelorDokuPath = IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", VelvelorPathServer & "calsavex.ini")
                ' Falls back to the Dokumente folder under the server path. A configured path is
                ' normalized to exactly one trailing backslash: "D:\Docs" and "D:\Docs\\" both
                ' become "D:\Docs\".
                If String.IsNullOrEmpty(_VelvelorDokuPath) Then
                    _VelvelorDokuPath = VelvelorPathServer & "Dokumente\"
                Else
                    _VelvelorDokuPath = _VelvelorDokuPath.TrimEnd("\"c) & "\"
                End If
            End If

            Return _VelvelorDokuPath
        End Get
    End Property

    Public Shared ReadOnly Property VelvelorPathClient As String
        Get
            If String.IsNullOrEmpty(_VelvelorPathClient) Then
                _VelvelorPathClient = Common.VB.Classes.PathHelper.GetProgramDataDirectory & "\Codex\Client\Velvelor\"
            End If

            Return _VelvelorPathClient
        End Get
    End Property

    Public Shared ReadOnly Property VelvelorPathServer As String
        Get
            If String.IsNullOrEmpty(_VelvelorPathServer) Then
                ' Verfügbarkeit sicherstellen
                _VelvelorPathServer = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
                If String.IsNullOrEmpty(_VelvelorPathServer) Then
                    MessageBox.Show("Velvelor konnte nicht gefunden werden. Bitte überprüfen Sie die Einträge in der Registry.")
                    Environment.Exit(0)
                End If
                ' Both "C:\App" and "C:\App\" become "C:\App\". The callers rely on this, because
                ' they append file names such as "calsavex.ini" directly.
                _VelvelorPathServer = _VelvelorPathServer.TrimEnd("\"c) & "\" ' sicherstellen, dass immer ein "\" vorhanden ist.
            End If

            Return _VelvelorPathServer
        End Get
    End Property
#End Region

End Class
