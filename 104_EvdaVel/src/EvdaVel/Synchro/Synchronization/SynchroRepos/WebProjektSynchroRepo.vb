' Implements the same repository contract for project records against the web service, with the
' same error handling: each method clears the ByRef message and captures any exception text into
' it. Insert acts as an upsert: when the entity has a nonzero FirmenNr it first looks up an
' existing project by customer, project number and repair flag, and if one is found it takes that
' record's ID and updates instead of inserting.
Imports EvdaVel.Shared.Interfaces
Imports EvdaVel.Shared.Models
Imports EvdaVel.Synchro.Synchronization.Core
Imports EvdaVel.Synchro.Synchronization.Synchronizables

Namespace EvdaVel.Synchro.Synchronization.SynchroRepos

    Public Class WebProjektSynchroRepo
        Implements ISynchroRepo(Of SynchronizableWebProjekt)
        Private _WebService As IEvdaVelServiceClient

        Public Sub New(pWebService As IEvdaVelServiceClient)
            _WebService = pWebService
        End Sub

        Public Sub Delete(pintId As Integer, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableWebProjekt).Delete
            prefstrErrMsg = ""

            Try
                'Projekt Löschen (Da es in ZalnozaV1 kein Löschen gibt, jetzt auch tun)
                _WebService.ProjekteDelete(pintId)
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Sub


        Public Sub Insert(pSynchronizable As SynchronizableWebProjekt, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableWebProjekt).Insert
            prefstrErrMsg = ""

            Try

                Dim lWebProjektToUpdate As WebProjekt = Nothing

                ' A zero FirmenNr skips the lookup, so such an entity always goes straight to
                ' ProjekteInsert as a new project.
                If pSynchronizable.Entity.FirmenNr <> 0 Then
                    lWebProjektToUpdate = _WebService.ProjekteGetByPrjNr(pSynchronizable.Entity.KundeNr, 0, pSynchronizable.Entity.PrjNr, pSynchronizable.Entity.Reparatur)
                End If

                If IsNothing(lWebProjektToUpdate) = False Then
                    ' Copying the found ID onto the entity makes the update hit the existing
                    ' record rather than the entity's own ID.
                    pSynchronizable.Entity.ID_Projekt = lWebProjektToUpdate.ID_Projekt
                    _WebService.ProjekteUpdate(pSynchronizable.Entity, Nothing)
                Else
                    _WebService.ProjekteInsert(pSynchronizable.Entity)
                End If

            Catch ex As Exception
                ' An exception thrown by the lookup also ends up here, so neither insert nor
                ' update happens in that case.
                prefstrErrMsg = ex.Message
            End Try
        End Sub

        Public Sub Update(pSynchronizable As SynchronizableWebProjekt, ByRef prefstrErrMsg As String) Implements ISynchroRepo(Of SynchronizableWebProjekt).Update
            prefstrErrMsg = ""

            Try
                _WebService.ProjekteUpdate(pSynchronizable.Entity, Nothing)
            Catch ex As Exception
                prefstrErrMsg = ex.Message
            End Try
        End Sub
    End Class

End Namespace
