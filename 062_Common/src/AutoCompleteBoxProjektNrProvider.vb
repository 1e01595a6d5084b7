' Supplies auto-complete suggestions by filtering a fixed project selection list with two optional
' flags and a prefix match, returning the matching project numbers.
Imports AutoCompleteTextBox.Editors

Public Class AutoCompleteBoxProjektNrProvider
	Implements ISuggestionProvider

	Public Property NurProjekte As Boolean
	Public Property NurAktive As Boolean

	Private ReadOnly _ProjektAuswahlListe As IEnumerable(Of DataObjects.ProjektAuswahl)
	Public Sub New(pProjektAuswahlListe As IEnumerable(Of DataObjects.ProjektAuswahl))
		_ProjektAuswahlListe = pProjektAuswahlListe
	End Sub

	Public Function GetSuggestions(filter As String) As IEnumerable Implements ISuggestionProvider.GetSuggestions

		' Without a list there is nothing to suggest, so an empty list is returned instead of an
		' error.
		If IsNothing(_ProjektAuswahlListe) Then Return New List(Of String)

		Dim query = _ProjektAuswahlListe

		If NurProjekte Then
			query = query.Where(Function(p) p.Reparatur = False)
		End If

		If NurAktive Then
			query = query.Where(Function(p) p.Aktiviert = True)
		End If

		' Entries without a number are dropped, and StartsWith is case-sensitive, so filter "12"
		' matches "123" but not "012".
		query = query.Where(Function(p) Not IsNothing(p.PrjNr) AndAlso p.PrjNr.StartsWith(filter))

		Return (From p In query Select p.PrjNr).ToList()

	End Function
End Class
