Imports System.Data.SqlClient
Imports SD = System.Data

Namespace Data
    ''' <summary>
    ''' Runs one parameterized statement on a new connection per call. The parameters are passed by name without
    ''' the "@"; Nothing goes to the database as NULL. (System.Data.SqlClient: the managed client that also runs
    ''' where Microsoft.Data.SqlClient's native part is missing.)
    ''' </summary>
    Friend Class SqlHelper

        Public Shared Function ExecuteQuery(pstrConnectionString As String, pstrSQL As String, pdicParams As Dictionary(Of String, Object)) As SD.DataTable
            Dim dtL As New SD.DataTable
            Using conL As New SqlConnection(pstrConnectionString), cmdL = CreateCommand(conL, pstrSQL, pdicParams), daL As New SqlDataAdapter(cmdL)
                daL.Fill(dtL)
            End Using
            Return dtL
        End Function

        Public Shared Function ExcecuteNonQuery(pstrConnectionString As String, pstrSQL As String, pdicParams As Dictionary(Of String, Object)) As Integer
            Using conL As New SqlConnection(pstrConnectionString), cmdL = CreateCommand(conL, pstrSQL, pdicParams)
                conL.Open()
                Return cmdL.ExecuteNonQuery()
            End Using
        End Function

        Private Shared Function CreateCommand(pCon As SqlConnection, pstrSQL As String, pdicParams As Dictionary(Of String, Object)) As SqlCommand
            Dim cmdL As New SqlCommand(pstrSQL, pCon)
            If pdicParams IsNot Nothing Then
                For Each kvp In pdicParams
                    cmdL.Parameters.AddWithValue("@" & kvp.Key, If(kvp.Value, DBNull.Value))
                Next
            End If
            Return cmdL
        End Function

    End Class
End Namespace
