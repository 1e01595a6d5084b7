' Pairs a holiday's name with the date it falls on.
Namespace CommonPlanBZP.DataObjects
Public Class DataObjectFeiertag
    Public Property Bezeichnung As String
    Public Property Datum As Date
End Class
End Namespace
