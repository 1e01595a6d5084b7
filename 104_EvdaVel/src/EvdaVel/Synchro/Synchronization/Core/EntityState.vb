' States set by DetectChanges; SaveChanges acts on all but Unchanged.
Namespace EvdaVel.Synchro.Synchronization.Core

    Public Enum EntityState
        Unchanged
        Added
        Modified
        Deleted
    End Enum

End Namespace
