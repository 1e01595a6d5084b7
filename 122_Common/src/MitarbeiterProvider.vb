' Feeds an autocomplete box with the held employees whose Name1 contains the typed filter text,
' ignoring case.
Imports AutoCompleteTextBox.Editors
Imports Common.VB.Data.Entities

Public Class MitarbeiterProvider
    Implements ISuggestionProvider

    Private ReadOnly _Mitarbeiter As IEnumerable(Of Mitarbeiter)

    Sub New(pMitarbeiter As IEnumerable(Of Mitarbeiter))
        _Mitarbeiter = pMitarbeiter
    End Sub

    Public Function GetSuggestions(filter As String) As System.Collections.IEnumerable Implements ISuggestionProvider.GetSuggestions
        ' An empty filter matches everyone because IndexOf returns 0; the query runs lazily on
        ' enumeration.
        Return _Mitarbeiter.Where(Function(x) x.Name1.IndexOf(filter, StringComparison.OrdinalIgnoreCase) >= 0)
    End Function

End Class
