' Input line for a price query: article number, quantity and unit.
Namespace WellaLia.Classes
Public Class ArtikelMenge

    Public Property Artikelnummer As String = ""
    Public Property Auftragsmenge As Double = 0
    Public Property Mengeneinheit As String = ""

End Class
End Namespace
