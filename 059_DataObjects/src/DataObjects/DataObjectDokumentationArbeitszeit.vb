' Holds one working-time record as text and numbers, and supplies a comparison that orders records
' by name, then day, then times.
Namespace DataObjects
    Public Class DataObjectDokumentationArbeitszeit

        Property Nummer As String
        Property Name As String
        Property Tag As Integer
        Property ZeitKommt As String
        Property ZeitGeht As String
        Property ZeitArt As String
        Property Stunden As Single
        Property LohnArt As String
        Property StdPrj As String
        Property Bemerkung As String


        ''' <summary>
        ''' Returns the first nonzero result of comparing Name, then Tag, then ZeitKommt, then
        ''' ZeitGeht. Times compare as text, so "08:00" sorts before "10:00" but "8:00" sorts after
        ''' it. item1's strings must not be Nothing when they are reached.
        ''' </summary>
        Public Shared Function SortDokuArbeitszeitByNameTagStunden(item1 As DataObjectDokumentationArbeitszeit, item2 As DataObjectDokumentationArbeitszeit) As Integer


            Dim returnVal As Integer = item1.Name.CompareTo(item2.Name)

            If returnVal = 0 Then
                returnVal = item1.Tag.CompareTo(item2.Tag)

                If returnVal = 0 Then

                    returnVal = item1.ZeitKommt.CompareTo(item2.ZeitKommt)

                    If returnVal = 0 Then
                        returnVal = item1.ZeitGeht.CompareTo(item2.ZeitGeht)
                    End If


                End If

            End If


            Return returnVal

        End Function


    End Class

End Namespace
