' Holds process-wide settings and loaded record lists as Shared members, so every caller in the
' process reads and writes the same values. DataAccess must be assigned before FirmenNr or
' ConnectionString_SQLClient is read; both throw InvalidOperationException while it is Nothing.
' VelvelorPathServer is looked up in the registry through RegistryHelper on first read and cached
' once the result is non-empty. The remaining members are plain get/set pairs over a selected
' date, BauleiterNummer and lists of employees, vehicles, machines and projects.
Imports DataObjects

Imports Common.VB.Classes

Public Class AppSettings

    Private Shared _VelvelorPathServer As String
    Private Shared _SelectedDate As Date
    Private Shared _BauleiterNummer As String
    ''' <summary>
    ''' Projektdaten and Projekte start as Nothing, unlike the lists further down that start empty,
    ''' so readers must check for Nothing until these are assigned.
    ''' </summary>
    Private Shared _Projektdaten As List(Of DataObjectProjektdaten)
    Private Shared _Projekte As List(Of DataObjectProjekt)
    Private Shared _DataAccess As DataAccess = Nothing

    ''' <summary>
    ''' Assigning Nothing again makes FirmenNr and the connection string throw again.
    ''' </summary>
    Public Shared Property DataAccess As DataAccess
        Get
            Return _DataAccess
        End Get
        Set(value As DataAccess)
            _DataAccess = value
        End Set
    End Property

    ''' <summary>
    ''' Throws until DataAccess is assigned. It uses a SQL login rather than Windows authentication.
    ''' The catalog name pads FirmenNr to at least three digits, e.g. 7 gives Velvelor007 and 1234
    ''' gives Velvelor1234.
    ''' </summary>
    Public Shared ReadOnly Property ConnectionString_SQLClient As String
        Get
            If IsNothing(_DataAccess) Then
                Throw New InvalidOperationException("DataAccess-Klasse wurde noch nicht initialisiert.")
            End If
            Return $"Data Source={_DataAccess.Server};Integrated Security=false;UID={_DataAccess.User};PWD={_DataAccess.Password};initial catalog=Velvelor{_DataAccess.FirmenNr.ToString("000")}"
        End Get
    End Property

    ''' <summary>
    ''' Uses the same guard as the connection string: reading this before DataAccess is set throws
    ''' rather than returning 0.
    ''' </summary>
    Public Shared ReadOnly Property FirmenNr As Integer
        Get
            If IsNothing(_DataAccess) Then
                Throw New InvalidOperationException("DataAccess-Klasse wurde noch nicht initialisiert.")
            End If
            Return _DataAccess.FirmenNr
        End Get
    End Property

    Public Shared ReadOnly Property VelvelorPathServer As String
        Get
            ' An empty registry result leaves the cache empty, so each later read repeats the
            ' lookup until a non-empty path comes back.
            If String.IsNullOrEmpty(_VelvelorPathServer) Then

                Dim strPath As String = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine,
                                                                      "Software\Codex\Pfade",
                                                                      "Velvelor",
                                                                      False)

                ' TrimEnd strips every trailing backslash before exactly one is appended, so both
                ' C:\Data and C:\Data\\ become C:\Data\.
                _VelvelorPathServer = If(Not String.IsNullOrEmpty(strPath),
                                        strPath.TrimEnd("\"c) & "\",
                                        String.Empty)
            End If
            Return _VelvelorPathServer
        End Get
    End Property

    ''' <summary>
    ''' Until it is assigned, this holds Date.MinValue.
    ''' </summary>
    Public Shared Property SelectedDate As DateTime
        Get
            Return _SelectedDate
        End Get
        Set(value As DateTime)
            _SelectedDate = value
        End Set
    End Property

    Public Shared Property BauleiterNummer As String
        Get
            Return _BauleiterNummer
        End Get
        Set(value As String)
            _BauleiterNummer = value
        End Set
    End Property

    ''' <summary>
    ''' These list properties return the stored reference, so a caller that adds to a returned list
    ''' changes the shared state directly; each setter swaps the reference without copying and
    ''' accepts Nothing.
    ''' </summary>
    Private Shared _Mitarbeiter As New List(Of DataObjectMitarbeiter)
    Public Shared Property Mitarbeiter As List(Of DataObjectMitarbeiter)
        Get
            Return _Mitarbeiter
        End Get
        Set(value As List(Of DataObjectMitarbeiter))
            _Mitarbeiter = value
        End Set
    End Property

    Private Shared _Fahrzeuge As New List(Of DataObjectFahrzeugMaschine)
    Public Shared Property Fahrzeuge As List(Of DataObjectFahrzeugMaschine)
        Get
            Return _Fahrzeuge
        End Get
        Set(value As List(Of DataObjectFahrzeugMaschine))
            _Fahrzeuge = value
        End Set
    End Property

    Private Shared _Maschinen As New List(Of DataObjectFahrzeugMaschine)
    Public Shared Property Maschinen As List(Of DataObjectFahrzeugMaschine)
        Get
            Return _Maschinen
        End Get
        Set(value As List(Of DataObjectFahrzeugMaschine))
            _Maschinen = value
        End Set
    End Property

    Private Shared _ProjektListStandard As New List(Of DataObjectProjektStandard)
    Public Shared Property ProjektListStandard As List(Of DataObjectProjektStandard)
        Get
            Return _ProjektListStandard
        End Get
        Set(value As List(Of DataObjectProjektStandard))
            _ProjektListStandard = value
        End Set
    End Property

    Public Shared Property Projektdaten As List(Of DataObjectProjektdaten)
        Get
            Return _Projektdaten
        End Get
        Set(value As List(Of DataObjectProjektdaten))
            _Projektdaten = value
        End Set
    End Property

    Public Shared Property Projekte As List(Of DataObjectProjekt)
        Get
            Return _Projekte
        End Get
        Set(value As List(Of DataObjectProjekt))
            _Projekte = value
        End Set
    End Property

End Class
