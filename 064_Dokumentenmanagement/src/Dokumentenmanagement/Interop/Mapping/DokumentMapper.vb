' Translates documents between the Dms-side and API-side entity types in both directions. Each
' Create method allocates an empty target and delegates to the matching Update method, which
' assigns field by field and returns the target it was given. The two Update methods copy the same
' sixteen fields in mirror order, so an entity converted one way and back keeps those fields; a
' field added to one list needs adding to the other to stay symmetrical.
Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop.Mapping
	Public Class DokumentMapper
		Implements IEntityTranslator(Of Utils.CodexSSt.Dokument, API.Dokument)

#Region "Singleton"
		Private Shared _Instance As DokumentMapper = Nothing
		Public Shared ReadOnly Property Instance As DokumentMapper
			Get
				Return If(_Instance, New DokumentMapper())
			End Get
		End Property
		''' <summary>
		''' Private so outside code reaches a mapper only through Instance.
		''' </summary>
		Private Sub New()
		End Sub
#End Region

		''' <summary>
		''' Builds a new API document from a Dms document through UpdateApiEntity.
		''' </summary>
		Public Function CreateApiEntity(dmsEntity As Utils.CodexSSt.Dokument) As API.Dokument Implements IEntityTranslator(Of Utils.CodexSSt.Dokument, API.Dokument).CreateApiEntity
			Return UpdateApiEntity(New API.Dokument, dmsEntity)
		End Function

        Public Function CreateDmsEntity(apiEntity As API.Dokument) As Utils.CodexSSt.Dokument Implements IEntityTranslator(Of Utils.CodexSSt.Dokument, API.Dokument).CreateDmsEntity
            Return UpdateDmsEntity(New Utils.CodexSSt.Dokument, apiEntity)
        End Function

        ''' <summary>
        ''' Mutates apiEntity directly; the return value is the same reference, so CreateApiEntity
        ''' can return this call's result unchanged.
        ''' </summary>
        Public Function UpdateApiEntity(apiEntity As API.Dokument, dmsEntity As Utils.CodexSSt.Dokument) As API.Dokument Implements IEntityTranslator(Of Utils.CodexSSt.Dokument, API.Dokument).UpdateApiEntity
            apiEntity.AdresseKey = dmsEntity.AdresseKey
            apiEntity.AuftragKey = dmsEntity.AuftragKey
            apiEntity.Bezeichnung = dmsEntity.Bezeichnung
            apiEntity.DokumentGUID = dmsEntity.DokumentGUID
            apiEntity.ErstelltAm = dmsEntity.ErstelltAm
            apiEntity.ErstelltDurch = dmsEntity.ErstelltDurch
            apiEntity.Filename = dmsEntity.Filename
            apiEntity.FirmenNr = dmsEntity.FirmenNr
            apiEntity.KategorieCodexID = dmsEntity.KategorieCodexID
            apiEntity.OrdnerDatum = dmsEntity.OrdnerDatum
            apiEntity.OrdnerPfad = dmsEntity.OrdnerPfad
            apiEntity.Schlagworte = dmsEntity.Schlagworte
            apiEntity.VerzeichnisGUID = dmsEntity.VerzeichnisGUID
            apiEntity.Volltext = dmsEntity.Volltext
            apiEntity.BearbStatus = dmsEntity.BearbStatus
            apiEntity.DatenQuelle = dmsEntity.DatenQuelle

            Return apiEntity
        End Function

        ''' <summary>
        ''' Counterpart of UpdateApiEntity writing into dmsEntity; any Dms field outside these
        ''' sixteen is left as it was, which matters when updating an entity that was loaded
        ''' elsewhere.
        ''' </summary>
        Public Function UpdateDmsEntity(dmsEntity As Utils.CodexSSt.Dokument, apiEntity As API.Dokument) As Utils.CodexSSt.Dokument Implements IEntityTranslator(Of Utils.CodexSSt.Dokument, API.Dokument).UpdateDmsEntity
            dmsEntity.AdresseKey = apiEntity.AdresseKey
            dmsEntity.AuftragKey = apiEntity.AuftragKey
            dmsEntity.Bezeichnung = apiEntity.Bezeichnung
            dmsEntity.DokumentGUID = apiEntity.DokumentGUID
            dmsEntity.ErstelltAm = apiEntity.ErstelltAm
            dmsEntity.ErstelltDurch = apiEntity.ErstelltDurch
            dmsEntity.Filename = apiEntity.Filename
            dmsEntity.FirmenNr = apiEntity.FirmenNr
            dmsEntity.KategorieCodexID = apiEntity.KategorieCodexID
            dmsEntity.OrdnerDatum = apiEntity.OrdnerDatum
            dmsEntity.OrdnerPfad = apiEntity.OrdnerPfad
            dmsEntity.Schlagworte = apiEntity.Schlagworte
            dmsEntity.VerzeichnisGUID = apiEntity.VerzeichnisGUID
            dmsEntity.Volltext = apiEntity.Volltext
            dmsEntity.BearbStatus = apiEntity.BearbStatus
            dmsEntity.DatenQuelle = apiEntity.DatenQuelle

            Return dmsEntity
        End Function
    End Class
End Namespace
