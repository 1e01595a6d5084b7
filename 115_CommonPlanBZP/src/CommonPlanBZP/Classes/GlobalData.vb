' A process-wide holiday list that stays Nothing until some caller assigns it.
Imports CommonPlanBZP.DataObjects

Namespace CommonPlanBZP.Classes
Public Class GlobalData
    Public Shared Property Feiertage As List(Of DataObjectFeiertag)
End Class
End Namespace
