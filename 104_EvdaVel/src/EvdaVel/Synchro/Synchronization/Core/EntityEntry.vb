' Pairs an entity with the state DetectChanges assigns to it. The one-argument constructor starts
' it as Unchanged, which SaveChanges skips.
Imports EvdaVel.Synchro.Synchronization.Core

Namespace EvdaVel.Synchro.Synchronization.Core

    Public Class EntityEntry(Of TEntity)

        Public Property Entity As TEntity
        Public Property EntityState As EntityState

        Public Sub New(pEntity As TEntity)
            Me.New(pEntity, EntityState.Unchanged)
        End Sub

        Public Sub New(pEntity As TEntity, penuEntityState As EntityState)
            Me.Entity = pEntity
            Me.EntityState = penuEntityState
        End Sub

    End Class

End Namespace
