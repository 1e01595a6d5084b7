' Carries one imported project: its key and customer data together with its list of Bauphase
' objects.
Namespace CommonPlanBZP.DataObjects
Public Class ProjektImportXML

    Public Property Bauphasen As List(Of Bauphase)
    Public Property Bezeichnung As String
    Public Property Kunde As String
    Public Property KundenNr As String
    Public Property NKZ As String
    Public Property PLZ As String
    Public Property PrjNr As String
    Public Property Reparatur As Boolean
    Public Property Suchbegriff As String

End Class
End Namespace
