' Holds the process-wide state of the database update tool as shared properties and constants.
' Application startup fills the exit code, the settings file path, the database settings and the
' update state, and the exit handler reads them back. The connection string is not stored: it is
' built from the current DbSettings each time it is read. Most other members are plain holders
' with no logic here.
Imports System.Reflection
Imports System.ComponentModel
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.IO
Imports System.Data

Public Class AppSettings

    ''' <summary>
    ''' Stored as Integer but set from Application.AppExitCode values (Ok 0, Fail -1, Cancel -2),
    ''' and passed to the operating system as the process exit code on exit.
    ''' </summary>
    Public Shared Property AppExitCode As Integer

    ''' <summary>
    ''' Directory of the running assembly. The settings file calsavex.ini is expected there.
    ''' </summary>
    Public Shared Function GetAppDir() As String
        Dim strFileName As String
        ' Location is the full path of the loaded assembly file, so GetDirectoryName drops only
        ' the file name, e.g. C:\Tools\app.exe gives C:\Tools with no trailing backslash, which is
        ' why callers append "\calsavex.ini".
        strFileName = Assembly.GetExecutingAssembly().Location
        Return Path.GetDirectoryName(strFileName)
    End Function

    ''' <summary>
    ''' Set once at startup; every ini read and write in Application uses this path.
    ''' </summary>
    Public Shared Property SettingsFile As String

    ''' <summary>
    ''' Must be assigned before ConnectionString_SQLClient is read, otherwise the call through the
    ''' backing field raises a NullReferenceException.
    ''' </summary>
    Public Shared Property DbSettings As DbSettings

    Public Const INITIAL_CATALOG As String = "initial catalog="
    Public Shared ReadOnly Property ConnectionString_SQLClient As String
        Get
            ' Built anew from DbSettings on every read, so later changes to those settings show up
            ' on the next read.
            Return _DbSettings.GetConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Parsed at startup from the trimmed, lower-cased ini value: "inprogress" gives InProgress,
    ''' "@" gives Repair, and anything else, including an empty value, gives None.
    ''' </summary>
    Public Enum DbUpdateState
        None
        Repair
        InProgress
    End Enum
    Public Shared Property DBUpdate As DbUpdateState

    Public Shared Property DateRunTime As String

    Public Shared Property DBProvider As String
    Public Const DB_PROVIDER_JET As String = "JET"
    Public Const DB_PROVIDER_SQL As String = "SQL"

    Public Shared Property FirmenNrVelveLor As Integer
    Public Shared Property VelveLorPath As String
    Public Shared Property WinPlanPath As String
    Public Shared Property WinPlaner As String
    Public Const WINPLANER_NAME As String = "WinPlaner.exe"

    Public Shared Property curDefault As Cursor

    Public Shared Property ArbeitsstundenProTag As Single

    Public Shared Property PLZ As String
    Public Shared Property Bundesland As Integer

    Public Shared Property MitarbeiterAnzahlDefault As Integer
    Public Shared Property SamstagArbeit As Boolean

    Public Shared Property AuslastungWert1 As Integer
    Public Shared Property AuslastungWert2 As Integer
    Public Shared Property AuslastungWert3 As Integer

    Public Shared Property NameVelveLorDB As String

    Public Shared Property PrjChanged As Boolean
    Public Shared Property Infoboard As Boolean
    Public Shared Property PrjNrAutoStart As String
    Public Shared Property BauleiterPersNr As String
    Public Shared Property Projektart As String
    Public Shared Property AnzahlMitarbeiterAutoStart As Integer
    Public Const RESOURCE_MITARBEITER_DUMMY As String = "9999"
    Public Enum ResourceTyp
        Mitarbeiter
        Fahrzeug
        Maschine
    End Enum
  
    Public Enum AnsichtTyp
        Standard
        Projektart
    End Enum

    Public Const MEHRFACHZUORDNUNG As String = "InvalidResource"

    Public Const MAX_DAYS_BAUPHASE As Integer = 28

    Public Shared Property MitarbeiterZuordnungWinPlaner As DataSet
    Public Shared Property FahrzeugeMaschinenZuordnungWinPlaner As DataSet

    Public Const BAUPHASE_COLOR As String = "BauphaseColor"
    Public Const REPARATUR_COLOR As String = "ReparaturColor"
    Public Const GERÄTE_COLOR As String = "GeräteColor"
    Public Const BAUPHASE_ABGESCHLOSSEN_COLOR As String = "BauphaseAbgeschlossenColor"
    Public Const BAUPHASE_PROJEKTKALENDER_COLOR As String = "BauphaseProjektkalenderColor"
    Public Shared Property ColorReparatur As Brush
    Public Shared Property ColorGeräte As Brush
    Public Shared Property ColorBauphaseAbgeschlossen As Brush
    Public Shared Property ColorBauphaseProjektkalender As Brush
    Public Shared Property ColorsAuslastung As List(Of Brush)

    Public Const STATUS_SCHLUSSRECHNUNG As String = "Schlußrechnung gedruckt"
    Public Const STATUS_RECHNUNG As String = "Rechnung gedruckt"

    Public Shared Property DropEventFromDataGrid As Boolean

End Class
