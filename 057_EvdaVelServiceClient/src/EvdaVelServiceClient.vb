' Forwards each IEvdaVelServiceClient call to one EvdaVelService instance that is created the
' first time it is needed. The Mapper singleton converts between the shared model types and the
' service's entity types. Every public method first asks INetConHelper whether a connection is
' available and throws before any mapping or service access if it is not. Writes map the incoming
' model to an entity and then call the service, while reads call the service and map the returned
' entities back. List reads return a new empty list when mapping yields Nothing, and optional
' filter or app-code lists are replaced by empty lists, so the service never receives Nothing for
' those arguments.
Imports EvdaVel.Service
Imports EvdaVel.ServiceClient.Classes
Imports EvdaVel.ServiceClient.Mapping
Imports Common.VB.Classes

''' <summary>
''' Client-side wrapper that implements IEvdaVelServiceClient on top of EvdaVelService. Each
''' method follows the same steps: check the connection, map shared models to service entities (or
''' the reverse), then make one service call. Results and arguments cross the boundary only as
''' [Shared].Models types, so callers never see the service entity classes.
''' </summary>
Public Class EvdaVelServiceClient
    Implements EvdaVel.Shared.Interfaces.IEvdaVelServiceClient

    ''' <summary>
    ''' Backing field for the EvdaVelService property. It stays Nothing until the first method that
    ''' passes the connection check reads the property, and nothing in this class resets it
    ''' afterwards.
    ''' </summary>
    Private _EvdaVelService As EvdaVelService
    ''' <summary>
    ''' Creates the service on first read, using the web server connection string current at that
    ''' moment. The instance is then cached, so a later change to
    ''' ConnectionSettings.WebServerConnectionString has no effect on an existing client object.
    ''' Every method here goes through this property rather than the field, which is what makes the
    ''' creation happen on demand.
    ''' </summary>
    Private ReadOnly Property EvdaVelService As EvdaVelService
        Get
            ' Only the first read after construction takes this branch. Later reads return the
            ' cached instance unchanged.
            If IsNothing(_EvdaVelService) Then
                _EvdaVelService = New EvdaVelService(ConnectionSettings.WebServerConnectionString)
            End If
            Return _EvdaVelService
        End Get
    End Property

#Region "Arbeitsfortschritt"
    ''' <summary>
    ''' Deletes one Arbeitsfortschritt by its ID. The integer is passed through unchanged, and no
    ''' range check is done here, so 0 or negative IDs reach the service as they are.
    ''' </summary>
    Public Sub ArbeitsfortschritteDelete(pintArbeitsfortschrittID As Integer) Implements [Shared].Interfaces.IEvdaVelServiceClient.ArbeitsfortschritteDelete
        ' The check runs before the EvdaVelService property is read. With no connection, a first
        ' call therefore throws without ever creating the service. Callers receive a plain
        ' Exception with a fixed message, not a more specific exception type, so catch blocks
        ' cannot tell this case apart by type.
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.ArbeitsfortschritteDelete(pintArbeitsfortschrittID)
    End Sub

    ''' <summary>
    ''' Both keys go to the service unchanged. The customer number string is not tested for Nothing
    ''' or empty here, so any handling of such values happens in the service.
    ''' </summary>
    Public Sub ArbeitsfortschritteDeleteByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) Implements [Shared].Interfaces.IEvdaVelServiceClient.ArbeitsfortschritteDeleteByFirmenNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.ArbeitsfortschritteDeleteByFirmenNr(pstrCodexKundenNr, pintFirmenNr)
    End Sub

    ''' <summary>
    ''' Reads the Arbeitsfortschritt records for one customer number and FirmenNr pair, then maps
    ''' the returned entities to shared models in a single Map call on the whole list.
    ''' </summary>
    Public Function ArbeitsfortschritteGetListByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) As List(Of [Shared].Models.WebArbeitsfortschritt) Implements [Shared].Interfaces.IEvdaVelServiceClient.ArbeitsfortschritteGetListByFirmenNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.ArbeitsfortschritteGetListByFirmenNr(pstrCodexKundenNr, pintFirmenNr)
        ' If the mapping yields Nothing, a new empty list is returned instead. Because of this,
        ' callers of this and every other list-returning read in this class can iterate the result
        ' without a Nothing check.
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebArbeitsfortschritt))(entities), New List(Of [Shared].Models.WebArbeitsfortschritt))
    End Function

    ''' <summary>
    ''' Same flow as the FirmenNr variant above, but keyed only by the project ID.
    ''' </summary>
    Public Function ArbeitsfortschritteGetListByProjektID(pintProjektID As Integer) As List(Of [Shared].Models.WebArbeitsfortschritt) Implements [Shared].Interfaces.IEvdaVelServiceClient.ArbeitsfortschritteGetListByProjektID
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.ArbeitsfortschritteGetListByProjektID(pintProjektID)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebArbeitsfortschritt))(entities), New List(Of [Shared].Models.WebArbeitsfortschritt))
    End Function

    ''' <summary>
    ''' The model is mapped to a service entity before the service is called, so a mapping failure
    ''' aborts the insert before anything is sent. The argument is passed to the mapper without a
    ''' Nothing check.
    ''' </summary>
    Public Sub ArbeitsfortschritteInsert(pArbeitsfortschritt As [Shared].Models.WebArbeitsfortschritt) Implements [Shared].Interfaces.IEvdaVelServiceClient.ArbeitsfortschritteInsert
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebArbeitsfortschritt)(pArbeitsfortschritt)
        EvdaVelService.ArbeitsfortschritteInsert(entity)
    End Sub

    ''' <summary>
    ''' The update takes an optional properties filter. Its entries are interpreted by
    ''' EvdaVelService.ArbeitsfortschritteUpdate, not by this method.
    ''' </summary>
    Public Sub ArbeitsfortschritteUpdate(pArbeitsfortschritt As [Shared].Models.WebArbeitsfortschritt, Optional plisPropertiesFilter As List(Of String) = Nothing) Implements [Shared].Interfaces.IEvdaVelServiceClient.ArbeitsfortschritteUpdate
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        ' A Nothing filter becomes an empty list, so the service always receives a list object.
        ' When the caller does supply a list, that same instance is passed on, not a copy.
        Dim lisPropertiesFilter = If(plisPropertiesFilter, New List(Of String))
        ' Mapping happens after the filter is resolved but before the service call. If mapping
        ' fails, no update is sent.
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebArbeitsfortschritt)(pArbeitsfortschritt)
        EvdaVelService.ArbeitsfortschritteUpdate(entity, lisPropertiesFilter)
    End Sub

