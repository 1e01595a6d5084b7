Namespace Logic.Repository

    ''' <summary>
    ''' Reads the companies from the shared "Velvelor" database. Unlike the per-company repositories,
    ''' it does not append the company number.
    ''' </summary>
    Public Class CompanySQLRepository
        Implements Contracts.ICompanyRepository

        Private oConfiguration As Configuration.IConfiguration = Nothing
        Private oDatabase As Database.IDatabase = Nothing

        Public Sub New(pConfiguration As Configuration.IConfiguration, pDatabase As Database.IDatabase)
            oConfiguration = pConfiguration
            oDatabase = pDatabase
        End Sub

        Public Function GetAll() As Data.Company() Implements Contracts.ICompanyRepository.GetAll
            Dim poCompany As Data.Company = Nothing
            Dim polstCompanies As List(Of Data.Company) = Nothing
            Dim podatTable As DataTable = Nothing

            '
            ' Verbindung mit Datenbank herstellen
            '
            oDatabase.Connect("Velvelor")

            '
            ' Firmendaten laden, die für die Prüfung berücksichtigt werden
            '
            podatTable = oDatabase.GetDataTable(Resources.SQLScripts.SQL_SELECT_Firma, Nothing)

            '
            ' Liste erzeugen
            '
            polstCompanies = New List(Of Data.Company)

            For Each oRow As DataRow In podatTable.Rows
                poCompany = New Data.Company
                ' Fills each property from the column of the same name. Properties without such a
                ' column keep their default, and extra columns are ignored.
                For Each poProperties As Reflection.PropertyInfo In poCompany.GetType.GetProperties
                    If podatTable.Columns.Contains(poProperties.Name) AndAlso Not oRow.IsNull(poProperties.Name) Then
                        poProperties.SetValue(poCompany, oRow(poProperties.Name))
                    End If
                Next
                polstCompanies.Add(poCompany)
            Next

            ' When there are no rows, the result is an empty array, never Nothing.
            Return polstCompanies.ToArray
        End Function

    End Class

End Namespace
