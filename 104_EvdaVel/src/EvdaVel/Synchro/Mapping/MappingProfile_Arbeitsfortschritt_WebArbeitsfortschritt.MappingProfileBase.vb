' Defines the AutoMapper member rules between the local Arbeitsfortschritt entity and the web
' WebArbeitsfortschritt model, in both directions. Only the position key is carried under a
' different name: PosSchluessel on the client becomes Vorgangsnummer on the web side, and the
' reverse. Members marked as ignored are left as the destination object already holds them.
Imports AutoMapper
Imports EvdaVel.Shared.Models

Namespace EvdaVel.Synchro.Mapping
Public Class MappingProfile_Arbeitsfortschritt_WebArbeitsfortschritt

    Inherits MappingProfileBase(Of Common.VB.Data.Entities.Arbeitsfortschritt, WebArbeitsfortschritt)
    Implements IMappingProfile(Of Common.VB.Data.Entities.Arbeitsfortschritt, WebArbeitsfortschritt)

    ''' <summary>
    ''' Position list passed in by the synchronizer, which loads it from the web service for the
    ''' current project.
    ''' </summary>
    Private _WebPositionen As List(Of WebPosition)

    Public Sub New(pWebPositionen As List(Of WebPosition))
        Me._WebPositionen = pWebPositionen
    End Sub

    Protected Overrides Sub Configure()
        MyBase.Configure()
    End Sub

    ''' <summary>
    ''' Each forward mapping starts from a fresh web model, so ignored members keep whatever a new
    ''' WebArbeitsfortschritt holds.
    ''' </summary>
    Protected Overrides Function CreateDestination(source As Common.VB.Data.Entities.Arbeitsfortschritt) As WebArbeitsfortschritt
        Return New WebArbeitsfortschritt()
    End Function

    Protected Overrides Sub ConfigureMapExpression(indexMap As IMappingExpression(Of Common.VB.Data.Entities.Arbeitsfortschritt, WebArbeitsfortschritt))
        ' The identifier and project members of the web model, and Variante, are not set from the
        ' client entity.
        indexMap.ForMember(Function(dest) dest.Firmenstichwort, Sub(o) o.Ignore())
        indexMap.ForMember(Function(dest) dest.ID_Arbeitsfortschritt, Sub(o) o.Ignore())
        indexMap.ForMember(Function(dest) dest.ID_Form, Sub(o) o.Ignore())
        indexMap.ForMember(Function(dest) dest.ID_Position, Sub(o) o.Ignore())
        indexMap.ForMember(Function(dest) dest.ID_Projekt, Sub(o) o.Ignore())
        indexMap.ForMember(Function(dest) dest.TypeDescriptor, Sub(o) o.Ignore())
        indexMap.ForMember(Function(dest) dest.Variante, Sub(o) o.Ignore())
        ' Example: a client PosSchluessel of "12.3" becomes Vorgangsnummer "12.3" on the web
        ' model.
        indexMap.ForMember(Function(dest) dest.Vorgangsnummer, Sub(o) o.MapFrom(Function(src) src.PosSchluessel))

    End Sub

    Protected Overrides Sub EstablishReverseMap(indexMap As IMappingExpression(Of WebArbeitsfortschritt, Common.VB.Data.Entities.Arbeitsfortschritt))
        ' The reverse direction leaves the client-only LAW_ columns, MA_ID and RowId alone, so a
        ' client object that web data is mapped onto keeps its own values.
        indexMap.ForMember(Function(dest) dest.LAW_PrjNr, Sub(o) o.Ignore())
        indexMap.ForMember(Function(dest) dest.LAW_Reihenfolge, Sub(o) o.Ignore())
        indexMap.ForMember(Function(dest) dest.LAW_Variante, Sub(o) o.Ignore())
        indexMap.ForMember(Function(dest) dest.MA_ID, Sub(o) o.Ignore())
        ' Mirrors the forward rule, so the position key is unchanged after a round trip.
        indexMap.ForMember(Function(dest) dest.PosSchluessel, Sub(o) o.MapFrom(Function(src) src.Vorgangsnummer))
        indexMap.ForMember(Function(dest) dest.RowId, Sub(o) o.Ignore())
    End Sub

    Protected Overrides Sub EstablishReverseMapping(mc As IMapperConfigurationExpression)
        MyBase.EstablishReverseMapping(mc)
    End Sub


End Class
End Namespace
