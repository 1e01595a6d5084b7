' Loads one address or project record through the matching repository and turns a repository error
' into a German message that names the record. Both functions clear the ByRef message first, so an
' empty message on return means the repository reported no error. On error they return Nothing,
' and the message holds the record description, a blank line, then the repository's own text.
Option Strict On

Namespace Classes
Public Class Data

	Public Shared Function GetAdresseByNr(ByVal pDA As Common.VB.Classes.DataAccess, ByVal pstrKundenNr As String, ByVal penuAdressgruppe As Common.VB.Data.Entities.EnumAdressgruppe, ByRef prefstrErrMsg As String) As Common.VB.Data.Entities.Adresse
		prefstrErrMsg = ""

		Dim intRepo = New Common.VB.Data.Repositories.AdresseRepository(pDA, penuAdressgruppe)
		Dim strErrMsg As String = ""
		Dim adr As Common.VB.Data.Entities.Adresse = intRepo.GetByKundenNr(pstrKundenNr, strErrMsg)
		If Not String.IsNullOrEmpty(strErrMsg) Then
			prefstrErrMsg = "Fehler beim Laden der " & penuAdressgruppe.ToString & "-Adresse " & pstrKundenNr & " aus der Datenbank" & vbCrLf & vbCrLf & strErrMsg
			Return Nothing
		End If

		' A Nothing from the repository with no error text is passed on as Nothing with an empty
		' message.
		Return adr
	End Function

	Public Shared Function GetProjektByNr(ByVal pDA As Common.VB.Classes.DataAccess, ByVal pstrPrjRepNr As String, ByVal pbolReparatur As Boolean, ByRef prefstrErrMsg As String) As Common.VB.Data.Entities.IVormaske
		prefstrErrMsg = ""
		Dim strErrMsg As String = ""

		Dim intPrj As Common.VB.Data.Entities.IVormaske
		' The flag picks the repository: True looks the number up as a repair project's RepNr,
		' False as a normal project's PrjNr; both return an IVormaske.
		If pbolReparatur Then
			Dim intRepo = New Common.VB.Data.Repositories.RepVormaskeRepository(pDA)
			intPrj = intRepo.GetByRepNr(pstrPrjRepNr, strErrMsg)
		Else
			Dim intRepo = New Common.VB.Data.Repositories.PrjVormaskeRepository(pDA)
			intPrj = intRepo.GetByPrjNr(pstrPrjRepNr, strErrMsg)
		End If

		If Not String.IsNullOrEmpty(strErrMsg) Then
			prefstrErrMsg = "Fehler beim Laden des " & If(pbolReparatur, "Reparatur-", "") & "Projekts " & pstrPrjRepNr & " aus der Datenbank" & vbCrLf & vbCrLf & strErrMsg
			Return Nothing
		End If

		Return intPrj
	End Function

End Class
End Namespace
