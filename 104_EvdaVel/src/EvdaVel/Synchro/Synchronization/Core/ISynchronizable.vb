' Read-only ID, unique identifier and timestamps required of every entity an ISynchroRepo handles.
Namespace EvdaVel.Synchro.Synchronization.Core
Public Interface ISynchronizable

    ReadOnly Property CreationDate As Date
    ReadOnly Property ID As Integer
    ReadOnly Property ModificationDate As Date
    ReadOnly Property UniqueIdentifier As String

End Interface
End Namespace
