' Plain data record; Bilder starts as an empty list of AusschreibenBild, and the other properties
' start at Nothing or zero.
Namespace DataClasses
Public Class AusschreibenPosition

    Public Property ArtikelNr As String
    Public Property Kurztext As String
    Public Property Langtext As String
    Public Property Einheit As String
    Public Property Preis As Double
    Public Property Menge As Double
    Public Property Katalog As String
    Public Property CatalogItem As String
    Public Property Bilder As New List(Of AusschreibenBild)

End Class
End Namespace
