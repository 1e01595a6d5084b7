' Turns an API-side document search filter into the Dms-side filter. CreateDmsEntity allocates an
' empty Dms filter and fills it through UpdateDmsEntity. Each criterion on the API filter comes
' with a Boolean flag ending in Suchen, and that flag decides whether the value reaches the Dms
' filter at all.
Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop.Mapping
    Public Class DokumentSuchFilterMapper
        Implements IEntityTranslator(Of Utils.CodexSSt.DokumentSuchFilter, API.DokumentSuchFilter)

#Region "Singleton"
        Private Shared _Instance As DokumentSuchFilterMapper = Nothing
        Public Shared ReadOnly Property Instance As DokumentSuchFilterMapper
            Get
                Return If(_Instance, New DokumentSuchFilterMapper())
            End Get
        End Property
        Private Sub New()
        End Sub
#End Region

        Public Function CreateApiEntity(dmsEntity As Utils.CodexSSt.DokumentSuchFilter) As API.DokumentSuchFilter Implements IEntityTranslator(Of Utils.CodexSSt.DokumentSuchFilter, API.DokumentSuchFilter).CreateApiEntity
            Throw New NotImplementedException()
        End Function

        Public Function CreateDmsEntity(apiEntity As API.DokumentSuchFilter) As Utils.CodexSSt.DokumentSuchFilter Implements IEntityTranslator(Of Utils.CodexSSt.DokumentSuchFilter, API.DokumentSuchFilter).CreateDmsEntity
            Return UpdateDmsEntity(New Utils.CodexSSt.DokumentSuchFilter, apiEntity)
        End Function

        Public Function UpdateApiEntity(apiEntity As API.DokumentSuchFilter, dmsEntity As Utils.CodexSSt.DokumentSuchFilter) As API.DokumentSuchFilter Implements IEntityTranslator(Of Utils.CodexSSt.DokumentSuchFilter, API.DokumentSuchFilter).UpdateApiEntity
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Every gated field is written on each call: when its flag is False the Dms field becomes
        ''' Nothing, so a reused dmsEntity loses any earlier value instead of keeping it. Example:
        ''' FirmenNrSuchen False with FirmenNr 5 yields FirmenNr Nothing, while FirmenNrSuchen True
        ''' yields 5.
        ''' </summary>
        Public Function UpdateDmsEntity(dmsEntity As Utils.CodexSSt.DokumentSuchFilter, apiEntity As API.DokumentSuchFilter) As Utils.CodexSSt.DokumentSuchFilter Implements IEntityTranslator(Of Utils.CodexSSt.DokumentSuchFilter, API.DokumentSuchFilter).UpdateDmsEntity
            dmsEntity.VerzeichnisGUID = If(apiEntity.VerzeichnisGUIDSuchen, apiEntity.VerzeichnisGUID, Nothing)
            dmsEntity.DokumentGUID = If(apiEntity.DokumentGUIDSuchen, apiEntity.DokumentGUID, Nothing)
            ' Casting Nothing to Integer? makes the If operator's result nullable; if the API
            ' value is a plain Integer, an uncast Nothing would become 0 and the disabled
            ' criterion would carry 0 instead of Nothing. The Date? and Boolean? casts below serve
            ' the same purpose.
            dmsEntity.FirmenNr = If(apiEntity.FirmenNrSuchen, apiEntity.FirmenNr, CType(Nothing, Integer?))
            dmsEntity.AdresseKey = If(apiEntity.AdresseKeySuchen, apiEntity.AdresseKey, Nothing)
            dmsEntity.AuftragKey = If(apiEntity.AuftragKeySuchen, apiEntity.AuftragKey, Nothing)
            dmsEntity.Bezeichnung = If(apiEntity.BezeichnungSuchen, apiEntity.Bezeichnung, Nothing)
            dmsEntity.Schlagworte = If(apiEntity.SchlagworteSuchen, apiEntity.Schlagworte, Nothing)
            dmsEntity.Volltext = If(apiEntity.VolltextSuchen, apiEntity.Volltext, Nothing)
            dmsEntity.ErstelltAmVon = If(apiEntity.ErstelltAmVonSuchen, apiEntity.ErstelltAmVon, CType(Nothing, Date?))
            dmsEntity.ErstelltAmBis = If(apiEntity.ErstelltAmBisSuchen, apiEntity.ErstelltAmBis, CType(Nothing, Date?))
            dmsEntity.ErstelltDurch = If(apiEntity.ErstelltDurchSuchen, apiEntity.ErstelltDurch, Nothing)
            dmsEntity.Filename = If(apiEntity.FilenameSuchen, apiEntity.Filename, Nothing)
            dmsEntity.FilenameMitPfad = If(apiEntity.FilenameMitPfadSuchen, apiEntity.FilenameMitPfad, Nothing)
            ' With the Boolean? cast, an unflagged InDBGespeichert stays Nothing rather than
            ' False.
            dmsEntity.InDBGespeichert = If(apiEntity.InDBGespeichertSuchen, apiEntity.InDBGespeichert, CType(Nothing, Boolean?))
            dmsEntity.KategorieCodexID = If(apiEntity.KategorieCodexIDSuchen, apiEntity.KategorieCodexID, Nothing)
            dmsEntity.AdressgruppeCodexID = If(apiEntity.AdressgruppeCodexIDSuchen, apiEntity.AdressgruppeCodexID, Nothing)
            dmsEntity.FileExtensions = If(apiEntity.FileExtensionsSuchen, apiEntity.FileExtensions, Nothing)
            dmsEntity.Suchbegriff = If(apiEntity.SuchbegriffSuchen, apiEntity.Suchbegriff, Nothing)
            ' Copied unconditionally, unlike the fields around it, so its value passes through
            ' regardless of SuchbegriffSuchen.
            dmsEntity.SuchbegriffInVolltextSuchen = apiEntity.SuchbegriffInVolltextSuchen
            ' The Von and Bis bounds of each range are gated separately, so a filter may carry
            ' only one bound of the pair.
            dmsEntity.OrdnerDatumVon = If(apiEntity.OrdnerDatumVonSuchen, apiEntity.OrdnerDatumVon, CType(Nothing, Date?))
            dmsEntity.OrdnerDatumBis = If(apiEntity.OrdnerDatumBisSuchen, apiEntity.OrdnerDatumBis, CType(Nothing, Date?))
            dmsEntity.BearbStatus = If(apiEntity.BearbStatusSuchen, apiEntity.BearbStatus, Nothing)
            dmsEntity.DatenQuelle = If(apiEntity.DatenQuelleSuchen, apiEntity.DatenQuelle, Nothing)

            Return dmsEntity
        End Function
    End Class
End Namespace
