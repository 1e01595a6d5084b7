' Declares the contract a client uses to read and write the shared Web model types, grouped by
' entity into regions. Customer-wide data is keyed by the string pstrCodexKundenNr, which many
' calls narrow with the Integer pintFirmenNr. Per-project entries are addressed by the Integer
' pintProjektID. Entities repeat a pattern of DeleteAll or DeleteByFirmenNr, a single-object
' Insert and, for some, an Update that takes an optional property filter list. A few also offer
' list inserts or count queries.
Imports System
Imports System.Collections.Generic
Imports EvdaVel.Shared.Models

Namespace Interfaces

    Public Interface IEvdaVelServiceClient

#Region "Interface Methoden"

#Region "Registrierung"

        ' Registrierung

        Sub RegistrierungDelete(pstrGeräteID As String)
        Function RegistrierungGetList(pstrCodexKundenNr As String) As List(Of WebRegistrierung)
        ''' <summary>
        ''' Adds a Boolean and an optional string list of app codes to the customer-number lookup of
        ''' RegistrierungGetList; omitting the list passes Nothing.
        ''' </summary>
        Function RegistrierungGetListByAktivAppCodes(pstrCodexKundenNr As String, pbolAktiv As Boolean, Optional plisAppCodes As List(Of String) = Nothing) As List(Of WebRegistrierung)
        ''' <summary>
        ''' Answers with a Boolean rather than a model, and takes the same optional app-code list as
        ''' RegistrierungGetListByAktivAppCodes.
        ''' </summary>
        Function RegistrierungCheckRegKeyCode(pstrRegKeyCode As String, pstrCodexKundenNr As String, Optional plisAppCodes As List(Of String) = Nothing) As Boolean
        Sub RegistrierungInsert(pRegistrierung As WebRegistrierung)
        ''' <summary>
        ''' The optional list is named as a property filter and is Nothing when omitted;
        ''' ProjekteUpdate, ProjektPositionenUpdate, ZeitwerteUpdate and ArbeitsfortschritteUpdate
        ''' take the same parameter in the same position.
        ''' </summary>
        Sub RegistrierungUpdate(pRegistrierung As WebRegistrierung, Optional plisPropertiesFilter As List(Of String) = Nothing)

#End Region

#Region "Kundenlogo"

        ' Kundenlogo

        Sub KundeLogoDeleteAll(pstrCodexKundenNr As String)
        Sub KundeLogoInsert(pKundeLogo As WebKundeLogo)

#End Region

#Region "Mitarbeiter"

        ' Mitarbeiter

        Sub MitarbeiterDeleteAll(pstrCodexKundenNr As String)
        ''' <summary>
        ''' Narrows MitarbeiterDeleteAll by adding the Integer company number; the same pairing
        ''' recurs for GeraetMitarbeiter, Lohnarten and Sichten, while Tagesplanung and
        ''' Arbeitsfortschritte offer only the narrower form.
        ''' </summary>
        Sub MitarbeiterDeleteByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer)
        ''' <summary>
        ''' Returns a single WebMitarbeiter found by the string Nummer together with customer and
        ''' company number, unlike the list-returning queries elsewhere.
        ''' </summary>
        Function MitarbeiterGetByNummerFirmenNr(pstrCodexKundenNr As String, pstrNummer As String, pintFirmenNr As Integer) As WebMitarbeiter
        Sub MitarbeiterInsert(pMitarbeiter As WebMitarbeiter)

#End Region

#Region "GeraeteMitarbeiter"

        ' GeraeteMitarbeiter

        Sub GeraetMitarbeiterDeleteAll(pstrCodexKundenNr As String)
        Sub GeraetMitarbeiterDeleteByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer)
        Function GeraetMitarbeiterGetListByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) As List(Of WebGeraetMitarbeiter)
        Sub GeraetMitarbeiterInsert(pGeraetMitarbeiter As WebGeraetMitarbeiter)

