' Data-access contract for Materialwerte entities, with every member taking a ByRef error-message
' string. The second GetList overload takes extra SQL text plus a name-to-value parameter
' dictionary. Records are read by RecordNr but deleted by an Id.
Imports Common.VB.Data

Namespace Interfaces
Public Interface IMaterialwerteRepository

	'-------------
	' GetList...
	'-------------
	Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.Materialwerte)
	Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.Materialwerte)
	Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Entities.Materialwerte

	'-----------
	' CRUD
	'-----------
	Sub Insert(pEntity As Entities.Materialwerte, ByRef prefstrErrMsg As String)
	Sub Update(pEntity As Entities.Materialwerte, ByRef prefstrErrMsg As String)
	Sub Delete(pintId As Integer, ByRef prefstrErrMsg As String)

End Interface
End Namespace
