' Decides, for one client list and one server list of the same records, which rows each side must
' add, delete or overwrite. Records are paired by UniqueIdentifier. The last synchronization time
' separates records created since then from records the other side removed, and for paired records
' the newer ModificationDate wins. Values are copied between the two entity types by an AutoMapper
' mapper built lazily from the profile given to the constructor, and the returned entry lists are
' what SynchroDbContext.SaveChanges writes per side.
Imports EvdaVel.Synchro.Synchronization.Core

Imports AutoMapper

Namespace EvdaVel.Synchro.Synchronization.Core

    Public Class SynchroChangeTracker(Of TClientEntity As {Class, ISynchronizable}, TServerEntity As {Class, ISynchronizable})

        Private _Mapper As IMapper
        Private _MappingProfile As Profile

        ''' <summary>
        ''' The mapper is built on first access, from the constructor's profile. That profile must
        ''' map in both directions, as the mapping profiles here do.
        ''' </summary>
        Private ReadOnly Property Mapper As IMapper
            Get
                If IsNothing(_Mapper) Then
                    Dim config As New MapperConfiguration(Sub(cfg)

                                                              cfg.AddProfile(_MappingProfile)

                                                          End Sub)
                    _Mapper = config.CreateMapper()
                End If
                Return _Mapper
            End Get
        End Property

        Public Sub New(pMappingProfile As Profile)
            _MappingProfile = pMappingProfile
        End Sub

        Public Function DetectChanges(plisClientEntities As List(Of TClientEntity), plisServerEntities As List(Of TServerEntity), pdatLastClientSynchronization As DateTime?) As SynchroChanges(Of TClientEntity, TServerEntity)
            Dim lisUpdateInServerEntityEntry As New List(Of EntityEntry(Of TServerEntity))
            ' Every incoming entity starts as an Unchanged entry. The entries hold the same
            ' objects, so later in-place mapping also alters the caller's entities, and the
            ' identity lookups below find these wrappers.
            plisServerEntities.ToList().ForEach(Sub(se) lisUpdateInServerEntityEntry.Add(New EntityEntry(Of TServerEntity)(se)))
            Dim lisUpdateInClientEntityEntry As New List(Of EntityEntry(Of TClientEntity))
            plisClientEntities.ToList().ForEach(Sub(ce) lisUpdateInClientEntityEntry.Add(New EntityEntry(Of TClientEntity)(ce)))

            'Server and missing in Client
            'check new records in server
            For Each serverEntity In plisServerEntities

                ' String.Equals is ordinal and case-sensitive; with duplicate identifiers, only
                ' the first client match pairs up.
                Dim clientEntity As TClientEntity = plisClientEntities.FirstOrDefault(Function(ce) String.Equals(ce.UniqueIdentifier, serverEntity.UniqueIdentifier))

                If IsNothing(clientEntity) Then

                    ' Example: with the last sync at 10:00, a server-only record created at 11:00
                    ' is new and is copied to the client as Added. One created at 09:00 already
                    ' existed at the last sync, so the client removed it and the server row is
                    ' marked Deleted. Without a last sync date, every unmatched record counts as
                    ' new.
                    If (Not pdatLastClientSynchronization.HasValue OrElse serverEntity.CreationDate > pdatLastClientSynchronization.Value) Then

                        Dim newClientEntity As TClientEntity = Mapper.Map(Of TClientEntity)(serverEntity)
                        lisUpdateInClientEntityEntry.Add(New EntityEntry(Of TClientEntity)(newClientEntity, EntityState.Added))

                    Else
                        'Deleted in client
                        Dim foundServerEntryEntry As EntityEntry(Of TServerEntity) = lisUpdateInServerEntityEntry.FirstOrDefault(Function(se) se.Entity Is serverEntity)
                        foundServerEntryEntry.EntityState = EntityState.Deleted
                    End If

                End If

            Next

            'Client and missing in Server
            'check new records in client
            For Each clientEntity In plisClientEntities

                ' This pass mirrors the first: a client-only record is either added to the server
                ' or, if it is older than the last sync, deleted from the client.
                Dim serverEntity As TServerEntity = plisServerEntities.FirstOrDefault(Function(se) String.Equals(se.UniqueIdentifier, clientEntity.UniqueIdentifier))
                If IsNothing(serverEntity) Then

                    If (Not pdatLastClientSynchronization.HasValue OrElse clientEntity.CreationDate > pdatLastClientSynchronization) Then
                        Dim newServerEntity As TServerEntity = Mapper.Map(Of TServerEntity)(clientEntity)
                        lisUpdateInServerEntityEntry.Add(New EntityEntry(Of TServerEntity)(newServerEntity, EntityState.Added))
                    Else
                        'Deleted in server
                        Dim foundClientEntryEntry As EntityEntry(Of TClientEntity) = lisUpdateInClientEntityEntry.FirstOrDefault(Function(ce) ce.Entity Is clientEntity)
                        foundClientEntryEntry.EntityState = EntityState.Deleted
                    End If

                End If

            Next

            'Client and Server exists
            For Each serverEntity In plisServerEntities

                Dim clientEntity As TClientEntity = plisClientEntities.FirstOrDefault(Function(ce) String.Equals(ce.UniqueIdentifier, serverEntity.UniqueIdentifier))
                If Not IsNothing(clientEntity) Then

                    ' Equal dates leave both sides Unchanged. Otherwise the newer side's values
                    ' are mapped in place onto the other object, and only the older side's entry
                    ' becomes Modified.
                    If Not (serverEntity.ModificationDate = clientEntity.ModificationDate) Then

                        If (serverEntity.ModificationDate > clientEntity.ModificationDate) Then
                            Dim foundClientEntityEntry As EntityEntry(Of TClientEntity) = lisUpdateInClientEntityEntry.FirstOrDefault(Function(ce) ce.Entity Is clientEntity)

                            'update client entity values with server's values
                            Mapper.Map(Of TServerEntity, TClientEntity)(serverEntity, clientEntity)

                            foundClientEntityEntry.EntityState = EntityState.Modified
                        Else
                            Dim foundServerEntityEntry As EntityEntry(Of TServerEntity) = lisUpdateInServerEntityEntry.FirstOrDefault(Function(se) se.Entity Is serverEntity)

                            'update server entity values with client's values
                            Mapper.Map(Of TClientEntity, TServerEntity)(clientEntity, serverEntity)

                            foundServerEntityEntry.EntityState = EntityState.Modified
                        End If

                    End If

                End If

            Next

            Return New SynchroChanges(Of TClientEntity, TServerEntity)(lisUpdateInClientEntityEntry, lisUpdateInServerEntityEntry)

        End Function

    End Class

End Namespace