#End Region

#Region "Arbeitsnotiz"
    ''' <summary>
    ''' The count comes back as an Integer and crosses the boundary unchanged, so no mapping step is
    ''' needed.
    ''' </summary>
    Public Function ArbeitsnotizGetCountByProjektID(pintProjektID As Integer) As Integer Implements [Shared].Interfaces.IEvdaVelServiceClient.ArbeitsnotizGetCountByProjektID
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Return EvdaVelService.ArbeitsnotizGetCountByProjektID(pintProjektID)
    End Function
#End Region

#Region "Artikel Leistungen"
    ''' <summary>
    ''' Deletes by four keys at once. pstrPosArt and pstrGruppe are passed through exactly as given,
    ''' with no trimming or case change here.
    ''' </summary>
    Public Sub ArtikelLeistungDeleteByFirmenNrPosArtGruppe(pstrCodexKundenNr As String, pintFirmenNr As Integer, pstrPosArt As String, pstrGruppe As String) Implements [Shared].Interfaces.IEvdaVelServiceClient.ArtikelLeistungDeleteByFirmenNrPosArtGruppe
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.ArtikelLeistungDeleteByFirmenNrPosArtGruppe(pstrCodexKundenNr, pintFirmenNr, pstrPosArt, pstrGruppe)
    End Sub
    ''' <summary>
    ''' Inserts a single WebArtikelLeistung through the usual map-then-call sequence.
    ''' </summary>
    Public Sub ArtikelLeistungInsert(pArtikelLeistung As [Shared].Models.WebArtikelLeistung) Implements [Shared].Interfaces.IEvdaVelServiceClient.ArtikelLeistungInsert
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebArtikelLeistung)(pArtikelLeistung)
        EvdaVelService.ArtikelLeistungInsert(entity)
    End Sub

    ''' <summary>
    ''' Maps the whole list in one Map call and sends it to the service in a single call rather than
    ''' inserting item by item. plisArtikelLeistungen is not checked for Nothing here, so that case
    ''' is handled by the mapper and the service.
    ''' </summary>
    Public Sub ArtikelLeistungInsertList(plisArtikelLeistungen As List(Of [Shared].Models.WebArtikelLeistung)) Implements [Shared].Interfaces.IEvdaVelServiceClient.ArtikelLeistungInsertList
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = Mapper.Instance.Map(Of List(Of EvdaVel.Service.Data.Entities.WebArtikelLeistung))(plisArtikelLeistungen)
        EvdaVelService.ArtikelLeistungInsertList(entities)
    End Sub
#End Region

