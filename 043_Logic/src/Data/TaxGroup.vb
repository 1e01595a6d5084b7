' Plain data holder that pairs a tax group Nummer with its MwSt value.
Namespace Data
Public Class TaxGroup
    Public Property MwSt As Double
    Public Property Nummer As Integer
End Class
End Namespace
