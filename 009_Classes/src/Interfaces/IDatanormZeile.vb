' Declares a settable VerarbeitungsKz string and a read-only ZeilenArt string for each
' implementing line type.
#Region "Imports"

#End Region

Namespace Interfaces
    Public Interface IDatanormZeile
#Region "Members"
        Property VerarbeitungsKz As String
        ReadOnly Property ZeilenArt As String
#End Region

    End Interface
End Namespace