#Region "Bilder"
    ''' <summary>
    ''' The integer from the service is returned as is.
    ''' </summary>
    Public Function BilderGetCountByProjektID(pintProjektID As Integer) As Integer Implements [Shared].Interfaces.IEvdaVelServiceClient.BilderGetCountByProjektID
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Return EvdaVelService.BilderGetCountByProjektID(pintProjektID)
    End Function
#End Region

#Region "Dokumente"
    ''' <summary>
    ''' Same as the other count methods: the connection check, then one service call whose integer
    ''' result is returned directly.
    ''' </summary>
    Public Function DokumenteGetCountByProjektID(pintProjektID As Integer) As Integer Implements [Shared].Interfaces.IEvdaVelServiceClient.DokumenteGetCountByProjektID
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Return EvdaVelService.DokumenteGetCountByProjektID(pintProjektID)
    End Function

    ''' <summary>
    ''' pbolAktualisierung is forwarded unchanged as a second criterion next to the project ID. The
    ''' counting rule behind it is defined by the service.
    ''' </summary>
    Public Function DokumenteGetCountByProjektIDAktualisierung(pintProjektID As Integer, pbolAktualisierung As Boolean) As Integer Implements [Shared].Interfaces.IEvdaVelServiceClient.DokumenteGetCountByProjektIDAktualisierung
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Return EvdaVelService.DokumenteGetCountByProjektIDAktualisierung(pintProjektID, pbolAktualisierung)
    End Function
#End Region

#Region "Geraet Mitarbeiter"
    ''' <summary>
    ''' Scoped only by the customer number. GeraetMitarbeiterDeleteByFirmenNr below additionally
    ''' restricts the delete by pintFirmenNr.
    ''' </summary>
    Public Sub GeraetMitarbeiterDeleteAll(pstrCodexKundenNr As String) Implements [Shared].Interfaces.IEvdaVelServiceClient.GeraetMitarbeiterDeleteAll
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.GeraetMitarbeiterDeleteAll(pstrCodexKundenNr)
    End Sub
    ''' <summary>
    ''' Narrower delete than GeraetMitarbeiterDeleteAll: both the customer number and FirmenNr are
    ''' forwarded.
    ''' </summary>
    Public Sub GeraetMitarbeiterDeleteByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) Implements [Shared].Interfaces.IEvdaVelServiceClient.GeraetMitarbeiterDeleteByFirmenNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.GeraetMitarbeiterDeleteByFirmenNr(pstrCodexKundenNr, pintFirmenNr)
    End Sub

    ''' <summary>
    ''' Returns the mapped WebGeraetMitarbeiter list for the given keys, or an empty list when
    ''' mapping yields Nothing.
    ''' </summary>
    Public Function GeraetMitarbeiterGetListByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) As List(Of [Shared].Models.WebGeraetMitarbeiter) Implements [Shared].Interfaces.IEvdaVelServiceClient.GeraetMitarbeiterGetListByFirmenNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.GeraetMitarbeiterGetListByFirmenNr(pstrCodexKundenNr, pintFirmenNr)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebGeraetMitarbeiter))(entities), New List(Of [Shared].Models.WebGeraetMitarbeiter))
    End Function

    ''' <summary>
    ''' Single insert: the model is mapped to the service entity, then inserted in one call.
    ''' </summary>
    Public Sub GeraetMitarbeiterInsert(pGeraetMitarbeiter As [Shared].Models.WebGeraetMitarbeiter) Implements [Shared].Interfaces.IEvdaVelServiceClient.GeraetMitarbeiterInsert
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebGeraetMitarbeiter)(pGeraetMitarbeiter)
        EvdaVelService.GeraetMitarbeiterInsert(entity)
    End Sub
#End Region

#Region "Kunden Logos"
    ''' <summary>
    ''' Only a customer-wide delete exists for logos in this client, with no FirmenNr variant.
    ''' </summary>
    Public Sub KundeLogoDeleteAll(pstrCodexKundenNr As String) Implements [Shared].Interfaces.IEvdaVelServiceClient.KundeLogoDeleteAll
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.KundeLogoDeleteAll(pstrCodexKundenNr)
    End Sub

    ''' <summary>
    ''' Maps the WebKundeLogo model to its entity and inserts it.
    ''' </summary>
    Public Sub KundeLogoInsert(pKundeLogo As [Shared].Models.WebKundeLogo) Implements [Shared].Interfaces.IEvdaVelServiceClient.KundeLogoInsert
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebKundeLogo)(pKundeLogo)
        EvdaVelService.KundeLogoInsert(entity)
    End Sub
#End Region

