' Declares two-way translation between a Dms entity type and an API entity type.
Namespace Dokumentenmanagement.Interop.Mapping
	Public Interface IEntityTranslator(Of TDmsEntity, TApiEntity)
		Function CreateApiEntity(dmsEntity As TDmsEntity) As TApiEntity
		Function CreateDmsEntity(apiEntity As TApiEntity) As TDmsEntity

		''' <summary>
		''' In the mappers here, Update methods fill the first argument from the second and return
		''' it.
		''' </summary>
		Function UpdateApiEntity(apiEntity As TApiEntity, dmsEntity As TDmsEntity) As TApiEntity
		Function UpdateDmsEntity(dmsEntity As TDmsEntity, apiEntity As TApiEntity) As TDmsEntity
	End Interface
End Namespace
