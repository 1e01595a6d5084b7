' Plain data holder for one article; every text property starts as an empty string.
Namespace WellaLia.Classes
Public Class Artikel

    Public Property ArtikelNr As String = ""
    Public Property Kurztext As String = ""
    Public Property Mengeneinheit As String = ""
    Public Property Warengruppe As String = ""

End Class
End Namespace
