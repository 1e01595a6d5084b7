' Holds a date, a Double hours value and two free-text fields.
Namespace DataObjects
    Public Class DataObjectProjektStundenNachweis


        Property Datum As Date
        Property Stunden As Double
        Property ProjektNotizen As String
        Property Wetter As String


    End Class

End Namespace
