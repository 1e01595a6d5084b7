Namespace EvdaVel.Synchro.Synchronization.Core
''' <summary>
''' Explicit values keep the numbers fixed; Unchanged is zero and thus the default.
''' </summary>
Public Enum EntityState

    ''' <summary>
    ''' Objekt ist unverändert.
    ''' </summary>
    Unchanged = 0
    ''' <summary>
    ''' Objekt wurde neu hinzugefügt.
    ''' </summary>
    Added = 1
    ''' <summary>
    ''' Objekt wurde gelöscht.
    ''' </summary>
    Deleted = 2
    ''' <summary>
    ''' Objekt wurde geändert.
    ''' </summary>
    Modified = 3

End Enum
End Namespace
