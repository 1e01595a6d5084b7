' Builds API-side categories from Dms-side categories; CreateApiEntity allocates a new object and
' fills it through UpdateApiEntity. The mapping is not purely one-to-one by name: identifier
' fields are renamed and a collection is flattened into text.
Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop.Mapping
	Public Class KategorieMapper
		Implements IEntityTranslator(Of Utils.CodexSSt.Kategorie, API.Kategorie)

#Region "Singleton"
		Private Shared _Instance As KategorieMapper = Nothing
		Public Shared ReadOnly Property Instance As KategorieMapper
			Get
				Return If(_Instance, New KategorieMapper())
			End Get
		End Property
		''' <summary>
		''' Private so callers reach the mapper only through Instance.
		''' </summary>
		Private Sub New()
		End Sub
#End Region

        Public Function CreateApiEntity(dmsEntity As Utils.CodexSSt.Kategorie) As API.Kategorie Implements IEntityTranslator(Of Utils.CodexSSt.Kategorie, API.Kategorie).CreateApiEntity
            Return UpdateApiEntity(New API.Kategorie, dmsEntity)
        End Function

        Public Function CreateDmsEntity(apiEntity As API.Kategorie) As Utils.CodexSSt.Kategorie Implements IEntityTranslator(Of Utils.CodexSSt.Kategorie, API.Kategorie).CreateDmsEntity
            Throw New NotImplementedException()
        End Function

        Public Function UpdateApiEntity(apiEntity As API.Kategorie, dmsEntity As Utils.CodexSSt.Kategorie) As API.Kategorie Implements IEntityTranslator(Of Utils.CodexSSt.Kategorie, API.Kategorie).UpdateApiEntity
            apiEntity.Bezeichnung = dmsEntity.Bezeichnung
            ' The Dms CodexID becomes KategorieID, and the parent's CodexID becomes
            ' ElternKategorieID on the next line.
            apiEntity.KategorieID = dmsEntity.CodexID
            apiEntity.ElternKategorieID = dmsEntity.ElternKategorieCodexID
            apiEntity.KategorieGUID = dmsEntity.KategorieGUID
            apiEntity.NurTextErlaubt = dmsEntity.NurTextErlaubt
            ' String.Join turns the collection into comma-separated text without spaces; for
            ' example, elements 3 and 7 give "3,7".
            apiEntity.AdressgruppenCodexIDs = String.Join(",", dmsEntity.AdressgruppenCodexIDs)
            apiEntity.IstIntern = dmsEntity.IstIntern
            apiEntity.IstVorlage = dmsEntity.IstVorlage

            Return apiEntity
        End Function

        Public Function UpdateDmsEntity(dmsEntity As Utils.CodexSSt.Kategorie, apiEntity As API.Kategorie) As Utils.CodexSSt.Kategorie Implements IEntityTranslator(Of Utils.CodexSSt.Kategorie, API.Kategorie).UpdateDmsEntity
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
