Imports System.ComponentModel
Imports System.Reflection


Namespace Classes
''' <summary>
''' Each Description text becomes the window title and starts the progress and failure messages.
''' </summary>
Public Enum Action
    <Description("Datenbank-Update")>
    PerformDbUpdate

    <Description("SQL-Skript-Ausführung")>
    ExecuteSqlScripts

    <Description("Momentaufnahme-Erstellung")>
    StartSnapshotAgent
End Enum

''' <summary>
''' Filled once by GetAppSettings from the command line before any action runs.
''' </summary>
Partial Public Class AppSettings
    ' The settings themselves are the Shared properties of AppSettings.vb.
End Class
End Namespace
