' Friend-scoped holder, visible only inside this assembly, for a name, a project number, a Nummer
' and the two Boolean flags VM and NM.
Imports System.Runtime.CompilerServices

Namespace DataObjects
    Friend Class DataObjectPlanungMitarbeiter

        Public Property Name As String
        Public Property PrjNr As String
        Public Property Nummer As String
        Public Property VM As Boolean
        Public Property NM As Boolean
    End Class
End Namespace
