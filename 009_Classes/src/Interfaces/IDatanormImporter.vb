' Declares one import method that takes a file path and returns a list of strings.
#Region "Imports"

#End Region

Namespace Interfaces
    Public Interface IDatanormImporter
        Function ImportDatanormDatei(pstrPfadDatei As String) As List(Of String)
    End Interface
End Namespace
