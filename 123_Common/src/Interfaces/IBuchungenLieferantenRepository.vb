' Data-access contract for BuchungenLieferanten entities. Reads return a list or one entity,
' writes return nothing, and every member also takes a ByRef error-message string. GetListOpenOnly
' takes a user ID, while single records are fetched and deleted by BuchungsNr.
Imports Common.VB.Data

Namespace Interfaces
Public Interface IBuchungenLieferantenRepository

	'-------------
	' GetList...
	'-------------
	Function GetListOpenOnly(pintUserID As Integer, ByRef prefstrErrMsg As String) As List(Of Entities.BuchungenLieferanten)
	Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.BuchungenLieferanten)
	Function GetByBuchungsNr(pintBuchungsNr As Integer, ByRef prefstrErrMsg As String) As Entities.BuchungenLieferanten

	'-----------
	' CRUD
	'-----------
	Sub Insert(pEntity As Entities.BuchungenLieferanten, ByRef prefstrErrMsg As String)
	Sub Update(pEntity As Entities.BuchungenLieferanten, ByRef prefstrErrMsg As String)
	Sub Delete(pintBuchungsNr As Integer, ByRef prefstrErrMsg As String)

End Interface
End Namespace
