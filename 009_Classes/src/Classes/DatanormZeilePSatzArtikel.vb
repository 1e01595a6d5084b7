' Holds one parsed P line: the raw line, the article number, a price flag, a price that may be
' Nothing, and its discounts, which start as an empty list.
Imports Interfaces

Namespace Classes
Public Class DatanormZeilePSatzArtikel

    Public Property Zeile As IDatanormZeile

    Public Property ArtikelNr As String

    Public Property PreisKz As PreisKz

    Public Property Preis As Double?

    Public Property Rabatte As New List(Of DatanormZeilePSatzRabatt)

End Class
End Namespace
