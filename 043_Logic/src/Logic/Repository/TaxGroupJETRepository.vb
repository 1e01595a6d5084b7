' Reads the tax group details of the configured company from the JET file CDFIRMEN. plus FirmenNr
' padded to three digits, so FirmenNr 1 opens CDFIRMEN.001. Each result row is turned into a
' TaxGroup by copying columns onto the properties with matching names. The connect step comes
' first, since the query runs through the single IDatabase instance shared by all repositories.
Namespace Logic.Repository

    Public Class TaxGroupJETRepository
        Implements Contracts.ITaxGroupRepository

        Private oConfiguration As Configuration.IConfiguration = Nothing
        Private oDatabase As Database.IDatabase = Nothing

        Public Sub New(pConfiguration As Configuration.IConfiguration, pDatabase As Database.IDatabase)
            oConfiguration = pConfiguration
            oDatabase = pDatabase
        End Sub

        Public Function GetAll() As Data.TaxGroup() Implements Contracts.ITaxGroupRepository.GetAll
            Dim podatTable As DataTable = Nothing
            Dim poTaxGroup As Data.TaxGroup = Nothing
            Dim polstTaxGroups As List(Of Data.TaxGroup) = Nothing

            '
            ' Verbindung mit Datenbank herstellen
            '
            oDatabase.Connect("CDFIRMEN." & oConfiguration.FirmenNr.ToString("000"))

            '
            ' Steuergruppendetails laden, die für die Prüfung berücksichtigt werden
            '
            podatTable = oDatabase.GetDataTable(Resources.JETScripts.JET_SELECT_Steuergruppendetails, Nothing)

            '
            ' Liste erzeugen
            '
            polstTaxGroups = New List(Of Data.TaxGroup)

            For Each oRow As DataRow In podatTable.Rows
                poTaxGroup = New Data.TaxGroup
                For Each poProperties As Reflection.PropertyInfo In poTaxGroup.GetType.GetProperties
                    ' A property missing from the result, or holding DBNull in this row, keeps its
                    ' default. Present values are assigned without conversion, so their column
                    ' types must fit the properties.
                    If podatTable.Columns.Contains(poProperties.Name) AndAlso oRow(poProperties.Name) IsNot DBNull.Value Then
                        poProperties.SetValue(poTaxGroup, oRow(poProperties.Name))
                    End If
                Next
                polstTaxGroups.Add(poTaxGroup)
            Next

            ' An empty result gives an empty array.
            Return polstTaxGroups.ToArray
        End Function

    End Class

End Namespace
