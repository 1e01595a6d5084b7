' Holds two lists that SQLCommandBatchWorker fills, putting each executed statement into exactly
' one of them. The lists exist from construction and are handed out by reference.
Namespace CommonPlanBZP.Classes
Public Class SQLCommandBatchWorkerResult
    Private _FailedSQLCommands As New List(Of String)
    Private _SuccessfulSQLCommands As New List(Of String)

    Public ReadOnly Property FailedSQLCommands As List(Of String)
        Get
            Return _FailedSQLCommands
        End Get
    End Property

    Public ReadOnly Property SuccessfulSQLCommands As List(Of String)
        Get
            Return _SuccessfulSQLCommands
        End Get
    End Property
End Class
End Namespace
