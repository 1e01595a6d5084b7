' Executes a sequence of SQL statements over a single connection, one at a time in the given
' order, and sorts each statement into the success or failure list of the result. A connection
' that cannot be opened throws to the caller.
Option Explicit On
Option Strict On
Imports System.Data.SqlClient

Namespace CommonPlanBZP.Classes
Public Class SQLCommandBatchWorker
    Public Shared Function ExecuteSQLCommands(ByVal plisSQLCommands As IEnumerable(Of String)) As SQLCommandBatchWorkerResult
        Dim returnValue As New SQLCommandBatchWorkerResult

        Using connectionSQLClient As New SqlConnection(GlobalSettings.ConnectionString_SQLClient)
            connectionSQLClient.Open()

            For Each strSQLCommand In plisSQLCommands
                Using sqlCommand As New SqlCommand(strSQLCommand, connectionSQLClient)
                    ' A failing statement is recorded and skipped, so the later statements still
                    ' run. There is no transaction, so statements that already succeeded stay
                    ' applied.
                    Try
                        sqlCommand.ExecuteNonQuery()
                        returnValue.SuccessfulSQLCommands.Add(strSQLCommand)
                    Catch ex As Exception
                        returnValue.FailedSQLCommands.Add(strSQLCommand)
                    End Try
                End Using
            Next
        End Using

        Return returnValue
    End Function

End Class
End Namespace
