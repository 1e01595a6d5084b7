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
Public Module AppSettings

    Friend Action As Action
    Friend ScriptsPath As String
    Friend Databases As List(Of String)
    Friend SQLPassword As String
    Friend SQLServer As String
    Friend SQLUser As String

End Module
End Namespace
