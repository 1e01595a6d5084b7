' Holds the two entry lists DetectChanges returns, one per side. Each list can be passed to
' SynchroDbContext.SaveChanges together with that side's repository.
Namespace EvdaVel.Synchro.Synchronization.Core
    Public Class SynchroChanges(Of TClientEntity, TServerEntity)

        Public ReadOnly Property ClientEntityEntries As List(Of EntityEntry(Of TClientEntity))

        Public ReadOnly Property ServerEntityEntries As List(Of EntityEntry(Of TServerEntity))

        ''' <summary>
        ''' The lists are stored as given, so changes made through them show here too.
        ''' </summary>
        Public Sub New(plisClientEntityEntries As List(Of EntityEntry(Of TClientEntity)), plisServerEntityEntries As List(Of EntityEntry(Of TServerEntity)))

            Me.ClientEntityEntries = plisClientEntityEntries
            Me.ServerEntityEntries = plisServerEntityEntries

        End Sub

    End Class

End Namespace
