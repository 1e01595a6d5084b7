' Holds the program's shared runtime state in one lazily created object: application and caller
' paths, log path, local and network Velvelor paths, space figures, database provider, program
' lists and several flags. Each property is a plain backing field. Its setter raises change
' notification through the inherited OnPropertyChanged and passes one of the name constants, so
' bound views or listeners can tell which value changed. The constructor is private, so callers
' reach the object only through Instance, and values set by one part of the program are read by
' another through that same object. AktuellesJahr is the only computed value: it is shared and
' taken from the application title instead of being stored.
Option Explicit On
Option Infer Off
Option Strict On
Imports Common.VB.Classes
Imports Common.VB.Core
Imports Common.VB.Classes.DataAccess
Imports Velvelor

Namespace Classes
Public Class AppSettings
  Inherits Common.VB.Classes.PropertyChangedBase

#Region "Constants"
  ''' <summary>
  ''' Each name constant matches its property's name exactly and is the string handed to
  ''' OnPropertyChanged, so listeners can compare against the constant instead of a literal;
  ''' renaming a property means changing its constant as well.
  ''' </summary>
  Public Const AppPathOfCallerPropertyName As String = "AppPathOfCaller"
  Public Const AppPathPropertyName As String = "AppPath"
  Public Const AvailableSpacePropertyName As String = "AvailableSpace"
  Public Const DbProviderPropertyName As String = "DbProvider"
  Public Const IgnoreWMIPropertyName As String = "IgnoreWMI"
  Public Const ListeAllerCodexProgrammePropertyName As String = "ListeAllerCodexProgramme"
  Public Const ListeAllerRegistryProgrammEintraegePropertyName As String = "ListeAllerRegistryProgrammEintraege"
  Public Const LogPfadPropertyName As String = "LogPfad"
  Public Const NecessarySpacePropertyName As String = "NecessarySpace"
  ''' <summary>
  ''' This constant and SetupFehlerTraceSourceName are trace source names, not property names; no
  ''' member of this class raises notifications with them.
  ''' </summary>
  Public Const NotCopiedTraceSourceName As String = "NotCopiedSource"
  Public Const ProgrammeInstalliertPropertyName As String = "ProgrammeInstalliert"
  Public Const ProgrammeZuKopierenPropertyName As String = "ProgrammeZuKopieren"
  Public Const RestartedAsAdminPropertyName As String = "RestartedAsAdmin"
  Public Const SetupFehlerTraceSourceName As String = "SetupFehlerSource"
  Public Const VelvelorNichtStartenPropertyName As String = "VelvelorNichtStarten"
  Public Const VelvelorPfadLokalAngelegtPropertyName As String = "VelvelorPfadLokalAngelegt"
  Public Const VelvelorPfadLokalPropertyName As String = "VelvelorPfadLokal"
  Public Const VelvelorPfadNetzClientsPropertyName As String = "VelvelorPfadNetzClients"
  Public Const VelvelorPfadNetzPropertyName As String = "VelvelorPfadNetz"
  Public Const VelvelorPfadNetzRestorePropertyName As String = "VelvelorPfadNetzRestore"
  Public Const VelvelorPfadNetzSetupPropertyName As String = "VelvelorPfadNetzSetup"
#End Region

#Region "Fields"
  ''' <summary>
  ''' The string fields start as empty strings, so their getters do not return Nothing unless a
  ''' caller assigns Nothing.
  ''' </summary>
  Private _AppPath As String = ""
  Private _AppPathOfCaller As String = ""
  Private _AvailableSpace As Long
  ''' <summary>
  ''' Until something is assigned, this holds the zero-valued member of EnumDBType.
  ''' </summary>
  Private _DbProvider As EnumDBType
  Private Shared _Instance As AppSettings
  ''' <summary>
  ''' These two lists start as Nothing, unlike ProgrammeInstalliert and ProgrammeZuKopieren below,
  ''' which start as empty lists; readers of these two must check for Nothing before enumerating.
  ''' </summary>
  Private _ListeAllerCodexProgramme As List(Of String)
  Private _ListeAllerRegistryProgrammEintraege As List(Of String)
  Private _LogPfad As String = ""
  Private _NecessarySpace As Long
  Private _ProgrammeInstalliert As New List(Of String)
  Private _ProgrammeZuKopieren As New List(Of ProgramInfo)
  Private _RestartedAsAdmin As Boolean
  Private _VelvelorNichtStarten As Boolean
  Private _VelvelorPfadLokal As String = ""
  Private _VelvelorPfadLokalAngelegt As Boolean
  Private _VelvelorPfadNetz As String = ""
  Private _VelvelorPfadNetzClients As String = ""
  Private _VelvelorPfadNetzRestore As String = ""
  Private _VelvelorPfadNetzSetup As String = ""
