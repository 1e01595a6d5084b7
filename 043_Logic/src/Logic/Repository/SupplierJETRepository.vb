' Reads the suppliers of the configured company from the JET file CDSLIEFE. plus FirmenNr padded
' to at least three digits, so FirmenNr 15 opens CDSLIEFE.015 and 2048 opens CDSLIEFE.2048. Each
' row becomes a Supplier whose properties are filled from columns of the same name.
Namespace Logic.Repository

    Public Class SupplierJETRepository
        Implements Contracts.ISupplierRepository

        Private oConfiguration As Configuration.IConfiguration = Nothing
        Private oDatabase As Database.IDatabase = Nothing

        Public Sub New(pConfiguration As Configuration.IConfiguration, pDatabase As Database.IDatabase)
            oConfiguration = pConfiguration
            oDatabase = pDatabase
        End Sub

        Public Function GetAll() As Data.Supplier() Implements Contracts.ISupplierRepository.GetAll
            Dim podatTable As DataTable = Nothing
            Dim poSupplier As Data.Supplier = Nothing
            Dim polstSuppliers As List(Of Data.Supplier) = Nothing

            '
            ' Verbindung mit Datenbank herstellen
            '
            oDatabase.Connect("CDSLIEFE." & oConfiguration.FirmenNr.ToString("000"))

            '
            ' Lieferanten laden, die für die Prüfung berücksichtigt werden
            '
            podatTable = oDatabase.GetDataTable(Resources.JETScripts.JET_SELECT_Lieferanten, Nothing)

            '
            ' Liste erzeugen
            '
            polstSuppliers = New List(Of Data.Supplier)

            For Each oRow As DataRow In podatTable.Rows
                poSupplier = New Data.Supplier
                For Each poProperties As Reflection.PropertyInfo In poSupplier.GetType.GetProperties
                    ' A property is written only if the result contains its column and the value
                    ' is not DBNull. Any other property keeps its constructor value. Columns with
                    ' no matching property are not read at all.
                    If podatTable.Columns.Contains(poProperties.Name) AndAlso oRow(poProperties.Name) IsNot DBNull.Value Then
                        poProperties.SetValue(poSupplier, oRow(poProperties.Name))
                    End If
                Next
                polstSuppliers.Add(poSupplier)
            Next

            ' Zero rows gives an empty array, never Nothing.
            Return polstSuppliers.ToArray
        End Function

    End Class

End Namespace
