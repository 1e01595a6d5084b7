' Keeps Fremdleistung entities in an in-memory list that starts empty, implementing the same
' interface as the database repository without any SQL. No method here sets the error text, and
' GetList ignores the SQL and parameters passed to it. Both GetList overloads return the stored
' list itself, so changes a caller makes to that list change the mock's data.
Imports Entities
Imports Interfaces

Namespace Repositories
  Public Class FremdleistungRepositoryMock
    Implements IFremdleistungRepository

    Private _AllEntities As List(Of Fremdleistung)
    Private ReadOnly Property AllEntities() As List(Of Fremdleistung)
      Get
        If IsNothing(_AllEntities) Then
          _AllEntities = New List(Of Fremdleistung)
          With _AllEntities
          End With
        End If
        Return _AllEntities
      End Get
    End Property

    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String) Implements IFremdleistungRepository.Delete
      ' Removes every entry with that number; nothing happens if none matches.
      AllEntities.RemoveAll(Function(o) o.RecordNr = pintRecordNr)
    End Sub
    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Fremdleistung Implements IFremdleistungRepository.GetByRecordNr
      Return AllEntities.FirstOrDefault(Function(o) o.RecordNr = pintRecordNr)
    End Function
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Fremdleistung) Implements IFremdleistungRepository.GetList
      Return AllEntities
    End Function
    Public Function GetList(pstrAddSQL As String, pdicParams As System.Collections.Generic.Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Fremdleistung) Implements IFremdleistungRepository.GetList
      Return AllEntities
    End Function
    Public Sub Insert(pEntity As Fremdleistung, ByRef prefstrErrMsg As String) Implements IFremdleistungRepository.Insert
      ' The entity is added as given, with no RecordNr assigned, so several entries can share one
      ' number.
      AllEntities.Add(pEntity)
    End Sub
    Public Sub Update(pEntity As Fremdleistung, ByRef prefstrErrMsg As String) Implements IFremdleistungRepository.Update
      Dim intIDX = AllEntities.FindIndex(Function(o) o.RecordNr = pEntity.RecordNr)
      ' Replaces the first entry with the same RecordNr; an unknown number leaves the list
      ' unchanged.
      If intIDX >= 0 Then AllEntities(intIDX) = pEntity
    End Sub
  End Class
End Namespace
