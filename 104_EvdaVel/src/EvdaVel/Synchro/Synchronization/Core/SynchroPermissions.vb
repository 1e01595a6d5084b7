' Bit flags for insert, update and delete on client or server, combined with Or.
Namespace EvdaVel.Synchro.Synchronization.Core
<Flags()>
Public Enum SynchroPermissions

    None = 0
    InsertOnClient = 1
    UpdateOnClient = 2
    DeleteOnClient = 4
    InsertOnServer = 8
    UpdateOnServer = 16
    DeleteOnServer = 32
    AllOnClient = (InsertOnClient Or UpdateOnClient Or DeleteOnClient)
    AllOnServer = (InsertOnServer Or UpdateOnServer Or DeleteOnServer)
    ''' <summary>
    ''' All is 63, with all six bits set.
    ''' </summary>
    All = (AllOnClient Or AllOnServer)

End Enum
End Namespace
