' Pairs a federal state's display name with its numeric ID.
Namespace CommonPlanBZP.DataObjects
Public Class DataObjectBundesland
    Public Property Bezeichnung As String
    Public Property ID As Integer
End Class
End Namespace