#End Region

#Region "Projekte"

        ' Projekte

        Sub ProjekteDelete(pintProjektID As Integer)
        ''' <summary>
        ''' Keys a single project on customer number, company number, the string project number and
        ''' the Boolean pbolReparatur together.
        ''' </summary>
        Function ProjekteGetByPrjNr(pstrCodexKundenNr As String, pintFirmenNr As Integer, pstrPrjNr As String, pbolReparatur As Boolean) As WebProjekt
        Function ProjekteGetByProjektID(pintProjektID As Integer) As WebProjekt
        Function ProjekteGetList(pstrCodexKundenNr As String) As List(Of WebProjekt)
        Function ProjekteGetListByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) As List(Of WebProjekt)
        Function ProjekteGetListByFirmenNrReparatur(pstrCodexKundenNr As String, pintFirmenNr As Integer, pbolReparatur As Boolean) As List(Of WebProjekt)
        ''' <summary>
        ''' Batch form of ProjekteGetByProjektID, taking one list of IDs and returning one list of
        ''' projects.
        ''' </summary>
        Function ProjekteGetListByProjektIDs(plisProjektIDs As List(Of Integer)) As List(Of WebProjekt)
        ''' <summary>
        ''' Takes the same four keys as ProjekteGetByPrjNr but returns only the Integer ID, which is
        ''' the type expected by ProjekteGetByProjektID, ProjekteDelete and the ProjektPositionen
        ''' calls.
        ''' </summary>
        Function ProjekteGetProjektIDByPrjNr(pstrCodexKundenNr As String, pintFirmenNr As Integer, pstrPrjNr As String, pbolReparatur As Boolean) As Integer
        Sub ProjekteInsert(pProjekt As WebProjekt)
        Sub ProjekteUpdate(pProjekt As WebProjekt, Optional plisPropertiesFilter As List(Of String) = Nothing)

#End Region

#Region "ProjektPositionen"

        ' ProjektPositionen

        Sub ProjektPositionenDelete(pintPositionID As Integer)
        Sub ProjektPositionenDeleteByProjektID(pintProjektID As Integer)
        ''' <summary>
        ''' One of several count functions keyed only by project ID;
        ''' ArbeitsnotizGetCountByProjektID, BilderGetCountByProjektID,
        ''' DokumenteGetCountByProjektID, LohnwerteGetCountByProjektID and
        ''' ZeitwerteGetCountByProjektID share this shape.
        ''' </summary>
        Function ProjektPositionenGetCountByProjektID(pintProjektID As Integer) As Integer
        Function ProjektPositionenGetListByProjektID(pintProjektID As Integer) As List(Of WebPosition)
        Sub ProjektPositionenInsert(pPosition As WebPosition)
        Sub ProjektPositionenUpdate(pPosition As WebPosition, Optional plisPropertiesFilter As List(Of String) = Nothing)


#End Region

#Region "Arbeitsnotizen"

        ' Arbeitsnotizen

        Function ArbeitsnotizGetCountByProjektID(pintProjektID As Integer) As Integer

#End Region

#Region "Bilder"

        ' Bilder

        Function BilderGetCountByProjektID(pintProjektID As Integer) As Integer

#End Region

#Region "Dokumente"

        ' Dokumente

        Function DokumenteGetCountByProjektID(pintProjektID As Integer) As Integer
        ''' <summary>
        ''' Takes the same key as DokumenteGetCountByProjektID plus the Boolean pbolAktualisierung
        ''' as a further condition.
        ''' </summary>
        Function DokumenteGetCountByProjektIDAktualisierung(pintProjektID As Integer, pbolAktualisierung As Boolean) As Integer

#End Region

#Region "Lohnarten"

        ' Lohnarten

        Sub LohnartenDeleteAll(pstrCodexKundenNr As String)
        Sub LohnartenDeleteByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer)
        Sub LohnartenInsert(pLohnart As WebLohnart)

#End Region

#Region "Lohnwerte"

        ' Lohnwerte

        Function LohnwerteGetCountByProjektID(pintProjektID As Integer) As Integer

#End Region

#Region "Sichten"

        ' Sichten

        Sub SichtenDeleteAll(pstrCodexKundenNr As String)
        Sub SichtenDeleteByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer)
        Function SichtenGetList(pstrCodexKundenNr As String) As List(Of WebSicht)
        Sub SichtenInsert(pSicht As WebSicht)

#End Region

#Region "Tagesplanung"

        ' Tagesplanung

        Sub TagesplanungDeleteByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer)
        Sub TagesplanungInsert(pTagesplanung As WebTagesplanung)
        ''' <summary>
        ''' Accepts a whole list in one call next to the single-item TagesplanungInsert;
        ''' ArtikelLeistungInsertList mirrors this.
        ''' </summary>
        Sub TagesplanungInsertList(plisTagesplanung As List(Of WebTagesplanung))

#End Region

#Region "Zeitwerte"

        ' Zeitwerte

        Sub ZeitwerteDelete(pintZeitwertID As Integer)
        Sub ZeitwerteDeleteByZeitwertIDs(plisZeitwertIDs As List(Of Integer))
        Function ZeitwerteGetCountByProjektID(pintProjektID As Integer) As Integer
        Function ZeitwerteGetListByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) As List(Of WebZeitwert)
        Function ZeitwerteGetListByFirmenNrReparatur(pstrCodexKundenNr As String, pintFirmenNr As Integer, pbolReparatur As Boolean) As List(Of WebZeitwert)
        ''' <summary>
        ''' Third step of a narrowing series, in which company number, then pbolReparatur, then the
        ''' string project number are added to the customer-number key.
        ''' </summary>
        Function ZeitwerteGetListByFirmenNrReparaturPrjNr(pstrCodexKundenNr As String, pintFirmenNr As Integer, pbolReparatur As Boolean, pstrPrjNr As String) As List(Of WebZeitwert)
        Sub ZeitwerteInsert(pZeitwert As WebZeitwert)
        Sub ZeitwerteUpdate(pZeitwert As WebZeitwert, Optional plisPropertiesFilter As List(Of String) = Nothing)

#End Region

#Region "ArtikelLeistungen"

        ''' <summary>
        ''' Scopes deletion by four keys at once, the last two being the strings pstrPosArt and
        ''' pstrGruppe.
        ''' </summary>
        Sub ArtikelLeistungDeleteByFirmenNrPosArtGruppe(pstrCodexKundenNr As String, pintFirmenNr As Integer, pstrPosArt As String, pstrGruppe As String)
        Sub ArtikelLeistungInsert(pArtikelLeistung As WebArtikelLeistung)
        Sub ArtikelLeistungInsertList(plisArtikelLeistungen As List(Of WebArtikelLeistung))

#End Region


#Region "Arbeitsfortschritte"
        Sub ArbeitsfortschritteDelete(pintArbeitsfortschrittID As Integer)
        Sub ArbeitsfortschritteDeleteByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer)
        Function ArbeitsfortschritteGetListByFirmenNr(pstrCodexKundenNr As String, pintFirmenNr As Integer) As List(Of WebArbeitsfortschritt)
        ''' <summary>
        ''' Offers a project-ID lookup beside the company-number lookup above it, so progress
        ''' entries can be reached either way.
        ''' </summary>
        Function ArbeitsfortschritteGetListByProjektID(pintProjektID As Integer) As List(Of WebArbeitsfortschritt)
        Sub ArbeitsfortschritteInsert(pArbeitsfortschritt As WebArbeitsfortschritt)
        Sub ArbeitsfortschritteUpdate(pArbeitsfortschritt As WebArbeitsfortschritt, Optional plisPropertiesFilter As List(Of String) = Nothing)

#End Region



#End Region

    End Interface

End Namespace
