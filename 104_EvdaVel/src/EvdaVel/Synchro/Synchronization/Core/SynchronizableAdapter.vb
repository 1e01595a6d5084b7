' Base class for wrapping an entity so it can be synchronized. Derived classes supply the ID that
' SaveChanges deletes by, the UniqueIdentifier that DetectChanges pairs records on, and the two
' dates it compares. Entity is set only by the constructor.
Namespace EvdaVel.Synchro.Synchronization.Core

    Public MustInherit Class SynchronizableAdapter(Of TEntity)
        Implements ISynchronizable

        Public ReadOnly Property Entity As TEntity

        Public MustOverride ReadOnly Property ID As Integer Implements ISynchronizable.ID

        Public MustOverride ReadOnly Property UniqueIdentifier As String Implements ISynchronizable.UniqueIdentifier

        Public MustOverride ReadOnly Property ModificationDate As DateTime Implements ISynchronizable.ModificationDate

        Public MustOverride ReadOnly Property CreationDate As Date Implements ISynchronizable.CreationDate

        Protected Sub New(pEntity As TEntity)
            Me.Entity = pEntity
        End Sub
    End Class

End Namespace
