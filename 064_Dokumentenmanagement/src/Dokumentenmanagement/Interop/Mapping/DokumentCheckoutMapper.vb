' Copies checkout data from the Dms-side entity onto the API-side entity. CreateApiEntity
' allocates a fresh API object and hands it to UpdateApiEntity, so the field list exists in one
' place. The class holds no state besides the shared Instance field, so any instance maps the same
' way.
Imports Dokumentenmanagement.API

Namespace Dokumentenmanagement.Interop.Mapping
    Public Class DokumentCheckoutMapper
        Implements IEntityTranslator(Of Utils.CodexSSt.DokumentCheckout, API.DokumentCheckout)

#Region "Singleton"
        Private Shared _Instance As DokumentCheckoutMapper = Nothing
        Public Shared ReadOnly Property Instance As DokumentCheckoutMapper
            Get
                Return If(_Instance, New DokumentCheckoutMapper())
            End Get
        End Property
        ''' <summary>
        ''' Private so that callers outside the class obtain a mapper through Instance.
        ''' </summary>
        Private Sub New()
        End Sub
#End Region

        Public Function CreateApiEntity(dmsEntity As Utils.CodexSSt.DokumentCheckout) As API.DokumentCheckout Implements IEntityTranslator(Of Utils.CodexSSt.DokumentCheckout, API.DokumentCheckout).CreateApiEntity
            Return UpdateApiEntity(New API.DokumentCheckout, dmsEntity)
        End Function

        Public Function CreateDmsEntity(apiEntity As API.DokumentCheckout) As Utils.CodexSSt.DokumentCheckout Implements IEntityTranslator(Of Utils.CodexSSt.DokumentCheckout, API.DokumentCheckout).CreateDmsEntity
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Overwrites the five checkout fields on the passed object in place and returns that same
        ''' object; API fields not listed here keep their previous values.
        ''' </summary>
        Public Function UpdateApiEntity(apiEntity As API.DokumentCheckout, dmsEntity As Utils.CodexSSt.DokumentCheckout) As API.DokumentCheckout Implements IEntityTranslator(Of Utils.CodexSSt.DokumentCheckout, API.DokumentCheckout).UpdateApiEntity
            apiEntity.AusgechecktAm = dmsEntity.AusgechecktAm
            apiEntity.AusgechecktDurch = dmsEntity.AusgechecktDurch
            apiEntity.Computer = dmsEntity.Computer
            apiEntity.DokumentGUID = dmsEntity.DokumentGUID
            apiEntity.Programm = dmsEntity.Programm

            Return apiEntity
        End Function

        Public Function UpdateDmsEntity(dmsEntity As Utils.CodexSSt.DokumentCheckout, apiEntity As API.DokumentCheckout) As Utils.CodexSSt.DokumentCheckout Implements IEntityTranslator(Of Utils.CodexSSt.DokumentCheckout, API.DokumentCheckout).UpdateDmsEntity
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
