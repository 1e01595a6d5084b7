' Holds application-wide settings as shared members, so every caller reads and writes the same
' values without an instance. Most properties pass straight through to
' CommonPlanBZP.Classes.GlobalSettings, so a value set on either class is visible through the
' other. DemoModus, DemoModusAvailable, DokuMan, ComputerUserSettings, Lizenzierung and
' UebergebeneFirmenNr are stored only in this class. DataAccess must be assigned before FirmenNr
' is read.
Imports CommonPlanBZP.Classes

Namespace Classes
Public Class AppSettings

    ''' <summary>
    ''' Default geographic coordinates in decimal degrees, with a separate, larger zoom value kept
    ''' for demo use.
    ''' </summary>
    Public Const DEFAULT_LATITUDE As Double = 49.052365179
    Public Const DEFAULT_LONGITUDE As Double = 7.9563921689
    Public Const ZOOM_FAKTOR As Integer = 13
    Public Const ZOOM_FAKTOR_DEMO As Integer = 16

#Region "Configuration - Longterm"
    ''' <summary>
    ''' Both accessors delegate to GlobalSettings.AppName, so this class keeps no copy of the name.
    ''' </summary>
    Public Shared Property AppName As String
        Get
            Return CommonPlanBZP.Classes.GlobalSettings.AppName
        End Get
        Set(value As String)
            CommonPlanBZP.Classes.GlobalSettings.AppName = value
        End Set
    End Property

    ''' <summary>
    ''' Plain auto-properties held only here; both are False until assigned.
    ''' </summary>
    Public Shared Property DemoModus As Boolean

    Public Shared Property DemoModusAvailable As Boolean
    Public Shared ReadOnly Property SplashImage As String
        Get
            Return "SplashScreen_2025.bmp"
        End Get
    End Property

    Public Shared ReadOnly Property ConnectionString_SQLClient As String
        Get
            Return CommonPlanBZP.Classes.GlobalSettings.ConnectionString_SQLClient
        End Get
    End Property

#End Region

#Region "Application"
    ''' <summary>
    ''' The name differs from the GlobalSettings member it reads and writes (AppPathServer), but
    ''' both refer to the same stored value.
    ''' </summary>
    Public Shared Property WinGALLENEXPathServer As String
        Get
            Return CommonPlanBZP.Classes.GlobalSettings.AppPathServer
        End Get
        Set(value As String)
            CommonPlanBZP.Classes.GlobalSettings.AppPathServer = value
        End Set
    End Property

    Public Shared Property VelvelorPathServer As String
        Get
            Return CommonPlanBZP.Classes.GlobalSettings.VelvelorPathServer
        End Get
        Set(value As String)
            CommonPlanBZP.Classes.GlobalSettings.VelvelorPathServer = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before FirmenNr is read, or that property throws.
    ''' </summary>
    Public Shared Property DataAccess As Common.VB.Classes.DataAccess
        Get
            Return CommonPlanBZP.Classes.GlobalSettings.DataAccess
        End Get
        Set(value As Common.VB.Classes.DataAccess)
            CommonPlanBZP.Classes.GlobalSettings.DataAccess = value
        End Set
    End Property

#End Region

#Region "User"
    Private Shared _DokuMan As Dokumentenmanagement.API.IDokumentenmanagement

    Public Shared Property ComputerUserSettings As Common.VB.Interfaces.ISettings

#End Region

    ''' <summary>
    ''' Returns Nothing until a value has been assigned.
    ''' </summary>
    Public Shared Property DokuMan As Dokumentenmanagement.API.IDokumentenmanagement
        Get
            Return _DokuMan
        End Get
        Set(value As Dokumentenmanagement.API.IDokumentenmanagement)
            _DokuMan = value
        End Set
    End Property

#Region "Live"
    Public Shared Property Lizenzierung As LIC_Check_Interfaces.ILizenzierung
    Public Shared ReadOnly Property FirmenNr As Integer
        Get
            ' Throws a descriptive InvalidOperationException here rather than a
            ' NullReferenceException from the member access on the next line.
            If IsNothing(DataAccess) Then
                Throw New InvalidOperationException("DataAccess-Klasse wurde noch nicht initialisiert.")
            End If
            Return DataAccess.FirmenNr
        End Get
    End Property
#End Region

#Region "class MODUS_Start"
    ''' <summary>
    ''' Starts at 0 and is stored apart from the FirmenNr that DataAccess reports.
    ''' </summary>
    Private Shared _UebergebeneFirmenNr As Integer = 0
    Public Shared Property UebergebeneFirmenNr As Integer
        Get
            Return _UebergebeneFirmenNr
        End Get
        Set(value As Integer)
            _UebergebeneFirmenNr = value
        End Set
    End Property
#End Region

End Class
End Namespace
