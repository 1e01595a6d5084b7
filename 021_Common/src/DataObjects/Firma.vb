' Plain data holder pairing a number with a name; it has no logic.
Namespace DataObjects
Public Class Firma
    Public Property Nr As Integer
    Public Property Name As String

End Class
End Namespace
