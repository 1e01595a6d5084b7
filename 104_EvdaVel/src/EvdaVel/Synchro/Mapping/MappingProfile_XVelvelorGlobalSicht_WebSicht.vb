' Configures AutoMapper maps in both directions between XVelvelorGlobalSicht and WebSicht. Every
' WebSicht this profile creates is stamped with the customer number passed to the constructor.
Imports AutoMapper

Imports EvdaVel.Shared.Models

Imports XEntitiesBase = Common.VB.Data.Entities

Namespace EvdaVel.Synchro.Mapping

    Public Class MappingProfile_XVelvelorGlobalSicht_WebSicht
        Inherits Profile

        Private _CodexKundenNr As String

        Public Sub New(pstrCodexKundenNr As String)
            _CodexKundenNr = pstrCodexKundenNr

            Configure()
        End Sub

        Private Sub Configure()
            CreateMap(Of DateTime, DateTime?).ConvertUsing(New DateTimeConverter())

            ' KundeNr is set while the WebSicht is constructed, before members are mapped; the
            ' reverse map sets nothing extra.
            CreateMap(Of XEntitiesBase.XVelvelorGlobalSicht, WebSicht).ConstructUsing(Function(src) New WebSicht() With {.KundeNr = _CodexKundenNr})
            CreateMap(Of WebSicht, XEntitiesBase.XVelvelorGlobalSicht)
        End Sub
    End Class

End Namespace
