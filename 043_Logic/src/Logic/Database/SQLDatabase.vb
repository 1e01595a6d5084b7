' Runs queries against a SQL Server database, using the server name, user and password from the
' configuration and the database name given to Connect. Connect only builds the connection.
' ExecuteNonQuery and ExecuteScalar open it on first use and leave it open for later calls, while
' GetDataTable lets the data adapter open and close it. Parameters are passed by name, so each
' dictionary key must match a parameter marker in the query, including its @ prefix. Connect must
' run before any query method, as the connection field starts as Nothing.
Imports System.Data.SqlClient

Namespace Logic.Database
Public Class SQLDatabase
    Implements IDatabase

    Private oConfiguration As Configuration.IConfiguration = Nothing
    Private oSqlConnection As SqlConnection = Nothing

    Public Sub New(pConfiguration As Configuration.IConfiguration)
        oConfiguration = pConfiguration
    End Sub

    Public Function Connect(Optional pDatabase As String = "") As Boolean Implements IDatabase.Connect
        Dim oSqlConnectionStringBuilder As SqlConnectionStringBuilder = Nothing
        Dim pResult As Boolean = False


        ' Disposing the earlier connection also closes it if it was still open.
        If Not oSqlConnection Is Nothing Then
            oSqlConnection.Dispose()
            oSqlConnection = Nothing
        End If

        oSqlConnectionStringBuilder = New SqlConnectionStringBuilder()
        ' pDatabase becomes the initial catalog, and the credentials come from the configuration,
        ' whose properties read them from its DataAccess object.
        oSqlConnectionStringBuilder.InitialCatalog = pDatabase
        oSqlConnectionStringBuilder.DataSource = oConfiguration.SQLServerName
        oSqlConnectionStringBuilder.Password = oConfiguration.SQLPassword
        ' A user ID and password are set and integrated security is not, so the login uses SQL
        ' Server authentication.
        oSqlConnectionStringBuilder.UserID = oConfiguration.SQLUserName

        oSqlConnection = New SqlConnection(oSqlConnectionStringBuilder.ConnectionString)
        ' True only records that the connection object exists; login or server errors surface on
        ' the first Open.
        pResult = True

        Return pResult
    End Function

    Public Sub ExecuteNonQuery(pQuery As String, Optional pParameters As Dictionary(Of String, Object) = Nothing) Implements IDatabase.ExecuteNonQuery
        ' Keeping the connection open lets later calls reuse it without reopening.
        If oSqlConnection.State <> ConnectionState.Open Then _
            oSqlConnection.Open()

        Using oSqlCommand As New SqlCommand("", oSqlConnection)
            oSqlCommand.CommandText = pQuery

            If Not pParameters Is Nothing AndAlso pParameters.Count > 0 Then
                For Each pParameter As KeyValuePair(Of String, Object) In pParameters
                    ' AddWithValue infers each parameter's SQL type from the runtime type of its
                    ' value.
                    oSqlCommand.Parameters.AddWithValue(pParameter.Key, pParameter.Value)
                Next pParameter
            End If

            oSqlCommand.ExecuteNonQuery()
        End Using
    End Sub

    Public Function ExecuteScalar(pQuery As String, Optional pParameters As Dictionary(Of String, Object) = Nothing) As Object Implements IDatabase.ExecuteScalar
        Dim pResult As Object = Nothing

        If oSqlConnection.State <> ConnectionState.Open Then _
            oSqlConnection.Open()

        Using oSqlCommand As New SqlCommand("", oSqlConnection)
            oSqlCommand.CommandText = pQuery

            If Not pParameters Is Nothing AndAlso pParameters.Count > 0 Then
                For Each pParameter As KeyValuePair(Of String, Object) In pParameters
                    oSqlCommand.Parameters.AddWithValue(pParameter.Key, pParameter.Value)
                Next
            End If

            pResult = oSqlCommand.ExecuteScalar
        End Using

        Return pResult
    End Function

    Public Function GetDataTable(pQuery As String, Optional pParameters As Dictionary(Of String, Object) = Nothing) As DataTable Implements IDatabase.GetDataTable
        Dim pResult As DataTable = Nothing

        pResult = New DataTable
        Using oSqlDataAdapter As New SqlDataAdapter("", oSqlConnection)
            oSqlDataAdapter.SelectCommand.CommandText = pQuery

            If Not pParameters Is Nothing AndAlso pParameters.Count > 0 Then
                For Each pParameter As KeyValuePair(Of String, Object) In pParameters
                    oSqlDataAdapter.SelectCommand.Parameters.AddWithValue(pParameter.Key, pParameter.Value)
                Next
            End If

            ' Fill opens the connection if it is closed and restores its earlier state afterwards.
            oSqlDataAdapter.Fill(pResult)
        End Using

        Return pResult
    End Function
End Class
End Namespace
