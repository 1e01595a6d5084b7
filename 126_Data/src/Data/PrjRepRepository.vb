' Looks up the search term stored for a repair or a project in the current tenant's database. The
' connection string is rebuilt on each call from the injected connection data and the tenant
' number.
Imports Microsoft.Data.SqlClient
Imports Codex.ErrorHandling
Imports SD = System.Data
Imports Calvario.WinMail.Contract

Namespace Data
    Friend Class PrjRepRepository

        Private ReadOnly Property ConnectionString As String
            Get
                Dim scb As New SqlConnectionStringBuilder With {.DataSource = _DbConnection.ServerName,
                                                                             .UserID = _DbConnection.UserName,
                                                                              .Password = _DbConnection.Password,
                                                                              .InitialCatalog = $"Velvelor{_TenantService.Tenant:000}"}

                Return scb.ToString
            End Get
        End Property

        Private ReadOnly _DbConnection As DbConnection
        Private ReadOnly _TenantService As Multitenancy.ITenantService

        Public Sub New(pDbConnection As DbConnection, pTenantService As Multitenancy.ITenantService)
            _DbConnection = pDbConnection
            _TenantService = pTenantService
        End Sub

        ''' <summary>
        ''' pbolReparatur picks the source: True reads RepSuchbegriff from Repara_Vormaske by RepNr,
        ''' and False reads PrjSuchbegriff from Projek_Vormaske by PrjNr. The number is passed as a
        ''' string parameter in both cases.
        ''' </summary>
        Public Function GetPrjRepSuchbegriff(pbolReparatur As Boolean, pstrPrjRepNr As String) As String
            Dim strSuchbegriffL As String
            Dim strSQLL As String = ""
            Dim dicParamsL As New Dictionary(Of String, Object)

            If pbolReparatur Then
                strSQLL = "select RepSuchbegriff from Repara_Vormaske where RepNr=@RepNr"
                dicParamsL.Add("RepNr", pstrPrjRepNr)
            Else
                strSQLL = "select PrjSuchbegriff from Projek_Vormaske where PrjNr=@PrjNr"
                dicParamsL.Add("PrjNr", pstrPrjRepNr)
            End If

            ' There is no Try here, so query errors reach the caller as exceptions. Only the first
            ' row is used; with no row the result is an empty string, and a null column value also
            ' gives an empty string through DBNull.ToString.
            Dim dtL = SqlHelper.ExecuteQuery(ConnectionString, strSQLL, dicParamsL)
            If dtL.Rows.Count > 0 Then
                If pbolReparatur Then
                    strSuchbegriffL = dtL.Rows(0)("RepSuchbegriff").ToString
                Else
                    strSuchbegriffL = dtL.Rows(0)("PrjSuchbegriff").ToString
                End If
            Else
                strSuchbegriffL = String.Empty
            End If
            Return strSuchbegriffL
        End Function

    End Class
End Namespace
