' Converts an API-side category search filter into the Dms-side filter. CreateDmsEntity allocates
' an empty Dms filter and passes it to UpdateDmsEntity, which copies each criterion only when the
' matching Suchen flag on the API filter is True.
Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop.Mapping
	Public Class KategorieSuchFilterMapper
		Implements IEntityTranslator(Of Utils.CodexSSt.KategorieSuchFilter, API.KategorieSuchFilter)

#Region "Singleton"
		Private Shared _Instance As KategorieSuchFilterMapper = Nothing
		Public Shared ReadOnly Property Instance As KategorieSuchFilterMapper
			Get
				Return If(_Instance, New KategorieSuchFilterMapper())
			End Get
		End Property
		Private Sub New()
		End Sub
#End Region

        Public Function CreateApiEntity(dmsEntity As Utils.CodexSSt.KategorieSuchFilter) As API.KategorieSuchFilter Implements IEntityTranslator(Of Utils.CodexSSt.KategorieSuchFilter, API.KategorieSuchFilter).CreateApiEntity
            Throw New NotImplementedException()
        End Function

        Public Function CreateDmsEntity(apiEntity As API.KategorieSuchFilter) As Utils.CodexSSt.KategorieSuchFilter Implements IEntityTranslator(Of Utils.CodexSSt.KategorieSuchFilter, API.KategorieSuchFilter).CreateDmsEntity
            Return UpdateDmsEntity(New Utils.CodexSSt.KategorieSuchFilter, apiEntity)
        End Function

        Public Function UpdateApiEntity(apiEntity As API.KategorieSuchFilter, dmsEntity As Utils.CodexSSt.KategorieSuchFilter) As API.KategorieSuchFilter Implements IEntityTranslator(Of Utils.CodexSSt.KategorieSuchFilter, API.KategorieSuchFilter).UpdateApiEntity
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' All seven fields are rewritten on every call, so flags that are False clear values
        ''' already present on dmsEntity. Example: BezeichnungSuchen False sets Bezeichnung to
        ''' Nothing even when apiEntity.Bezeichnung holds text.
        ''' </summary>
        Public Function UpdateDmsEntity(dmsEntity As Utils.CodexSSt.KategorieSuchFilter, apiEntity As API.KategorieSuchFilter) As Utils.CodexSSt.KategorieSuchFilter Implements IEntityTranslator(Of Utils.CodexSSt.KategorieSuchFilter, API.KategorieSuchFilter).UpdateDmsEntity
            dmsEntity.AdressgruppeCodexID = If(apiEntity.AdressgruppeCodexIDSuchen, apiEntity.AdressgruppeCodexID, Nothing)
            dmsEntity.Bezeichnung = If(apiEntity.BezeichnungSuchen, apiEntity.Bezeichnung, Nothing)
            ' Main and sub category criteria are gated independently, so either, both or neither
            ' can be set.
            dmsEntity.HauptkategorieCodexID = If(apiEntity.HauptkategorieCodexIDSuchen, apiEntity.HauptkategorieCodexID, Nothing)
            ' The Boolean? cast keeps the If result nullable, so an unflagged IstIntern,
            ' IstVorlage or NurTextErlaubt becomes Nothing rather than False.
            dmsEntity.IstIntern = If(apiEntity.IstInternSuchen, apiEntity.IstIntern, CType(Nothing, Boolean?))
            dmsEntity.IstVorlage = If(apiEntity.IstVorlageSuchen, apiEntity.IstVorlage, CType(Nothing, Boolean?))
            dmsEntity.NurTextErlaubt = If(apiEntity.NurTextErlaubtSuchen, apiEntity.NurTextErlaubt, CType(Nothing, Boolean?))
            dmsEntity.UnterkategorieCodexID = If(apiEntity.UnterkategorieCodexIDSuchen, apiEntity.UnterkategorieCodexID, Nothing)

            Return dmsEntity
        End Function
    End Class
End Namespace
