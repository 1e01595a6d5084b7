' Holds a project number and attachment list as process-wide shared properties.
Imports System.Collections.Generic

Public Class Projektdaten
    Public Shared Property ProjektNummer As String

    Public Shared Property DateiAnhaenge As List(Of AttachementDocument)

End Class
