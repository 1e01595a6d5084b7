' Adapts a web service client to the ISynchroRepo contract for position records, so
' synchronization code can insert, update and delete them remotely. Each operation clears the
' ByRef error message first, forwards the wrapped entity or id to the matching service call, and
' turns any exception into that message instead of rethrowing, so callers check the string rather
' than catching.
Imports EvdaVel.Shared.Interfaces
Imports EvdaVel.Synchro.Synchronization.Core
Imports EvdaVel.Synchro.Synchronization.Synchronizables

Namespace EvdaVel.Synchro.Synchronization.SynchroRepos

    Public Class WebPositionSynchroRepo
        Implements ISynchroRepo(Of SynchronizableWebPosition)
        ''' <summary>
        ''' Set only by the constructor and used by every operation.
        ''' </summary>
        Private _WebService As IEvdaVelServiceClient

        Public Sub New(pWebService As IEvdaVelServiceClient)
            _WebService = pWebService
        End Sub

        Public Sub Delete(pintId As Integer, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableWebPosition).Delete
            ' Cleared up front so an empty string after return means success and no earlier
            ' message carries over.
            prefstrErrMsg = ""

            Try
                _WebService.ProjektPositionenDelete(pintId)
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Sub

        Public Sub Insert(pSynchronizable As SynchronizableWebPosition, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableWebPosition).Insert
            prefstrErrMsg = ""

            Try
                _WebService.ProjektPositionenInsert(pSynchronizable.Entity)
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Sub

        Public Sub Update(pSynchronizable As SynchronizableWebPosition, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableWebPosition).Update
            prefstrErrMsg = ""

            Try
                _WebService.ProjektPositionenUpdate(pSynchronizable.Entity, Nothing)
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Sub
    End Class

End Namespace
