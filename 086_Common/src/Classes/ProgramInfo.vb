' Holds the data for one program entry: its name, file and zip names, installation path, new and
' previous version, and an installation mode. It only stores values and has no logic beyond its
' property setters. Every string setter turns Nothing into an empty string, so callers can read
' and concatenate these properties without null checks.
Option Strict On
Option Explicit On

Namespace Classes
Public Class ProgramInfo
    Private _FileName As String = ""
    ''' <summary>
    ''' This field has no initializer, so a new instance starts at Normal, the enum member whose
    ''' value is 0.
    ''' </summary>
    Private _InstallationsArt As ProgramInfo.EnumInstallationsArt
    Private _InstallationsPfad As String = ""
    Private _Name As String = ""
    Private _NeueVersion As String = ""
    Private _VorVersion As String = ""
    Private _ZipName As String = ""

    ''' <summary>
    ''' Normal is the member with value 0, which makes it the value of any unset field or property
    ''' of this type.
    ''' </summary>
    Public Enum EnumInstallationsArt
        Normal = 0
        Neu = 1
        Deinstallation = 2
    End Enum

    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(value As String)
            ' If(value, "") replaces Nothing with an empty string, so the getter never returns
            ' Nothing; each other string setter in this class uses the same rule.
            _FileName = If(value, "")
        End Set
    End Property

    Public Property InstallationsArt() As ProgramInfo.EnumInstallationsArt
        Get
            Return _InstallationsArt
        End Get
        Set(value As ProgramInfo.EnumInstallationsArt)
            ' The setter does not check its value, so an Integer cast to the enum outside 0 to 2
            ' is stored as it is.
            _InstallationsArt = value
        End Set
    End Property

    Public Property InstallationsPfad() As String
        Get
            Return _InstallationsPfad
        End Get
        Set(value As String)
            _InstallationsPfad = If(value, "")
        End Set
    End Property

    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = If(value, "")
        End Set
    End Property

    Public Property NeueVersion() As String
        Get
            Return _NeueVersion
        End Get
        Set(value As String)
            _NeueVersion = If(value, "")
        End Set
    End Property

    Public Property VorVersion() As String
        Get
            Return _VorVersion
        End Get
        Set(value As String)
            _VorVersion = If(value, "")
        End Set
    End Property

    Public Property ZipName() As String
        Get
            Return _ZipName
        End Get
        Set(value As String)
            _ZipName = If(value, "")
        End Set
    End Property

End Class
End Namespace
