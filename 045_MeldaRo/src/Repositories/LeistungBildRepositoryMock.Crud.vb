Imports Common.ExtensionMethods
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces

Namespace Repositories
    Partial Public Class LeistungBildRepositoryMock
        Implements ILeistungBildRepository

        ''' <summary>
        ''' Every method reads and changes this list in place, and GetList hands out this same
        ''' instance.
        ''' </summary>
        Private ReadOnly Property AllEntities As List(Of LeistungBild) = New List(Of LeistungBild)

        ''' <summary>
        ''' Removes every match, so duplicate pairs all go at once; if nothing matches, the list
        ''' stays unchanged and no error is reported.
        ''' </summary>
        Public Sub Delete(pstrLeistNr As String, pstrBildPfad As String, ByRef prefstrErrMsg As String) Implements ILeistungBildRepository.Delete
            AllEntities.RemoveAll(Function(o) String.Equals(o.LeistNr, pstrLeistNr, StringComparison.InvariantCultureIgnoreCase) _
                                              And String.Equals(o.BildPfad, pstrBildPfad, StringComparison.InvariantCultureIgnoreCase))
        End Sub

        Public Function GetByLeistNrBildPfad(pstrLeistNr As String, pstrBildPfad As String, ByRef prefstrErrMsg As String) As LeistungBild Implements ILeistungBildRepository.GetByLeistNrBildPfad
            ' Returns the first matching entry or Nothing, and this is the stored object itself,
            ' not a copy.
            Return AllEntities.FirstOrDefault(Function(o) String.Equals(o.LeistNr, pstrLeistNr, StringComparison.InvariantCultureIgnoreCase) _
                                                          And String.Equals(o.BildPfad, pstrBildPfad, StringComparison.InvariantCultureIgnoreCase))
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of LeistungBild) Implements ILeistungBildRepository.GetList
            Return AllEntities
        End Function

        Public Function GetListByLeistNr(pstrLeistNr As String, ByRef prefstrErrMsg As String) As List(Of LeistungBild) Implements ILeistungBildRepository.GetListByLeistNr
            ' ToList builds a new list, so adding or removing here does not touch AllEntities,
            ' unlike the list GetList returns.
            Return AllEntities.Where(Function(o) String.Equals(o.LeistNr, pstrLeistNr, StringComparison.InvariantCultureIgnoreCase)).ToList
        End Function

        Public Sub Insert(pEntity As LeistungBild, ByRef prefstrErrMsg As String) Implements ILeistungBildRepository.Insert
            AllEntities.Add(pEntity)
        End Sub

        Public Sub Update(pEntity As LeistungBild, ByRef prefstrErrMsg As String) Implements ILeistungBildRepository.Update
            Dim ind As Integer = AllEntities.FindIndex(Function(o) String.Equals(o.LeistNr, pEntity.LeistNr, StringComparison.InvariantCultureIgnoreCase) _
                                                                   And String.Equals(o.BildPfad, pEntity.BildPfad, StringComparison.InvariantCultureIgnoreCase))

            ' The match is replaced by pEntity.Copy() rather than pEntity. If no entry has the
            ' same key pair, nothing happens; Update never inserts.
            If ind >= 0 Then AllEntities(ind) = pEntity.Copy()
        End Sub
    End Class
End Namespace
