Namespace Logic.Repository

    Public Class InvoiceSQLRepository
        Implements Contracts.IInvoiceRepository

        Private oConfiguration As Configuration.IConfiguration = Nothing
        Private oDatabase As Database.IDatabase = Nothing

        Public Sub New(pConfiguration As Configuration.IConfiguration, pDatabase As Database.IDatabase)
            oConfiguration = pConfiguration
            oDatabase = pDatabase
        End Sub

        ''' <summary>
        ''' Opens the per-company database "Velvelor" plus FirmenNr padded to at least three digits.
        ''' FirmenNr 7 gives "Velvelor007" and 1234 gives "Velvelor1234". No separator precedes the
        ''' number.
        ''' </summary>
        Public Function GetAll() As Data.Invoice() Implements Contracts.IInvoiceRepository.GetAll
            Dim podatTable As DataTable = Nothing
            Dim poInvoice As Data.Invoice = Nothing
            Dim polstInvoices As List(Of Data.Invoice) = Nothing

            '
            ' Verbindung mit Datenbank herstellen
            '
            oDatabase.Connect("Velvelor" & oConfiguration.FirmenNr.ToString("000"))

            '
            ' Rechnungen laden, die für die Prüfung berücksichtigt werden
            '
            podatTable = oDatabase.GetDataTable(Resources.SQLScripts.SQL_SELECT_Ausgangsrechnungen, Nothing)

            '
            ' Liste erzeugen
            '
            polstInvoices = New List(Of Data.Invoice)

            For Each oRow As DataRow In podatTable.Rows
                poInvoice = New Data.Invoice
                For Each poProperties As Reflection.PropertyInfo In poInvoice.GetType.GetProperties
                    ' DBNull is skipped so the property keeps its default. Other values are set as
                    ' read, so the column type must fit the property type.
                    If podatTable.Columns.Contains(poProperties.Name) AndAlso oRow(poProperties.Name) IsNot DBNull.Value Then
                        poProperties.SetValue(poInvoice, oRow(poProperties.Name))
                    End If
                Next
                polstInvoices.Add(poInvoice)
            Next

            ' When there are no rows, the result is an empty array, never Nothing.
            Return polstInvoices.ToArray
        End Function

    End Class

End Namespace
