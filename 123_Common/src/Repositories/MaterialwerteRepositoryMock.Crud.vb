' Serves the repository interface's CRUD calls from an in-memory list of Materialwerte, using
' RecordNr as the key. Insert appends, Update replaces in place, Delete removes, and both GetList
' overloads return that same list. None of the methods writes to the error message argument.
Namespace Repositories
Partial Public Class MaterialwerteRepositoryMock
    Implements Interfaces.IMaterialwerteRepository

    Private ReadOnly Property AllEntities As List(Of Entities.Materialwerte)

#Region "Public Methods"

    ''' <summary>
    ''' Removes every entry with this RecordNr, including duplicates; an unknown number leaves the
    ''' list unchanged.
    ''' </summary>
    Public Sub Delete(ByVal pintRecordNr As Integer,
                ByRef prefstrErrMsg As String) Implements Interfaces.IMaterialwerteRepository.Delete
        AllEntities.RemoveAll(Function(elem) elem.RecordNr = pintRecordNr)
    End Sub

    Public Function GetByRecordNr(ByVal pintRecordNr As Integer,
                                  ByRef prefstrErrMsg As String) As Entities.Materialwerte Implements Interfaces.IMaterialwerteRepository.GetByRecordNr
        ' Returns the first match, or Nothing when none exists.
        Return AllEntities.FirstOrDefault(Function(elem) elem.RecordNr = pintRecordNr)
    End Function

    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.Materialwerte) Implements Interfaces.IMaterialwerteRepository.GetList
        Return AllEntities
    End Function

    ''' <summary>
    ''' The SQL fragment and its parameters are ignored, so no filtering takes place.
    ''' </summary>
    Public Function GetList(ByVal pstrAddSQL As String,
                            ByVal pdicParams As Dictionary(Of String, Object),
                            ByRef prefstrErrMsg As String) As List(Of Entities.Materialwerte) Implements Interfaces.IMaterialwerteRepository.GetList
        Return AllEntities
    End Function

    Public Sub Insert(ByVal pEntity As Entities.Materialwerte,
               ByRef prefstrErrMsg As String) Implements Interfaces.IMaterialwerteRepository.Insert
        ' There is no RecordNr check, so duplicates can be inserted.
        AllEntities.Add(pEntity)
    End Sub

    Public Sub Update(ByVal pEntity As Entities.Materialwerte,
               ByRef prefstrErrMsg As String) Implements Interfaces.IMaterialwerteRepository.Update
        ' Only the first match is replaced; an unknown RecordNr makes Update do nothing instead of
        ' inserting.
        Dim intIndex = AllEntities.FindIndex(Function(elem) elem.RecordNr = pEntity.RecordNr)
        If intIndex >= 0 Then
            AllEntities(intIndex) = pEntity
        End If
    End Sub

#End Region

End Class
End Namespace
