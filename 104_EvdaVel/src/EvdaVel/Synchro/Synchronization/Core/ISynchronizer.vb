' Contract with one parameterless Synchronize call that returns no result.
Namespace EvdaVel.Synchro.Synchronization.Core
Public Interface ISynchronizer

    Sub Synchronize()

End Interface
End Namespace
