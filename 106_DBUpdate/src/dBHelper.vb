' Checks an open SQL Server connection for the presence of a table or of a column in a table.
Imports System.Data
Imports System.Data.SqlClient

Public Class DbHelper

    Public Shared Function DoesTableExist(dbCon As SqlConnection, tableName As String) As Boolean
        Dim tableExists As Boolean = False
        Dim dt As DataTable
        ' The restriction array is catalog, schema and table name; Nothing matches anything, so a
        ' table with this name in any schema counts.
        dt = dbCon.GetSchema("TABLES", New String() {Nothing, Nothing, tableName})
        tableExists = (dt.Rows.Count > 0)

        Return tableExists

    End Function

    Public Shared Function DoesColumnExist(dbCon As SqlConnection, tableName As String, columnName As String) As Boolean
        Dim columnExists As Boolean = False
        ' Doubling "]" keeps the name quoted as one identifier. Fill on a missing table throws
        ' rather than returning False.
        Dim sqlSel As String = "SELECT TOP 1 * FROM [" & tableName.Replace("]", "]]") & "]"
        Dim da As New SqlDataAdapter(sqlSel, dbCon)
        Dim ds As New DataSet
        da.Fill(ds, tableName)
        If ds.Tables.Count > 0 Then
            columnExists = ds.Tables(tableName).Columns.Contains(columnName)
        End If

        Return columnExists

    End Function

End Class