#End Region

  ''' <summary>
  ''' Private, so Instance is the only way to obtain an object and all code works on the same state.
  ''' </summary>
  Private Sub New()
  End Sub

#Region "Properties"
  ''' <summary>
  ''' Parses the last four characters of ConstAppTitle as an integer, so a title ending in " 1234"
  ''' yields 1234. A title shorter than four characters makes Substring throw, and a non-numeric
  ''' ending makes CInt throw.
  ''' </summary>
  Public Shared ReadOnly Property AktuellesJahr As Integer
    Get
      Return CInt(ConstAppTitle.Substring(ConstAppTitle.Length - 4, 4))
    End Get
  End Property

  Public Property AppPath As String
    Get
      Return _AppPath
    End Get
    Set(value As String)
      _AppPath = value
      ' Raised on every assignment, even when the new value equals the old one; the same holds for
      ' every setter in this class.
      OnPropertyChanged(AppPathPropertyName)
    End Set
  End Property

  Public Property AppPathOfCaller As String
    Get
      Return _AppPathOfCaller
    End Get
    Set(value As String)
      _AppPathOfCaller = value
      OnPropertyChanged(AppPathOfCallerPropertyName)
    End Set
  End Property

  Public Property AvailableSpace As Long
    Get
      Return _AvailableSpace
    End Get
    Set(value As Long)
      _AvailableSpace = value
      OnPropertyChanged(AvailableSpacePropertyName)
    End Set
  End Property

  Public Property DbProvider As EnumDBType
    Get
      Return _DbProvider
    End Get
    Set(value As EnumDBType)
      _DbProvider = value
      OnPropertyChanged(DbProviderPropertyName)
    End Set
  End Property

  Public Shared ReadOnly Property Instance As AppSettings
    Get
      ' Creates the object on the first read and returns that same object on every later read, so
      ' a value set through one reference is seen through all of them.
      If IsNothing(_Instance) Then
        _Instance = New AppSettings
      End If
      Return _Instance
    End Get
  End Property

  Public Property ListeAllerCodexProgramme As List(Of String)
    Get
      Return _ListeAllerCodexProgramme
    End Get
    Set(value As List(Of String))
      ' Replacing the list raises a notification, but adding to or removing from the returned list
      ' in place raises none; the same holds for the other list properties.
      _ListeAllerCodexProgramme = value
      OnPropertyChanged(ListeAllerCodexProgrammePropertyName)
    End Set
  End Property

  Public Property ListeAllerRegistryProgrammEintraege As List(Of String)
    Get
      Return _ListeAllerRegistryProgrammEintraege
    End Get
    Set(value As List(Of String))
      _ListeAllerRegistryProgrammEintraege = value
      OnPropertyChanged(ListeAllerRegistryProgrammEintraegePropertyName)
    End Set
  End Property

  Public Property LogPfad As String
    Get
      Return _LogPfad
    End Get
    Set(value As String)
      _LogPfad = value
      OnPropertyChanged(LogPfadPropertyName)
    End Set
  End Property

  Public Property NecessarySpace As Long
    Get
      Return _NecessarySpace
    End Get
    Set(value As Long)
      _NecessarySpace = value
      OnPropertyChanged(NecessarySpacePropertyName)
    End Set
  End Property

  Public Property ProgrammeInstalliert As List(Of String)
    Get
      Return _ProgrammeInstalliert
    End Get
    Set(value As List(Of String))
      _ProgrammeInstalliert = value
      OnPropertyChanged(ProgrammeInstalliertPropertyName)
    End Set
  End Property

  Public Property ProgrammeZuKopieren As List(Of ProgramInfo)
    Get
      Return _ProgrammeZuKopieren
    End Get
    Set(value As List(Of ProgramInfo))
      _ProgrammeZuKopieren = value
      OnPropertyChanged(ProgrammeZuKopierenPropertyName)
    End Set
  End Property

  Public Property RestartedAsAdmin As Boolean
    Get
      Return _RestartedAsAdmin
    End Get
    Set(value As Boolean)
      _RestartedAsAdmin = value
      OnPropertyChanged(RestartedAsAdminPropertyName)
    End Set
  End Property

  Public Property VelvelorNichtStarten As Boolean
    Get
      Return _VelvelorNichtStarten
    End Get
    Set(value As Boolean)
      _VelvelorNichtStarten = value
      OnPropertyChanged(VelvelorNichtStartenPropertyName)
    End Set
  End Property

  Public Property VelvelorPfadLokal As String
    Get
      Return _VelvelorPfadLokal
    End Get
    Set(value As String)
      _VelvelorPfadLokal = value
      OnPropertyChanged(VelvelorPfadLokalPropertyName)
    End Set
  End Property

  Public Property VelvelorPfadLokalAngelegt As Boolean
    Get
      Return _VelvelorPfadLokalAngelegt
    End Get
    Set(value As Boolean)
      _VelvelorPfadLokalAngelegt = value
      OnPropertyChanged(VelvelorPfadLokalAngelegtPropertyName)
    End Set
  End Property

  Public Property VelvelorPfadNetz As String
    Get
      Return _VelvelorPfadNetz
    End Get
    Set(value As String)
      _VelvelorPfadNetz = value
      OnPropertyChanged(VelvelorPfadNetzPropertyName)
    End Set
  End Property

  Public Property VelvelorPfadNetzClients As String
    Get
      Return _VelvelorPfadNetzClients
    End Get
    Set(value As String)
      _VelvelorPfadNetzClients = value
      OnPropertyChanged(VelvelorPfadNetzClientsPropertyName)
    End Set
  End Property

  Public Property VelvelorPfadNetzRestore As String
    Get
      Return _VelvelorPfadNetzRestore
    End Get
    Set(value As String)
      _VelvelorPfadNetzRestore = value
      OnPropertyChanged(VelvelorPfadNetzRestorePropertyName)
    End Set
  End Property

  Public Property VelvelorPfadNetzSetup As String
    Get
      Return _VelvelorPfadNetzSetup
    End Get
    Set(value As String)
      _VelvelorPfadNetzSetup = value
      OnPropertyChanged(VelvelorPfadNetzSetupPropertyName)
    End Set
  End Property
#End Region

End Class
End Namespace
