' Declares three read-only and two settable string properties that each implementing Datanorm
' object exposes.
#Region "Imports"

#End Region

Namespace Interfaces
    Public Interface IDatanormObjekt
#Region "Members"
        ReadOnly Property ObjektArt As String
        ReadOnly Property DatanormKz As String
        ReadOnly Property LieferantNr As String
        Property AktionInDb As String
        Property Zeilenart As String
#End Region

    End Interface
End Namespace