#Region "Lohnarten"
    ''' <summary>
    ''' Customer-wide delete of Lohnarten. The FirmenNr-scoped variant follows.
    ''' </summary>
    Public Sub LohnartenDeleteAll(pstrCodexKundenNr As String) Implements [Shared].Interfaces.IEvdaVelServiceClient.LohnartenDeleteAll
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.LohnartenDeleteAll(pstrCodexKundenNr)
    End Sub
    ''' <summary>
    ''' Restricts the Lohnarten delete to one FirmenNr within the customer number.
    ''' </summary>
    Public Sub LohnartenDeleteByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) Implements [Shared].Interfaces.IEvdaVelServiceClient.LohnartenDeleteByFirmenNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.LohnartenDeleteByFirmenNr(pstrCodexKundenNr, pintFirmenNr)
    End Sub
    ''' <summary>
    ''' Maps one WebLohnart and inserts it. There is no list insert for this type in this client, so
    ''' several records need one call each.
    ''' </summary>
    Public Sub LohnartenInsert(pLohnart As [Shared].Models.WebLohnart) Implements [Shared].Interfaces.IEvdaVelServiceClient.LohnartenInsert
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebLohnart)(pLohnart)
        EvdaVelService.LohnartenInsert(entity)
    End Sub
#End Region

