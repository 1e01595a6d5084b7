' Plain data holder for a project: number, search term, display text, repair flag and two index
' values, with no logic.
Namespace DataObjects
Public Class Projekt
    Public Property PrjNr As String
    Public Property Suchbegriff As String
    Public Property Display As String
    Public Property Reparatur As Boolean
    Public Property ListIndexProjekt As Integer
    Public Property Index As Integer

End Class
End Namespace
