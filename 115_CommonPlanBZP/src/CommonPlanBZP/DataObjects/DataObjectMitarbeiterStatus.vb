' Describes an employee status by name and number, flagging trainee states.
Namespace CommonPlanBZP.DataObjects
Public Class DataObjectMitarbeiterStatus

    Public Property Bezeichnung As String
    Public Property InAusbildung As Boolean
    Public Property Nummer As Integer

End Class
End Namespace
