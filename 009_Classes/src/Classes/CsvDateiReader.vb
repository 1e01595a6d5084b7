' Reads DATANORM CSV files from disk: one function returns every line decoded as IBM code page 852
' and split on semicolons, the other returns only the first line through the shared file helper.
Namespace Classes
    Public Class CsvDateiReader

        Public Shared Function CsvZeilenEinlesen(pstrDatanormPfadDatei As String) As List(Of String())
            Dim lisrCsvZeilen As List(Of String) = Nothing
            Dim ibmEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("ibm852")
            lisrCsvZeilen = System.IO.File.ReadAllLines(pstrDatanormPfadDatei, ibmEncoding).ToList

            Dim lisrCsvZeilenArray As New List(Of String())
            For Each strZeile As String In lisrCsvZeilen
                ' Split keeps empty fields, so "P;;x" gives three entries and column positions
                ' stay fixed for the parsers that index them.
                Dim arrZeile = strZeile.Split(";"c)
                lisrCsvZeilenArray.Add(arrZeile)
            Next

            Return lisrCsvZeilenArray
        End Function

        Public Shared Function CsvErsteZeileEinlesen(pstrDatanormPfadDatei As String) As String
            Dim strCsvZeile = String.Empty

            Dim lisstrCsvZeilen As List(Of String) = Nothing

            'Einlesen
            If Common.VB.Classes.FileHelper.ReadAllLines(pstrDatanormPfadDatei, lisstrCsvZeilen) Then
                ' Index 0 throws if the helper reports success with an empty list; when the helper
                ' reports failure, the empty string below is returned.
                Return lisstrCsvZeilen(0)
            End If

            'Zugriff
            Return strCsvZeile

        End Function

    End Class

End Namespace
