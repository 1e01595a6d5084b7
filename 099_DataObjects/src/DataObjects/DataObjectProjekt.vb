' Plain project record plus a comparison that can be passed to List.Sort to order projects by
' number and start.
Namespace DataObjects
Public Class DataObjectProjekt
    Public Property PrjNr As String
    Public Property PrjBezeichnung As String
    Public Property IsSelected As Boolean
    Public Property Notizen As String
    Public Property ZusatzInfoboard As String
    Public Property Suchbegriff As String
    Public Property Telefon As String
    Public Property Aktiviert As Boolean
    Public Property Kunde As String
    Public Property KundenNr As String
    Public Property Reparatur As Boolean
    Public Property BauleiterPersNr As String
    Public Property BauleiterName As String
    Public Property LKZ As String
    Public Property PLZ As String
    Public Property PrjEndeFix As DateTime
    Public Property PrjStart As DateTime?
    Public Property Index As Integer
    Public Property Adresse As String

    Public Shared Function SortProjekteByPrjNr(item1 As DataObjectProjekt,
                                               item2 As DataObjectProjekt) As Integer

        ' CompareTo orders strings by culture, not by number, so "100" sorts before "20".
        ' item1.PrjNr must not be Nothing, while a Nothing PrjNr on item2 sorts first.
        Dim retVal As Integer = item1.PrjNr.CompareTo(item2.PrjNr)
        If retVal = 0 Then
            ' Equal numbers fall back to PrjStart, where Nullable.Compare puts a missing start
            ' before any date.
            retVal = Nullable.Compare(item1.PrjStart, item2.PrjStart)
        End If

        Return retVal
    End Function
End Class
End Namespace
