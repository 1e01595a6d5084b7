Namespace Logic.Repository

    Public Class CreditNoteSQLRepository
        Implements Contracts.ICreditNoteRepository

        Private oConfiguration As Configuration.IConfiguration = Nothing
        Private oDatabase As Database.IDatabase = Nothing

        Public Sub New(pConfiguration As Configuration.IConfiguration, pDatabase As Database.IDatabase)
            oConfiguration = pConfiguration
            oDatabase = pDatabase
        End Sub

        ''' <summary>
        ''' Opens the company's own database, named "Velvelor" plus FirmenNr padded to at least three
        ''' digits with no separator. FirmenNr 7 gives "Velvelor007" and 1234 gives "Velvelor1234".
        ''' </summary>
        Public Function GetAll() As Data.CreditNote() Implements Contracts.ICreditNoteRepository.GetAll
            Dim podatTable As DataTable = Nothing
            Dim poCreditNote As Data.CreditNote = Nothing
            Dim polstCreditNotes As List(Of Data.CreditNote) = Nothing

            '
            ' Verbindung mit Datenbank herstellen
            '
            oDatabase.Connect("Velvelor" & oConfiguration.FirmenNr.ToString("000"))

            '
            ' Gutschriften laden, die für die Prüfung berücksichtigt werden
            '
            podatTable = oDatabase.GetDataTable(Resources.SQLScripts.SQL_SELECT_Ausgangsgutschriften, Nothing)

            '
            ' Liste erzeugen
            '
            polstCreditNotes = New List(Of Data.CreditNote)

            For Each oRow As DataRow In podatTable.Rows
                poCreditNote = New Data.CreditNote
                For Each poProperties As Reflection.PropertyInfo In poCreditNote.GetType.GetProperties
                    ' DBNull is skipped so the property keeps its default. Other values are set as
                    ' read, so the column type must fit the property type.
                    If podatTable.Columns.Contains(poProperties.Name) AndAlso oRow(poProperties.Name) IsNot DBNull.Value Then
                        poProperties.SetValue(poCreditNote, oRow(poProperties.Name))
                    End If
                Next
                polstCreditNotes.Add(poCreditNote)
            Next

            ' When there are no rows, the result is an empty array, never Nothing.
            Return polstCreditNotes.ToArray
        End Function

    End Class

End Namespace
