' Project assignment record with a List.Sort comparison, plus a small Friend record that only this
' assembly can see.
Namespace DataObjects
Public Class DataObjectProjektdaten
    Public Property PrjNr As String
    Public Property Bezeichnung As String
    Public Property Reparatur As Boolean
    Public Property Nummer As String
    Public Property BL As Boolean
    Public Property TL As Boolean
    Public Property Typ As Integer
    Public Property StdPrjIndex As Integer
    Public Property VM As Boolean
    Public Property NM As Boolean

    Public Shared Function SortProjektdatenByBauleiterAndName(item1 As DataObjectProjektdaten,
                                                              item2 As DataObjectProjektdaten) As Integer
        ' Boolean.CompareTo ranks False below True, so the negation puts BL = True rows first,
        ' then TL = True rows, then Bezeichnung ascending. For example, BL True against False
        ' gives -1, so item1 leads.
        Dim retVal As Integer = -item1.BL.CompareTo(item2.BL)
        If (retVal = 0) Then
            retVal = -item1.TL.CompareTo(item2.TL)
            If (retVal = 0) Then
                retVal = item1.Bezeichnung.CompareTo(item2.Bezeichnung)
            End If
        End If
        Return retVal
    End Function
End Class

Friend Class DataObjectMitarbeiterÜbersicht
    Public Property Tag As String
    Public Property Tätigkeit As String
End Class
End Namespace
