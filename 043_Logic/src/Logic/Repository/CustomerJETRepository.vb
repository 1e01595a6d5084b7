' Reads the customers of the configured company from the JET file CDSKUNDE. plus FirmenNr padded
' to three digits, so FirmenNr 42 opens CDSKUNDE.042. Each row is mapped onto a Customer by
' matching column names to property names. Connect is called on every GetAll because Main
' registers a single IDatabase instance that all repositories share.
Namespace Logic.Repository

    Public Class CustomerJETRepository
        Implements Contracts.ICustomerRepository

        Private oConfiguration As Configuration.IConfiguration = Nothing
        Private oDatabase As Database.IDatabase = Nothing

        Public Sub New(pConfiguration As Configuration.IConfiguration, pDatabase As Database.IDatabase)
            oConfiguration = pConfiguration
            oDatabase = pDatabase
        End Sub

        Public Function GetAll() As Data.Customer() Implements Contracts.ICustomerRepository.GetAll
            Dim poCustomer As Data.Customer = Nothing
            Dim polstCustomers As List(Of Data.Customer) = Nothing
            Dim podatTable As DataTable = Nothing

            '
            ' Verbindung mit Datenbank herstellen
            '
            oDatabase.Connect("CDSKUNDE." & oConfiguration.FirmenNr.ToString("000"))

            '
            ' Kunden laden, die für die Prüfung berücksichtigt werden
            '
            podatTable = oDatabase.GetDataTable(Resources.JETScripts.JET_SELECT_Customer, Nothing)

            '
            ' Liste erzeugen
            '
            polstCustomers = New List(Of Data.Customer)

            For Each oRow As DataRow In podatTable.Rows
                poCustomer = New Data.Customer
                For Each poProperties As Reflection.PropertyInfo In poCustomer.GetType.GetProperties
                    ' Only properties with a same-named column and a non-DBNull value are written.
                    ' The rest keep their initial value, and the raw column object is assigned, so
                    ' its type has to fit the property.
                    If podatTable.Columns.Contains(poProperties.Name) AndAlso oRow(poProperties.Name) IsNot DBNull.Value Then
                        poProperties.SetValue(poCustomer, oRow(poProperties.Name))
                    End If
                Next
                polstCustomers.Add(poCustomer)
            Next

            ' An empty query result returns a zero-length array.
            Return polstCustomers.ToArray
        End Function

    End Class

End Namespace
