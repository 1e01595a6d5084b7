' Builds API-side directory entities from Dms-side ones; CreateApiEntity allocates an empty API
' object and fills it through UpdateApiEntity. The mapper holds no state besides the shared
' Instance field.
Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop.Mapping
	Public Class VerzeichnisMapper
		Implements IEntityTranslator(Of Utils.CodexSSt.Verzeichnis, API.Verzeichnis)

#Region "Singleton"
		Private Shared _Instance As VerzeichnisMapper = Nothing
		Public Shared ReadOnly Property Instance As VerzeichnisMapper
			Get
				Return If(_Instance, New VerzeichnisMapper())
			End Get
		End Property
		''' <summary>
		''' Private so callers reach the mapper only through Instance.
		''' </summary>
		Private Sub New()
		End Sub
#End Region

        Public Function CreateApiEntity(dmsEntity As Utils.CodexSSt.Verzeichnis) As API.Verzeichnis Implements IEntityTranslator(Of Utils.CodexSSt.Verzeichnis, API.Verzeichnis).CreateApiEntity
            Return UpdateApiEntity(New API.Verzeichnis, dmsEntity)
        End Function

        Public Function CreateDmsEntity(apiEntity As API.Verzeichnis) As Utils.CodexSSt.Verzeichnis Implements IEntityTranslator(Of Utils.CodexSSt.Verzeichnis, API.Verzeichnis).CreateDmsEntity
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Writes eight fields onto the passed apiEntity in place and returns that same object; API
        ''' fields not listed here keep whatever they held before.
        ''' </summary>
        Public Function UpdateApiEntity(apiEntity As API.Verzeichnis, dmsEntity As Utils.CodexSSt.Verzeichnis) As API.Verzeichnis Implements IEntityTranslator(Of Utils.CodexSSt.Verzeichnis, API.Verzeichnis).UpdateApiEntity
            apiEntity.AdresseKey = dmsEntity.AdresseKey
            apiEntity.AuftragKey = dmsEntity.AuftragKey
            ' ElternVerzeichnisGUID is copied as a plain value; the parent directory itself is not
            ' looked up or mapped here.
            apiEntity.ElternVerzeichnisGUID = dmsEntity.ElternVerzeichnisGUID
            apiEntity.FirmenNr = dmsEntity.FirmenNr
            apiEntity.KategorieCodexID = dmsEntity.KategorieCodexID
            apiEntity.OrdnerBezeichnung = dmsEntity.OrdnerBezeichnung
            apiEntity.OrdnerPfad = dmsEntity.OrdnerPfad
            apiEntity.VerzeichnisGUID = dmsEntity.VerzeichnisGUID

            Return apiEntity
        End Function

        Public Function UpdateDmsEntity(dmsEntity As Utils.CodexSSt.Verzeichnis, apiEntity As API.Verzeichnis) As Utils.CodexSSt.Verzeichnis Implements IEntityTranslator(Of Utils.CodexSSt.Verzeichnis, API.Verzeichnis).UpdateDmsEntity
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