#Region "Lohn Werte"
    ''' <summary>
    ''' Returns the service's count directly.
    ''' </summary>
    Public Function LohnwerteGetCountByProjektID(pintProjektID As Integer) As Integer Implements [Shared].Interfaces.IEvdaVelServiceClient.LohnwerteGetCountByProjektID
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Return EvdaVelService.LohnwerteGetCountByProjektID(pintProjektID)
    End Function
#End Region

#Region "Mitarbeiter"
    ''' <summary>
    ''' Customer-wide delete of Mitarbeiter records. It takes no FirmenNr, unlike the next method.
    ''' </summary>
    Public Sub MitarbeiterDeleteAll(pstrCodexKundenNr As String) Implements [Shared].Interfaces.IEvdaVelServiceClient.MitarbeiterDeleteAll
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.MitarbeiterDeleteAll(pstrCodexKundenNr)
    End Sub

    ''' <summary>
    ''' Forwards the customer number and FirmenNr to the FirmenNr-scoped delete.
    ''' </summary>
    Public Sub MitarbeiterDeleteByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) Implements [Shared].Interfaces.IEvdaVelServiceClient.MitarbeiterDeleteByFirmenNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.MitarbeiterDeleteByFirmenNr(pstrCodexKundenNr, pintFirmenNr)
    End Sub

    ''' <summary>
    ''' Single-record read with three keys. Unlike the list reads, there is no fallback value:
    ''' whatever the mapper returns for the service's entity goes straight to the caller, so a
    ''' caller expecting a record should check the result itself.
    ''' </summary>
    Public Function MitarbeiterGetByNummerFirmenNr(pstrCodexKundenNr As String, pstrNummer As String, pintFirmenNr As Integer) As [Shared].Models.WebMitarbeiter Implements [Shared].Interfaces.IEvdaVelServiceClient.MitarbeiterGetByNummerFirmenNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = EvdaVelService.MitarbeiterGetByNummerFirmenNr(pstrCodexKundenNr, pstrNummer, pintFirmenNr)
        Return Mapper.Instance.Map(Of [Shared].Models.WebMitarbeiter)(entity)
    End Function

    ''' <summary>
    ''' Maps one WebMitarbeiter and inserts it.
    ''' </summary>
    Public Sub MitarbeiterInsert(pMitarbeiter As [Shared].Models.WebMitarbeiter) Implements [Shared].Interfaces.IEvdaVelServiceClient.MitarbeiterInsert
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebMitarbeiter)(pMitarbeiter)
        EvdaVelService.MitarbeiterInsert(entity)
    End Sub
#End Region

#Region "Projekte"
    ''' <summary>
    ''' Sends only this one delete call. Whether related positions or values are also removed is up
    ''' to the service; this method does not call ProjektPositionenDeleteByProjektID or any other
    ''' delete.
    ''' </summary>
    Public Sub ProjekteDelete(pintProjektID As Integer) Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjekteDelete
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.ProjekteDelete(pintProjektID)
    End Sub

    ''' <summary>
    ''' Looks a project up by customer number, FirmenNr, PrjNr and pbolReparatur, which are passed
    ''' in that order. The mapped result is returned with no substitute, so callers must handle a
    ''' result that is Nothing.
    ''' </summary>
    Public Function ProjekteGetByPrjNr(pstrCodexKundenNr As String, pintFirmenNr As Integer, pstrPrjNr As String, pbolReparatur As Boolean) As [Shared].Models.WebProjekt Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjekteGetByPrjNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = EvdaVelService.ProjekteGetByPrjNr(pstrCodexKundenNr, pintFirmenNr, pstrPrjNr, pbolReparatur)
        Return Mapper.Instance.Map(Of [Shared].Models.WebProjekt)(entity)
    End Function


    ''' <summary>
    ''' Reads a project by its ID. As with the other single reads, the mapped result is returned
    ''' with no substitute value.
    ''' </summary>
    Public Function ProjekteGetByProjektID(pintProjektID As Integer) As [Shared].Models.WebProjekt Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjekteGetByProjektID
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = EvdaVelService.ProjekteGetByProjektID(pintProjektID)
        Return Mapper.Instance.Map(Of [Shared].Models.WebProjekt)(entity)
    End Function

    ''' <summary>
    ''' Lists projects by customer number alone, with no FirmenNr restriction.
    ''' </summary>
    Public Function ProjekteGetList(pstrCodexKundenNr As String) As List(Of [Shared].Models.WebProjekt) Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjekteGetList
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.ProjekteGetList(pstrCodexKundenNr)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebProjekt))(entities), New List(Of [Shared].Models.WebProjekt))
    End Function

    ''' <summary>
    ''' Narrows the project list to one FirmenNr.
    ''' </summary>
    Public Function ProjekteGetListByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) As List(Of [Shared].Models.WebProjekt) Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjekteGetListByFirmenNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.ProjekteGetListByFirmenNr(pstrCodexKundenNr, pintFirmenNr)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebProjekt))(entities), New List(Of [Shared].Models.WebProjekt))
    End Function

    ''' <summary>
    ''' Adds pbolReparatur as a third criterion on top of the FirmenNr filter.
    ''' </summary>
    Public Function ProjekteGetListByFirmenNrReparatur(pstrCodexKundenNr As String, pintFirmenNr As Integer, pbolReparatur As Boolean) As List(Of [Shared].Models.WebProjekt) Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjekteGetListByFirmenNrReparatur
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.ProjekteGetListByFirmenNrReparatur(pstrCodexKundenNr, pintFirmenNr, pbolReparatur)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebProjekt))(entities), New List(Of [Shared].Models.WebProjekt))
    End Function

    ''' <summary>
    ''' plisProjektIDs is forwarded as given, with no Nothing, empty or duplicate check here. How
    ''' such lists are treated is therefore decided by the service.
    ''' </summary>
    Public Function ProjekteGetListByProjektIDs(plisProjektIDs As List(Of Integer)) As List(Of [Shared].Models.WebProjekt) Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjekteGetListByProjektIDs
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.ProjekteGetListByProjektIDs(plisProjektIDs)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebProjekt))(entities), New List(Of [Shared].Models.WebProjekt))
    End Function

    ''' <summary>
    ''' Same four keys as ProjekteGetByPrjNr, but returns only the service's Integer ID, without
    ''' mapping. The value returned for an unknown PrjNr is whatever the service returns.
    ''' </summary>
    Public Function ProjekteGetProjektIDByPrjNr(pstrCodexKundenNr As String, pintFirmenNr As Integer, pstrPrjNr As String, pbolReparatur As Boolean) As Integer Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjekteGetProjektIDByPrjNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Return EvdaVelService.ProjekteGetProjektIDByPrjNr(pstrCodexKundenNr, pintFirmenNr, pstrPrjNr, pbolReparatur)
    End Function

    ''' <summary>
    ''' Maps the WebProjekt model to its entity, then inserts it.
    ''' </summary>
    Public Sub ProjekteInsert(pProjekt As [Shared].Models.WebProjekt) Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjekteInsert
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebProjekt)(pProjekt)
        EvdaVelService.ProjekteInsert(entity)
    End Sub

    ''' <summary>
    ''' Same filter handling as the other updates: Nothing becomes an empty list, and a supplied
    ''' list is passed through unchanged.
    ''' </summary>
    Public Sub ProjekteUpdate(pProjekt As [Shared].Models.WebProjekt, Optional plisPropertiesFilter As List(Of String) = Nothing) Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjekteUpdate
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim lisPropertiesFilter = If(plisPropertiesFilter, New List(Of String))
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebProjekt)(pProjekt)
        EvdaVelService.ProjekteUpdate(entity, lisPropertiesFilter)
    End Sub
#End Region

#Region "Projekt Positionen"
    ''' <summary>
    ''' Deletes a single position by its ID.
    ''' </summary>
    Public Sub ProjektPositionenDelete(pintPositionID As Integer) Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjektPositionenDelete
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.ProjektPositionenDelete(pintPositionID)
    End Sub

    ''' <summary>
    ''' Removes every position that the service associates with the project ID, in one call.
    ''' </summary>
    Public Sub ProjektPositionenDeleteByProjektID(pintProjektID As Integer) Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjektPositionenDeleteByProjektID
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.ProjektPositionenDeleteByProjektID(pintProjektID)
    End Sub

    ''' <summary>
    ''' Returns the position count from the service without conversion.
    ''' </summary>
    Public Function ProjektPositionenGetCountByProjektID(pintProjektID As Integer) As Integer Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjektPositionenGetCountByProjektID
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Return EvdaVelService.ProjektPositionenGetCountByProjektID(pintProjektID)
    End Function

    ''' <summary>
    ''' Lists the positions of one project as WebPosition models, falling back to an empty list when
    ''' mapping yields Nothing.
    ''' </summary>
    Public Function ProjektPositionenGetListByProjektID(pintProjektID As Integer) As List(Of [Shared].Models.WebPosition) Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjektPositionenGetListByProjektID
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.ProjektPositionenGetListByProjektID(pintProjektID)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebPosition))(entities), New List(Of [Shared].Models.WebPosition))
    End Function

    ''' <summary>
    ''' Maps one WebPosition and inserts it.
    ''' </summary>
    Public Sub ProjektPositionenInsert(pPosition As [Shared].Models.WebPosition) Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjektPositionenInsert
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebPosition)(pPosition)
        EvdaVelService.ProjektPositionenInsert(entity)
    End Sub

    ''' <summary>
    ''' The filter is defaulted before mapping, so even a failed mapping has already resolved it. It
    ''' is only sent if mapping succeeds.
    ''' </summary>
    Public Sub ProjektPositionenUpdate(pPosition As [Shared].Models.WebPosition, Optional plisPropertiesFilter As List(Of String) = Nothing) Implements [Shared].Interfaces.IEvdaVelServiceClient.ProjektPositionenUpdate
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim lisPropertiesFilter = If(plisPropertiesFilter, New List(Of String))
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebPosition)(pPosition)
        EvdaVelService.ProjektPositionenUpdate(entity, lisPropertiesFilter)
    End Sub
#End Region

#Region "Registrierung"
    ''' <summary>
    ''' The Boolean result comes from the service unchanged. An omitted or Nothing app-code list is
    ''' sent as an empty list, so the service always receives a list object for it.
    ''' </summary>
    Public Function RegistrierungCheckRegKeyCode(pstrRegKeyCode As String, pstrCodexKundenNr As String, Optional plisAppCodes As List(Of String) = Nothing) As Boolean Implements [Shared].Interfaces.IEvdaVelServiceClient.RegistrierungCheckRegKeyCode
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim lisAppCodes = If(plisAppCodes, New List(Of String))
        Return EvdaVelService.RegistrierungCheckRegKeyCode(pstrRegKeyCode, pstrCodexKundenNr, lisAppCodes)
    End Function

    ''' <summary>
    ''' The device ID string is forwarded unchanged. No Nothing or empty check is done here.
    ''' </summary>
    Public Sub RegistrierungDelete(pstrGeräteID As String) Implements [Shared].Interfaces.IEvdaVelServiceClient.RegistrierungDelete
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.RegistrierungDelete(pstrGeräteID)
    End Sub

    ''' <summary>
    ''' Lists all registrations for a customer number, with the usual empty-list fallback.
    ''' </summary>
    Public Function RegistrierungGetList(pstrCodexKundenNr As String) As List(Of [Shared].Models.WebRegistrierung) Implements [Shared].Interfaces.IEvdaVelServiceClient.RegistrierungGetList
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.RegistrierungGetList(pstrCodexKundenNr)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebRegistrierung))(entities), New List(Of [Shared].Models.WebRegistrierung))
    End Function

    ''' <summary>
    ''' pbolAktiv is forwarded unchanged. The app-code list is defaulted like in
    ''' RegistrierungCheckRegKeyCode, so omitting it sends an empty list rather than Nothing.
    ''' </summary>
    Public Function RegistrierungGetListByAktivAppCodes(pstrCodexKundenNr As String, pbolAktiv As Boolean, Optional plisAppCodes As List(Of String) = Nothing) As List(Of [Shared].Models.WebRegistrierung) Implements [Shared].Interfaces.IEvdaVelServiceClient.RegistrierungGetListByAktivAppCodes
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim lisAppCodes = If(plisAppCodes, New List(Of String))
        Dim entities = EvdaVelService.RegistrierungGetListByAktivAppCodes(pstrCodexKundenNr, pbolAktiv, lisAppCodes)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebRegistrierung))(entities), New List(Of [Shared].Models.WebRegistrierung))
    End Function

    ''' <summary>
    ''' Maps one WebRegistrierung and inserts it.
    ''' </summary>
    Public Sub RegistrierungInsert(pRegistrierung As [Shared].Models.WebRegistrierung) Implements [Shared].Interfaces.IEvdaVelServiceClient.RegistrierungInsert
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebRegistrierung)(pRegistrierung)
        EvdaVelService.RegistrierungInsert(entity)
    End Sub

    ''' <summary>
    ''' Same update sequence as the other updates: check the connection, default the filter, map,
    ''' then make one service call.
    ''' </summary>
    Public Sub RegistrierungUpdate(pRegistrierung As [Shared].Models.WebRegistrierung, Optional plisPropertiesFilter As List(Of String) = Nothing) Implements [Shared].Interfaces.IEvdaVelServiceClient.RegistrierungUpdate
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim lisPropertiesFilter = If(plisPropertiesFilter, New List(Of String))
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebRegistrierung)(pRegistrierung)
        EvdaVelService.RegistrierungUpdate(entity, lisPropertiesFilter)
    End Sub
