' Holds the run settings as shared properties that any code can read: the chosen Action, target
' databases, scripts folder and SQL Server login.
Namespace Classes

  Partial Public Class AppSettings

    Public Shared Property Action As Action
    Public Shared Property Databases As List(Of String)
    Public Shared Property ScriptsPath As String
    Public Shared Property SQLPassword As String
    Public Shared Property SQLServer As String
    Public Shared Property SQLUser As String

  End Class

End Namespace
