' Describes the settings the logic layer reads: database connection and type, user and company
' numbers, and read-only paths and a client name for the archive and VelveLor products.
Imports Common.VB.Classes

Namespace Logic.Configuration
Public Interface IConfiguration

    ReadOnly Property DataAccess As DataAccess
    Property DBPath As String
    Property DBType As DataAccess.EnumDBType
    Property BenutzerNr As Integer
    Property FirmenNr As Integer
    Property SQLPassword As String
    Property SQLServerName As String
    Property SQLUserName As String
    ReadOnly Property WinArchivPath As String
    ReadOnly Property VelvelorClientName As String
    ReadOnly Property VelvelorDokuPath As String
    ReadOnly Property VelvelorPathClient As String
    ReadOnly Property VelvelorPathServer As String

End Interface
End Namespace
