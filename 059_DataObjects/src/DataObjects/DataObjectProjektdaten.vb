' Holds a project data record as settable properties, plus a comparison that orders records with
' BL set first, then TL set first, then by Bezeichnung.
Namespace DataObjects
    Public Class DataObjectProjektdaten
        '
        ' Felder entsprechend der Tabelle Projekt_Projektdaten
        '
        Public Property Bezeichnung As String
        Public Property BL As Boolean
        Public Property Datum As Nullable(Of DateTime)
        Public Property Dauer As Int32
        Public Property GUID As String
        Public Property NM As Boolean
        Public Property Nummer As String
        Public Property PrjNr As String
        Public Property Reparatur As Boolean
        Public Property StdPrjIndex As Int32
        Public Property TL As Boolean
        Public Property Typ As Int32
        Public Property VM As Boolean
        '
        ' Zusätzliche Felder
        '

        Public Shared Function SortProjektdatenByBauleiterAndName(item1 As DataObjectProjektdaten, item2 As DataObjectProjektdaten) As Integer
            Dim result As Integer

            ' evt. Reihenfolge B, T, N
            result = -item1.BL.CompareTo(item2.BL)
            ' Boolean.CompareTo ranks False below True, so negating it puts True first: BL True
            ' against False gives 1, negated -1, so item1 sorts ahead.
            If result = 0 Then
                result = -item1.TL.CompareTo(item2.TL)
                If result = 0 Then
                    ' This comparison is culture-sensitive, and item1.Bezeichnung must not be
                    ' Nothing, or this call throws.
                    result = item1.Bezeichnung.CompareTo(item2.Bezeichnung)
                End If
            End If

            Return result
        End Function
    End Class
End Namespace
