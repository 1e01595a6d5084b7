' Configures AutoMapper maps in both directions between project positions and web positions, and
' between their synchronizable wrappers. The constructor stores the web projects, customer number
' and company number before calling Configure, because the position map's lambdas read these
' fields on every mapping.
Imports System.Collections.Generic
Imports AutoMapper
Imports Common.VB.Data.Entities
Imports EvdaVel.Shared.Models
Imports EvdaVel.Synchro.Synchronization.Synchronizables

Namespace EvdaVel.Synchro.Mapping
    ''' <summary>
    ''' Enthält das Mapping zwischen ProjektPosition und WebPosition.
    ''' </summary>
    Public Class MappingProfile_ProjektPosition_WebPosition
        Inherits Profile

        Private _CodexKundenNr As String
        Private _FirmenNr As Integer
        Private _WebProjekte As List(Of WebProjekt)

        Public Sub New(plisWebProjekte As List(Of WebProjekt), pstrCodexKundenNr As String, pintFirmenNr As System.Int32)
            _WebProjekte = plisWebProjekte
            _CodexKundenNr = pstrCodexKundenNr
            _FirmenNr = pintFirmenNr

            Configure()
        End Sub

        Private Sub Configure()

            Me.CreateMap(Of DateTime, Nullable(Of DateTime))().ConvertUsing(New DateTimeConverter())

            ' Each wrapper is built from the source's Entity through the "pEntity" constructor
            ' argument, and Entity is mapped again as a member, so the entity maps below apply.
            Me.CreateMap(Of SynchronizableProjektPosition, SynchronizableWebPosition)() _
                .ForCtorParam("pEntity", Sub(opt) opt.MapFrom(Function(src As SynchronizableProjektPosition) src.Entity)) _
                .ForMember(Function(dest As SynchronizableWebPosition) dest.Entity, Sub(opt) opt.MapFrom(Function(src As SynchronizableProjektPosition) src.Entity))

            Me.CreateMap(Of SynchronizableWebPosition, SynchronizableProjektPosition)() _
                .ForCtorParam("pEntity", Sub(opt) opt.MapFrom(Function(src As SynchronizableWebPosition) src.Entity)) _
                .ForMember(Function(dest As SynchronizableProjektPosition) dest.Entity, Sub(opt) opt.MapFrom(Function(src As SynchronizableWebPosition) src.Entity))

            ' ID_Projekt comes from the first web project whose PrjNr equals the source's PrjNr by
            ' ordinal comparison. With no match, a new WebProjekt supplies its default ID_Projekt.
            Me.CreateMap(Of ProjektPosition, WebPosition)() _
        .ConstructUsing(Function(src As ProjektPosition) New WebPosition With {.KundeNr = _CodexKundenNr, .FirmenNr = _FirmenNr}) _
        .ForMember(Function(dest As WebPosition) dest.ID_Projekt, Sub(opts) opts.MapFrom(Function(src As ProjektPosition) If(_WebProjekte.FirstOrDefault(Function(wp) String.Equals(wp.PrjNr, src.PrjNr)), New WebProjekt()).ID_Projekt))

            ' Only matching member names apply here, with no project lookup.
            Me.CreateMap(Of WebPosition, ProjektPosition)()
        End Sub


    End Class

End Namespace
