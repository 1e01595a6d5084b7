' Runs one synchronization pass between a client store and a server store for one entity pair.
' Synchronize asks the subclass for both entity lists and a mapping profile, and a change tracker
' compares them against the last synchronization date. The detected entries are then split into
' those the configured permissions allow and those they forbid. Forbidden real changes are only
' logged, while allowed ones are written through the subclass repositories, client side first, and
' logged after the save. Subclasses supply data and repositories through the MustOverride hooks
' and do not drive the sequence themselves.
Imports AutoMapper
Namespace EvdaVel.Synchro.Synchronization.Core
Public MustInherit Class SynchronizerBase(Of TClientEntity As {Class, ISynchronizable}, TServerEntity As {Class, ISynchronizable})
    Implements ISynchronizer

    ''' <summary>
    ''' Timestamp of the previous run, possibly Nothing; it is passed unchanged to the change
    ''' tracker.
    ''' </summary>
    Private _LastSynchroDate As Date?
    ''' <summary>
    ''' Flag set that decides which kind of change may be applied on which side.
    ''' </summary>
    Private _SynchroPermissions As SynchroPermissions


    Protected ReadOnly Property LastSynchroDate As Date?
        Get
            Return Me._LastSynchroDate
        End Get
    End Property

    Protected ReadOnly Property SynchroPermissions As SynchroPermissions
        Get
            Return Me._SynchroPermissions
        End Get
    End Property


    ''' <summary>
    ''' Both values are fixed for the lifetime of the instance, because there are no setters.
    ''' </summary>
    Protected Sub New(pdatLastSynchroDate As Date?, penuSynchroPermissions As SynchroPermissions)

        Me._LastSynchroDate = pdatLastSynchroDate
        Me._SynchroPermissions = penuSynchroPermissions

    End Sub

    ''' <summary>
    ''' The hook call order matters to subclasses with lazy state: client entities first, then
    ''' server entities, then the mapping profile.
    ''' </summary>
    Private Function DetectChanges() As SynchroChanges(Of TClientEntity, TServerEntity)
        Dim liClientEntities As List(Of TClientEntity) = Me.GetClientEntities()
        Dim liServerEntities As List(Of TServerEntity) = Me.GetServerEntities()
        Dim mappingProfile As Profile = Me.GetMappingProfile()
        Dim changeTracker As SynchroChangeTracker(Of TClientEntity, TServerEntity) = New SynchroChangeTracker(Of TClientEntity, TServerEntity)(mappingProfile)
        Dim changes As SynchroChanges(Of TClientEntity, TServerEntity) = changeTracker.DetectChanges(liClientEntities, liServerEntities, Me.LastSynchroDate)

        Return changes

    End Function

    ''' <summary>
    ''' Subclass hooks: the entity lists are read once per Synchronize call, and the repositories
    ''' once per save.
    ''' </summary>
    Protected MustOverride Function GetClientEntities() As List(Of TClientEntity)

    Protected MustOverride Function GetClientRepo() As ISynchroRepo(Of TClientEntity)

    Protected MustOverride Function GetMappingProfile() As Profile

    Protected MustOverride Function GetServerEntities() As List(Of TServerEntity)

    Protected MustOverride Function GetServerRepo() As ISynchroRepo(Of TServerEntity)


    ''' <summary>
    ''' Each side gets its own new context on every call, and if the client save throws, the server
    ''' save never runs.
    ''' </summary>
    Private Sub SaveChanges(plisClientEntityEntries As List(Of EntityEntry(Of TClientEntity)), plisServerEntityEntries As List(Of EntityEntry(Of TServerEntity)))
        Dim clientRepo As ISynchroRepo(Of TClientEntity) = Me.GetClientRepo()
        Dim clientContext As SynchroDbContext(Of TClientEntity) = New SynchroDbContext(Of TClientEntity)()
        clientContext.SaveChanges(plisClientEntityEntries, clientRepo)

        Dim serverRepo As ISynchroRepo(Of TServerEntity) = Me.GetServerRepo()
        Dim serverContext As SynchroDbContext(Of TServerEntity) = New SynchroDbContext(Of TServerEntity)()
        serverContext.SaveChanges(plisServerEntityEntries, serverRepo)

    End Sub

    ''' <summary>
    ''' Entry point; every call detects changes again from scratch.
    ''' </summary>
    Public Sub Synchronize() Implements ISynchronizer.Synchronize
        Dim changes As SynchroChanges(Of TClientEntity, TServerEntity) = Me.DetectChanges()
        ' In VB, And binds tighter than Or, so an entry passes only when its state matches the
        ' permission for that state, and Unchanged entries never pass. Example: with
        ' InsertOnClient and UpdateOnClient set, a client Deleted entry is dropped here and
        ' reported below.
        Dim clientEntitiesWithPermission As List(Of EntityEntry(Of TClientEntity)) = changes.ClientEntityEntries.Where(Function(ee) ee.EntityState = EntityState.Added And Me.SynchroPermissions.HasFlag(SynchroPermissions.InsertOnClient) Or ee.EntityState = EntityState.Modified And Me.SynchroPermissions.HasFlag(SynchroPermissions.UpdateOnClient) Or ee.EntityState = EntityState.Deleted And Me.SynchroPermissions.HasFlag(SynchroPermissions.DeleteOnClient)).ToList()
        Dim serverEntitiesWithPermission As List(Of EntityEntry(Of TServerEntity)) = changes.ServerEntityEntries.Where(Function(ee) ee.EntityState = EntityState.Added And Me.SynchroPermissions.HasFlag(SynchroPermissions.InsertOnServer) Or ee.EntityState = EntityState.Modified And Me.SynchroPermissions.HasFlag(SynchroPermissions.UpdateOnServer) Or ee.EntityState = EntityState.Deleted And Me.SynchroPermissions.HasFlag(SynchroPermissions.DeleteOnServer)).ToList()

        ' Entries not allowed above, minus the Unchanged ones, are the refused changes; Except
        ' also removes duplicates.
        Dim clientEntitiesWithoutPermission As List(Of EntityEntry(Of TClientEntity)) = changes.ClientEntityEntries.Except(clientEntitiesWithPermission).Where(Function(ee) ee.EntityState <> EntityState.Unchanged).ToList()

        ' Refused changes are only written to the log at Information level, and nothing is saved
        ' for them.
        If clientEntitiesWithoutPermission.Count > 0 Then

            Common.VB.Classes.Logging.Logger.WriteEntry(
                $"{Me.GetType().Name}.Synchronize: Folgende Änderungen wurden zwar auf dem Client erkannt, aber auf Grund fehlender Berechtigungen nicht ausgeführt:" & vbCrLf &
                $"Berechtigungen (SynchroPermissions): {Me.SynchroPermissions.ToString()}" & vbCrLf & vbCrLf &
                $"Nicht ausgeführte Client-Änderungen:" & vbCrLf &
                String.Join(vbCrLf, From ce As EntityEntry(Of TClientEntity) In clientEntitiesWithoutPermission Select $"{ce.EntityState.ToString()}: {ce.Entity.UniqueIdentifier}"),
                TraceEventType.Information, ""
            )
        End If

        ' Same split for the server side, using the server permission flags.
        Dim serverEntitiesWithoutPermission As List(Of EntityEntry(Of TServerEntity)) = changes.ServerEntityEntries.Except(serverEntitiesWithPermission).Where(Function(ee) ee.EntityState <> EntityState.Unchanged).ToList()
        If serverEntitiesWithoutPermission.Count > 0 Then

            Common.VB.Classes.Logging.Logger.WriteEntry(
                $"{Me.GetType().Name}.Synchronize: Folgende Änderungen wurden zwar auf dem Server erkannt, aber auf Grund fehlender Berechtigungen nicht ausgeführt:" & vbCrLf &
                $"Berechtigungen (SynchroPermissions): {Me.SynchroPermissions.ToString()}" & vbCrLf & vbCrLf &
                $"Nicht ausgeführte Server-Änderungen:" & vbCrLf &
                String.Join(vbCrLf, From ce As EntityEntry(Of TServerEntity) In serverEntitiesWithoutPermission Select $"{ce.EntityState.ToString()}: {ce.Entity.UniqueIdentifier}"),
                TraceEventType.Information, ""
            )
        End If

        ' Only permitted entries reach the repositories.
        Me.SaveChanges(clientEntitiesWithPermission, serverEntitiesWithPermission)

        ' Success is logged only after SaveChanges returns, so a failed save leaves no
        ' executed-changes entry.
        If clientEntitiesWithPermission.Count > 0 Then
            Common.VB.Classes.Logging.Logger.WriteEntry($"{Me.GetType().Name}.Synchronize: Folgende Änderungen wurden auf dem Client ausgeführt:" & vbCrLf & String.Join(vbCrLf, From ce As EntityEntry(Of TClientEntity) In clientEntitiesWithPermission Select $"{ce.EntityState.ToString()}: {ce.Entity.UniqueIdentifier}"), TraceEventType.Information, "")
        End If

        If serverEntitiesWithPermission.Count > 0 Then
            Common.VB.Classes.Logging.Logger.WriteEntry($"{Me.GetType().Name}.Synchronize: Folgende Änderungen wurden auf dem Server ausgeführt:" & vbCrLf & String.Join(vbCrLf, From ce As EntityEntry(Of TServerEntity) In serverEntitiesWithPermission Select $"{ce.EntityState.ToString()}: {ce.Entity.UniqueIdentifier}"), TraceEventType.Information, "")
        End If

    End Sub


End Class
End Namespace
