' Keeps program-wide settings as shared properties, so all code reads and writes one copy without
' making an instance; nothing here fills them in.
Namespace Classes
Public Class AppSettings
    Public Shared Property BenutzerNr As Integer
    Public Shared Property FirmenNr As Integer

    Public Shared Property SQLPasswort As String
    Public Shared Property SQLServer As String
    Public Shared Property SQLUser As String

    Public Shared Property StartAktion As String

    Public Shared Property VelvelorDokuPath As String
    Public Shared Property VelvelorServerPath As String

End Class
End Namespace
