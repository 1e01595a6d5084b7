' Configures AutoMapper maps between Arbeitsfortschritt entities and their web models, and between
' the synchronizable wrappers that carry them. The wrapper maps pass Entity both to the
' constructor parameter pEntity and to the Entity property, so the nested entity is converted with
' the entity maps below. The web position list given at construction is the only outside data; it
' is read only when an entity is mapped to its web model, to fill ID_Position.
Namespace EvdaVel.Synchro.Mapping

    Public Class MappingProfile_Arbeitsfortschritt_WebArbeitsfortschritt
        Inherits AutoMapper.Profile

        ''' <summary>
        ''' The lambda on ID_Position reads this field each time a mapping runs; if several
        ''' positions match, the first in list order wins.
        ''' </summary>
        Private _WebPositionen As List(Of EvdaVel.Shared.Models.WebPosition)

        Public Sub New()
            ' With an empty list no position can match, so every ID_Position comes from a freshly
            ' created WebPosition.
            Me.New(New List(Of EvdaVel.Shared.Models.WebPosition))
        End Sub

        Public Sub New(plisWebPositionen As List(Of EvdaVel.Shared.Models.WebPosition))
            _WebPositionen = plisWebPositionen

            Configure()
        End Sub

        Private Sub Configure()
            ' Any Date to Date? member conversion in this profile goes through DateTimeConverter.
            CreateMap(Of Date, Date?)().ConvertUsing(New DateTimeConverter)


            ' SynchronizableArbeitsfortschritt ==> SynchronizableWebArbeitsfortschritt
            CreateMap(Of EvdaVel.Synchro.Synchronization.Synchronizables.SynchronizableArbeitsfortschritt, EvdaVel.Synchro.Synchronization.Synchronizables.SynchronizableWebArbeitsfortschritt)() _
                .ForCtorParam("pEntity", Sub(opt) opt.MapFrom(Function(src) src.Entity)) _
                .ForMember(Function(dest) dest.Entity, Sub(opt) opt.MapFrom(Function(src) src.Entity))


            ' SynchronizableWebArbeitsfortschritt ==> SynchronizableArbeitsfortschritt
            CreateMap(Of EvdaVel.Synchro.Synchronization.Synchronizables.SynchronizableWebArbeitsfortschritt, EvdaVel.Synchro.Synchronization.Synchronizables.SynchronizableArbeitsfortschritt)() _
                .ForCtorParam("pEntity", Sub(opt) opt.MapFrom(Function(src) src.Entity)) _
                .ForMember(Function(dest) dest.Entity, Sub(opt) opt.MapFrom(Function(src) src.Entity))


            ' Arbeitsfortschritt ==> WebArbeitsfortschritt
            CreateMap(Of Common.VB.Data.Entities.Arbeitsfortschritt, EvdaVel.Shared.Models.WebArbeitsfortschritt)() _
                .ForMember(Function(dest) dest.ID_Position,
                           Sub(opts)
                               ' A source whose PrjNr, Variante and PosSchluessel equal a listed
                               ' position's PrjNr, Variante and Schluessel gets that position's
                               ' ID_Position. Without a match, the If falls back to a new
                               ' WebPosition, so reading ID_Position does not hit Nothing. The
                               ' list is searched once for each mapped entity.
                               opts.MapFrom(Function(src) _
                                                    If((From wp In _WebPositionen Where wp.PrjNr = src.PrjNr AndAlso
                                                                                         wp.Variante = src.Variante AndAlso
                                                                                         wp.Schluessel = src.PosSchluessel).FirstOrDefault,
                                                       New EvdaVel.Shared.Models.WebPosition).ID_Position)
                           End Sub)


            ' WebArbeitsfortschritt ==> Arbeitsfortschritt
            CreateMap(Of EvdaVel.Shared.Models.WebArbeitsfortschritt, Common.VB.Data.Entities.Arbeitsfortschritt)()

        End Sub

    End Class

End Namespace
