' Converts an API-side directory search filter into the Dms-side filter. CreateDmsEntity allocates
' an empty Dms filter and hands it to UpdateDmsEntity, where each criterion is copied only when
' its Suchen flag on the API filter is True and is otherwise set to Nothing.
Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop.Mapping
	Public Class VerzeichnisSuchFilterMapper
		Implements IEntityTranslator(Of Utils.CodexSSt.VerzeichnisSuchFilter, API.VerzeichnisSuchFilter)

#Region "Singleton"
		Private Shared _Instance As VerzeichnisSuchFilterMapper = Nothing
		Public Shared ReadOnly Property Instance As VerzeichnisSuchFilterMapper
			Get
				Return If(_Instance, New VerzeichnisSuchFilterMapper())
			End Get
		End Property
		Private Sub New()
		End Sub
#End Region

        Public Function CreateApiEntity(dmsEntity As Utils.CodexSSt.VerzeichnisSuchFilter) As API.VerzeichnisSuchFilter Implements IEntityTranslator(Of Utils.CodexSSt.VerzeichnisSuchFilter, API.VerzeichnisSuchFilter).CreateApiEntity
            Throw New NotImplementedException()
        End Function

        Public Function CreateDmsEntity(apiEntity As API.VerzeichnisSuchFilter) As Utils.CodexSSt.VerzeichnisSuchFilter Implements IEntityTranslator(Of Utils.CodexSSt.VerzeichnisSuchFilter, API.VerzeichnisSuchFilter).CreateDmsEntity
            Return UpdateDmsEntity(New Utils.CodexSSt.VerzeichnisSuchFilter, apiEntity)
        End Function

        Public Function UpdateApiEntity(apiEntity As API.VerzeichnisSuchFilter, dmsEntity As Utils.CodexSSt.VerzeichnisSuchFilter) As API.VerzeichnisSuchFilter Implements IEntityTranslator(Of Utils.CodexSSt.VerzeichnisSuchFilter, API.VerzeichnisSuchFilter).UpdateApiEntity
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Rewrites all nine criteria on each call, so reusing a dmsEntity clears any criterion
        ''' whose flag is now False. Example: AdresseKeySuchen True copies AdresseKey as is, while
        ''' False leaves the Dms AdresseKey as Nothing.
        ''' </summary>
        Public Function UpdateDmsEntity(dmsEntity As Utils.CodexSSt.VerzeichnisSuchFilter, apiEntity As API.VerzeichnisSuchFilter) As Utils.CodexSSt.VerzeichnisSuchFilter Implements IEntityTranslator(Of Utils.CodexSSt.VerzeichnisSuchFilter, API.VerzeichnisSuchFilter).UpdateDmsEntity
            dmsEntity.AdresseKey = If(apiEntity.AdresseKeySuchen, apiEntity.AdresseKey, Nothing)
            dmsEntity.AuftragKey = If(apiEntity.AuftragKeySuchen, apiEntity.AuftragKey, Nothing)
            ' The parent GUID and the parent's IstOrdner flag are separate criteria with separate
            ' Suchen flags.
            dmsEntity.ElternVerzeichnisGUID = If(apiEntity.ElternVerzeichnisGUIDSuchen, apiEntity.ElternVerzeichnisGUID, Nothing)
            ' Casting Nothing to Boolean? keeps the If result nullable, so an unflagged
            ' ElternVerzeichnisIstOrdner or IstOrdner stays Nothing rather than False; FirmenNr on
            ' the next line uses Integer? so it stays Nothing rather than 0 when the API value is
            ' a plain Integer.
            dmsEntity.ElternVerzeichnisIstOrdner = If(apiEntity.ElternVerzeichnisIstOrdnerSuchen, apiEntity.ElternVerzeichnisIstOrdner, CType(Nothing, Boolean?))
            dmsEntity.FirmenNr = If(apiEntity.FirmenNrSuchen, apiEntity.FirmenNr, CType(Nothing, Integer?))
            dmsEntity.IstOrdner = If(apiEntity.IstOrdnerSuchen, apiEntity.IstOrdner, CType(Nothing, Boolean?))
            dmsEntity.KategorieCodexID = If(apiEntity.KategorieCodexIDSuchen, apiEntity.KategorieCodexID, Nothing)
            dmsEntity.OrdnerBezeichnung = If(apiEntity.OrdnerBezeichnungSuchen, apiEntity.OrdnerBezeichnung, Nothing)
            dmsEntity.VerzeichnisGUID = If(apiEntity.VerzeichnisGUIDSuchen, apiEntity.VerzeichnisGUID, Nothing)

            Return dmsEntity
        End Function
    End Class
End Namespace