#End Region

#Region "Sichten"
    ''' <summary>
    ''' Customer-wide delete of Sichten.
    ''' </summary>
    Public Sub SichtenDeleteAll(pstrCodexKundenNr As String) Implements [Shared].Interfaces.IEvdaVelServiceClient.SichtenDeleteAll
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.SichtenDeleteAll(pstrCodexKundenNr)
    End Sub

    ''' <summary>
    ''' FirmenNr-scoped delete of Sichten within one customer number.
    ''' </summary>
    Public Sub SichtenDeleteByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) Implements [Shared].Interfaces.IEvdaVelServiceClient.SichtenDeleteByFirmenNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.SichtenDeleteByFirmenNr(pstrCodexKundenNr, pintFirmenNr)
    End Sub
    ''' <summary>
    ''' The Sichten list is filtered only by customer number. A FirmenNr-based read does not exist
    ''' here even though a FirmenNr-based delete does.
    ''' </summary>
    Public Function SichtenGetList(pstrCodexKundenNr As String) As List(Of [Shared].Models.WebSicht) Implements [Shared].Interfaces.IEvdaVelServiceClient.SichtenGetList
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.SichtenGetList(pstrCodexKundenNr)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebSicht))(entities), New List(Of [Shared].Models.WebSicht))
    End Function

    ''' <summary>
    ''' Maps one WebSicht and inserts it.
    ''' </summary>
    Public Sub SichtenInsert(pSicht As [Shared].Models.WebSicht) Implements [Shared].Interfaces.IEvdaVelServiceClient.SichtenInsert
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebSicht)(pSicht)
        EvdaVelService.SichtenInsert(entity)
    End Sub
#End Region

#Region "Tagesplanung"
    ''' <summary>
    ''' Tagesplanung has only a FirmenNr-scoped delete here, with no customer-wide variant.
    ''' </summary>
    Public Sub TagesplanungDeleteByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) Implements [Shared].Interfaces.IEvdaVelServiceClient.TagesplanungDeleteByFirmenNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.TagesplanungDeleteByFirmenNr(pstrCodexKundenNr, pintFirmenNr)
    End Sub
    ''' <summary>
    ''' Single Tagesplanung insert through the usual map-then-call sequence.
    ''' </summary>
    Public Sub TagesplanungInsert(pTagesplanung As [Shared].Models.WebTagesplanung) Implements [Shared].Interfaces.IEvdaVelServiceClient.TagesplanungInsert
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebTagesplanung)(pTagesplanung)
        EvdaVelService.TagesplanungInsert(entity)
    End Sub

    ''' <summary>
    ''' The whole list is mapped in one call and sent in a single service call. plisTagesplanung is
    ''' not checked for Nothing before mapping.
    ''' </summary>
    Public Sub TagesplanungInsertList(plisTagesplanung As List(Of [Shared].Models.WebTagesplanung)) Implements [Shared].Interfaces.IEvdaVelServiceClient.TagesplanungInsertList
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = Mapper.Instance.Map(Of List(Of EvdaVel.Service.Data.Entities.WebTagesplanung))(plisTagesplanung)
        EvdaVelService.TagesplanungInsertList(entities)
    End Sub
#End Region

#Region "Zeitwerte"
    ''' <summary>
    ''' Deletes one Zeitwert by its ID.
    ''' </summary>
    Public Sub ZeitwerteDelete(pintZeitwertID As Integer) Implements [Shared].Interfaces.IEvdaVelServiceClient.ZeitwerteDelete
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.ZeitwerteDelete(pintZeitwertID)
    End Sub

    ''' <summary>
    ''' Sends all IDs in one call. The list is forwarded as given, without Nothing, empty or
    ''' duplicate checks.
    ''' </summary>
    Public Sub ZeitwerteDeleteByZeitwertIDs(plisZeitwertIDs As List(Of Integer)) Implements [Shared].Interfaces.IEvdaVelServiceClient.ZeitwerteDeleteByZeitwertIDs
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        EvdaVelService.ZeitwerteDeleteByZeitwertIDs(plisZeitwertIDs)
    End Sub

    ''' <summary>
    ''' Returns the service's count directly.
    ''' </summary>
    Public Function ZeitwerteGetCountByProjektID(pintProjektID As Integer) As Integer Implements [Shared].Interfaces.IEvdaVelServiceClient.ZeitwerteGetCountByProjektID
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Return EvdaVelService.ZeitwerteGetCountByProjektID(pintProjektID)
    End Function

    ''' <summary>
    ''' Returns Zeitwerte for one customer number and FirmenNr, with an empty list instead of
    ''' Nothing.
    ''' </summary>
    Public Function ZeitwerteGetListByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) As List(Of [Shared].Models.WebZeitwert) Implements [Shared].Interfaces.IEvdaVelServiceClient.ZeitwerteGetListByFirmenNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.ZeitwerteGetListByFirmenNr(pstrCodexKundenNr, pintFirmenNr)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebZeitwert))(entities), New List(Of [Shared].Models.WebZeitwert))
    End Function

    ''' <summary>
    ''' Adds pbolReparatur as an extra criterion to the FirmenNr-based read.
    ''' </summary>
    Public Function ZeitwerteGetListByFirmenNrReparatur(pstrCodexKundenNr As String, pintFirmenNr As Integer, pbolReparatur As Boolean) As List(Of [Shared].Models.WebZeitwert) Implements [Shared].Interfaces.IEvdaVelServiceClient.ZeitwerteGetListByFirmenNrReparatur
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.ZeitwerteGetListByFirmenNrReparatur(pstrCodexKundenNr, pintFirmenNr, pbolReparatur)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebZeitwert))(entities), New List(Of [Shared].Models.WebZeitwert))
    End Function
    ''' <summary>
    ''' pstrPrjNr comes last in this signature, while in ProjekteGetByPrjNr it comes before
    ''' pbolReparatur. Callers passing arguments by position need to follow each method's own order.
    ''' </summary>
    Public Function ZeitwerteGetListByFirmenNrReparaturPrjNr(pstrCodexKundenNr As String, pintFirmenNr As Integer, pbolReparatur As Boolean, pstrPrjNr As String) As List(Of [Shared].Models.WebZeitwert) Implements [Shared].Interfaces.IEvdaVelServiceClient.ZeitwerteGetListByFirmenNrReparaturPrjNr
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entities = EvdaVelService.ZeitwerteGetListByFirmenNrReparaturPrjNr(pstrCodexKundenNr, pintFirmenNr, pbolReparatur, pstrPrjNr)
        Return If(Mapper.Instance.Map(Of List(Of [Shared].Models.WebZeitwert))(entities), New List(Of [Shared].Models.WebZeitwert))
    End Function

    ''' <summary>
    ''' Maps one WebZeitwert and inserts it.
    ''' </summary>
    Public Sub ZeitwerteInsert(pZeitwert As [Shared].Models.WebZeitwert) Implements [Shared].Interfaces.IEvdaVelServiceClient.ZeitwerteInsert
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebZeitwert)(pZeitwert)
        EvdaVelService.ZeitwerteInsert(entity)
    End Sub

    ''' <summary>
    ''' Same update sequence as the other updates: a Nothing filter becomes an empty list before the
    ''' mapped entity is sent.
    ''' </summary>
    Public Sub ZeitwerteUpdate(pZeitwert As [Shared].Models.WebZeitwert, Optional plisPropertiesFilter As List(Of String) = Nothing) Implements [Shared].Interfaces.IEvdaVelServiceClient.ZeitwerteUpdate
        If Not INetConHelper.IsInternetConnectionAvailable() Then Throw New Exception("Keine Internetverbindung")
        Dim lisPropertiesFilter = If(plisPropertiesFilter, New List(Of String))
        Dim entity = Mapper.Instance.Map(Of EvdaVel.Service.Data.Entities.WebZeitwert)(pZeitwert)
        EvdaVelService.ZeitwerteUpdate(entity, lisPropertiesFilter)
    End Sub
#End Region

End Class
