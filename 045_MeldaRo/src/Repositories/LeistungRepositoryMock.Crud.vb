' Keeps Leistung entities in an in-memory list that starts empty and answers the
' ILeistungRepository calls from it, with no database involved. Lookups by LeistNr and Warengruppe
' compare case-insensitively under the invariant culture, while fetching and deleting by record
' use RecordNr. No method writes prefstrErrMsg, so the caller's value passes through unchanged.
Imports Common.ExtensionMethods
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces

Namespace Repositories
Partial Public Class LeistungRepositoryMock : Implements ILeistungRepository

    Private ReadOnly Property AllEntities As List(Of Leistung) = New List(Of Leistung)


    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String) Implements ILeistungRepository.Delete

        ' Removes every entry with that RecordNr, so duplicates go together; an unknown number
        ' leaves the list unchanged.
        AllEntities.RemoveAll(Function(o) o.RecordNr = pintRecordNr)

    End Sub

    Public Function GetByLeistNr(pstrLeistNr As String, ByRef prefstrErrMsg As String) As Leistung Implements ILeistungRepository.GetByLeistNr

        Return AllEntities.FirstOrDefault(Function(o) String.Equals(o.LeistNr, pstrLeistNr, StringComparison.InvariantCultureIgnoreCase))

    End Function

    Public Function GetById(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Leistung Implements ILeistungRepository.GetById

        Return AllEntities.FirstOrDefault(Function(o) o.RecordNr = pintRecordNr)

    End Function

    Public Function GetCountByWarengruppe(pstrWarengruppe As String, ByRef prefstrErrMsg As String) As Integer Implements ILeistungRepository.GetCountByWarengruppe

        ' Delegates to the Warengruppe filter with user filtering off and user 0, arguments that
        ' filter ignores anyway.
        Return GetListByWarengruppe(pstrWarengruppe, False, 0, prefstrErrMsg).Count

    End Function

    Public Function GetList(pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As List(Of Leistung) Implements ILeistungRepository.GetList

        ' Returns the backing list itself and ignores the user arguments, so a caller that adds to
        ' or removes from the result changes the repository's contents.
        Return AllEntities

    End Function

    Public Function GetListByWarengruppe(pstrWarengruppe As String, pbolRhflgBenutzerSpez As Boolean, pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As List(Of Leistung) Implements ILeistungRepository.GetListByWarengruppe

        Return AllEntities.Where(Function(o) String.Equals(o.Warengruppe, pstrWarengruppe, StringComparison.InvariantCultureIgnoreCase)).ToList

    End Function

    Public Sub Insert(pEntity As Leistung, ByRef prefstrErrMsg As String) Implements ILeistungRepository.Insert

        AllEntities.Add(pEntity)

    End Sub

    Public Sub Update(pEntity As Leistung, ByRef prefstrErrMsg As String) Implements ILeistungRepository.Update

        ' Matches on LeistNr, ignoring case, not on RecordNr; if no entry has that LeistNr the
        ' call does nothing and inserts nothing.
        Dim intPos As Integer = AllEntities.FindIndex(Function(o) String.Equals(o.LeistNr, pEntity.LeistNr, StringComparison.InvariantCultureIgnoreCase))
        If intPos >= 0 Then
            AllEntities(intPos) = pEntity.Copy
        End If

    End Sub

End Class
End Namespace
