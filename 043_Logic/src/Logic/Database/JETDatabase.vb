' Runs queries against a file database through OLE DB, with the file located in the Daten folder
' under the configured server path. Connect builds a new connection object but leaves it closed.
' ExecuteNonQuery and ExecuteScalar open it on first use and keep it open, while GetDataTable
' leaves opening to the data adapter. Named parameters are rewritten to question marks because OLE
' DB binds parameters by position, not by name. Connect must run before any query method, since
' the connection field starts as Nothing.
Imports System.Data.OleDb

Namespace Logic.Database
Public Class JETDatabase
    Implements IDatabase

    Private oConfiguration As Configuration.IConfiguration = Nothing
    Private oOleDbConnection As OleDbConnection = Nothing

    Public Sub New(pConfiguration As Configuration.IConfiguration)
        oConfiguration = pConfiguration
    End Sub

    Public Function Connect(Optional pDatabase As String = "") As Boolean Implements IDatabase.Connect
        Dim oOleDbConnectionStringBuilder As OleDbConnectionStringBuilder = Nothing
        Dim pResult As Boolean = False


        ' A connection left by an earlier Connect is disposed before it is replaced, so Connect
        ' can be called again to switch files.
        If Not oOleDbConnection Is Nothing Then
            oOleDbConnection.Dispose()
            oOleDbConnection = Nothing
        End If

        oOleDbConnectionStringBuilder = New OleDbConnectionStringBuilder()
        ' Path.Combine drops the earlier parts when pDatabase is rooted, so a full path is used as
        ' given; with the default empty name, the data source is the Daten folder itself.
        oOleDbConnectionStringBuilder.DataSource = IO.Path.Combine(oConfiguration.VelvelorPathServer, "Daten", pDatabase)
        oOleDbConnectionStringBuilder.Provider = "Microsoft.Jet.OleDB.4.0"

        oOleDbConnection = New OleDbConnection(oOleDbConnectionStringBuilder.ConnectionString)
        ' True only means the connection object was built; nothing here opens or tests it, so a
        ' bad path surfaces on the first Open.
        pResult = True

        Return pResult
    End Function

    Public Sub ExecuteNonQuery(pQuery As String, Optional pParameters As Dictionary(Of String, Object) = Nothing) Implements IDatabase.ExecuteNonQuery
        ' The state check lets consecutive calls share one open connection without reopening it.
        If oOleDbConnection.State <> ConnectionState.Open Then _
            oOleDbConnection.Open()

        Using oOleDbCommand As New OleDbCommand("", oOleDbConnection)
            oOleDbCommand.CommandText = pQuery

            If Not pParameters Is Nothing AndAlso pParameters.Count > 0 Then
                For Each pParameter As KeyValuePair(Of String, Object) In pParameters
                    ' Each name becomes ? and its value is appended in the dictionary's
                    ' enumeration order, so that order must match the order in which the names
                    ' appear in the query text.
                    oOleDbCommand.CommandText = oOleDbCommand.CommandText.Replace(pParameter.Key, "?")
                    oOleDbCommand.Parameters.AddWithValue(pParameter.Key, pParameter.Value)
                Next pParameter
            End If

            oOleDbCommand.ExecuteNonQuery()
        End Using
    End Sub

    Public Function ExecuteScalar(pQuery As String, Optional pParameters As Dictionary(Of String, Object) = Nothing) As Object Implements IDatabase.ExecuteScalar
        Dim pResult As Object = Nothing

        If oOleDbConnection.State <> ConnectionState.Open Then _
            oOleDbConnection.Open()

        Using oOleDbCommand As New OleDbCommand("", oOleDbConnection)
            oOleDbCommand.CommandText = pQuery

            If Not pParameters Is Nothing AndAlso pParameters.Count > 0 Then
                For Each pParameter As KeyValuePair(Of String, Object) In pParameters
                    ' Same positional rewrite as in ExecuteNonQuery; the same ordering rule
                    ' applies.
                    oOleDbCommand.CommandText = oOleDbCommand.CommandText.Replace(pParameter.Key, "?")
                    oOleDbCommand.Parameters.AddWithValue(pParameter.Key, pParameter.Value)
                Next
            End If

            ' ExecuteScalar returns the first column of the first row, Nothing when there are no
            ' rows, or DBNull.Value for a null field.
            pResult = oOleDbCommand.ExecuteScalar
        End Using

        Return pResult
    End Function

    Public Function GetDataTable(pQuery As String, Optional pParameters As Dictionary(Of String, Object) = Nothing) As DataTable Implements IDatabase.GetDataTable
        Dim pResult As DataTable = Nothing

        pResult = New DataTable
        Using oOleDbDataAdapter As New OleDbDataAdapter("", oOleDbConnection)
            oOleDbDataAdapter.SelectCommand.CommandText = pQuery

            If Not pParameters Is Nothing AndAlso pParameters.Count > 0 Then
                For Each pParameter As KeyValuePair(Of String, Object) In pParameters
                    oOleDbDataAdapter.SelectCommand.CommandText = oOleDbDataAdapter.SelectCommand.CommandText.Replace(pParameter.Key, "?")
                    oOleDbDataAdapter.SelectCommand.Parameters.AddWithValue(pParameter.Key, pParameter.Value)
                Next
            End If

            ' Fill opens a closed connection itself and returns it to its earlier state
            ' afterwards, so this works even before any other query has opened it.
            oOleDbDataAdapter.Fill(pResult)
        End Using

        Return pResult
    End Function
End Class
End Namespace
