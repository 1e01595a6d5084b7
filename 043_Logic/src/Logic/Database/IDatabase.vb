Namespace Logic.Database
''' <summary>
''' Wrapper for executing Database statements
''' </summary>
Public Interface IDatabase

    ''' <summary>
    ''' Opens the connection to the Database
    ''' </summary>
    Function Connect(Optional pDatabase As String = "") As Boolean

    ''' <summary>
    ''' For Executing Non Query Statements EXECUTE ONLY NON-QUERY STATEMENTS HERE!
    ''' </summary>
    ''' <param name="pQuery">Non Query Statement</param>
    ''' <param name="pParameters">Parameter</param>
    Sub ExecuteNonQuery(pQuery As String, Optional pParameters As Dictionary(Of String, Object) = Nothing)
    ''' <summary>
    ''' GetDataTable returns rows and ExecuteScalar a single value; both take the same optional
    ''' parameter dictionary as ExecuteNonQuery.
    ''' </summary>
    Function GetDataTable(pQuery As String, Optional pParameters As Dictionary(Of String, Object) = Nothing) As DataTable
    Function ExecuteScalar(pQuery As String, Optional pParameters As Dictionary(Of String, Object) = Nothing) As Object

End Interface
End Namespace
