' One priced result line; numbers start at zero and texts empty, never Nothing.
Namespace WellaLia.Classes
Public Class ArtikelPreis

    Public Property ArtikelNr As String = ""
    Public Property AuftragsMenge As Double = 0
    Public Property GesamtNettoEK As Double = 0
    Public Property Mengeneinheit As String = ""
    Public Property NettoEK As Double = 0

End Class
End Namespace
