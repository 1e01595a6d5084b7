' Configures AutoMapper maps in both directions between XEvdaVelArtikelLeistung and
' WebArtikelLeistung. Every WebArtikelLeistung this profile creates is stamped with the customer
' number given to the constructor.
Imports AutoMapper

Imports EvdaVel.Shared.Models

Imports XEntitiesBase = Common.VB.Data.Entities

Namespace EvdaVel.Synchro.Mapping

    Public Class MappingProfile_XEvdaVelArtikelLeistung_WebArtikelLeistung
        Inherits Profile

        Private _CodexKundenNr As String

        Public Sub New(pstrCodexKundenNr As String)
            _CodexKundenNr = pstrCodexKundenNr

            Configure()
        End Sub

        Private Sub Configure()
            CreateMap(Of DateTime, DateTime?).ConvertUsing(New DateTimeConverter())

            ' KundeNr is set as the web object is constructed, before its members are mapped; the
            ' reverse map below has no such step.
            CreateMap(Of XEntitiesBase.XEvdaVelArtikelLeistung, WebArtikelLeistung).ConstructUsing(Function(src) New WebArtikelLeistung() With {.KundeNr = _CodexKundenNr})
            CreateMap(Of WebArtikelLeistung, XEntitiesBase.XEvdaVelArtikelLeistung)
        End Sub
    End Class

End Namespace
