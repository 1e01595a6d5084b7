' Serves IBuchungenLieferantenRepository from an in-memory list: Insert appends, Update and Delete
' match on BuchungsNr, and the list queries return that list. All members share the list, so each
' call sees the changes made by earlier calls, and no method writes the error-message argument.
Imports Entities
Imports Interfaces

Namespace Repositories
Public Class BuchungenLieferantenRepositoryMock
    Implements IBuchungenLieferantenRepository

    Private _AllEntities As List(Of BuchungenLieferanten)
    ''' <summary>
    ''' Created on first access, so every member works on one list without needing a constructor.
    ''' </summary>
    Private ReadOnly Property AllEntities As List(Of BuchungenLieferanten)
        Get
            If IsNothing(_AllEntities) Then
                _AllEntities = New List(Of BuchungenLieferanten)
            End If
            Return _AllEntities
        End Get
    End Property

    Public Sub Delete(pintBuchungsNr As Integer, ByRef prefstrErrMsg As String) Implements IBuchungenLieferantenRepository.Delete
        ' Removes all entries with this number, including duplicates that Insert allowed; an
        ' unknown number removes nothing.
        AllEntities.RemoveAll(Function(o) o.BuchungsNr = pintBuchungsNr)
    End Sub

    Public Function GetByBuchungsNr(pintBuchungsNr As Integer, ByRef prefstrErrMsg As String) As BuchungenLieferanten Implements IBuchungenLieferantenRepository.GetByBuchungsNr
        Return AllEntities.FirstOrDefault(Function(o) o.BuchungsNr = pintBuchungsNr)
    End Function

    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of BuchungenLieferanten) Implements IBuchungenLieferantenRepository.GetList
        Return AllEntities
    End Function

    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of BuchungenLieferanten)
        Return AllEntities
    End Function

    Public Function GetListOpenOnly(pintUserID As Integer, ByRef prefstrErrMsg As String) As List(Of BuchungenLieferanten) Implements IBuchungenLieferantenRepository.GetListOpenOnly
        ' Ignores the user ID and returns every entry, as the same list object the repository
        ' holds.
        Return AllEntities
    End Function

    Public Sub Insert(pEntity As BuchungenLieferanten, ByRef prefstrErrMsg As String) Implements IBuchungenLieferantenRepository.Insert
        AllEntities.Add(pEntity)
    End Sub

    Public Sub Update(pEntity As BuchungenLieferanten, ByRef prefstrErrMsg As String) Implements IBuchungenLieferantenRepository.Update
        Dim intIndex As Integer = AllEntities.FindIndex(Function(o) o.BuchungsNr = pEntity.BuchungsNr)
        ' Replaces only the first match; when nothing matches, nothing is added.
        If intIndex >= 0 Then AllEntities(intIndex) = pEntity
    End Sub

End Class
End Namespace
