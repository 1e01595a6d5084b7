' Keeps ProjektPosition records in an in-memory list and serves the repository interface from it,
' with no storage behind it. Records are matched on PrjNr and Schluessel ignoring case, plus an
' exact Variante. None of the methods writes to the error message argument.
Imports MeldaRo.Interfaces
Imports MeldaRo.Entities
Imports Common.ExtensionMethods

Namespace Repositories
    Partial Public Class ProjektPositionRepositoryMock
        Implements IProjektPositionRepository

        ''' <summary>
        ''' Shared by every method below; it starts empty and lives as long as the mock instance.
        ''' </summary>
        Private ReadOnly Property AllEntities As List(Of ProjektPosition) = New List(Of ProjektPosition)

#Region "IProjektPositionRepository"

        Public Sub Delete(pstrPrjNr As String, pstrSchluessel As String, pintVariante As Integer, ByRef prefstrErrMsg As String) Implements IProjektPositionRepository.Delete
            ' Removes every matching record, including duplicates left by Insert; no match is a
            ' silent no-op.
            AllEntities.RemoveAll(Function(o) String.Equals(o.PrjNr, pstrPrjNr, StringComparison.InvariantCultureIgnoreCase) And
                                        String.Equals(o.Schluessel, pstrSchluessel, StringComparison.InvariantCultureIgnoreCase) And
                                        o.Variante = pintVariante)
        End Sub

        Public Function GetByPrjNrSchluesselVariante(pstrPrjNr As String, pstrSchluessel As String, pintVariante As Integer, ByRef prefstrErrMsg As String) As ProjektPosition Implements IProjektPositionRepository.GetByPrjNrSchluesselVariante
            ' Returns Nothing when nothing matches; with duplicates, the earliest inserted wins.
            ' The stored instance itself is returned, so changes to it alter the list.
            Return AllEntities.FirstOrDefault(Function(o) String.Equals(o.PrjNr, pstrPrjNr, StringComparison.InvariantCultureIgnoreCase) And
                                        String.Equals(o.Schluessel, pstrSchluessel, StringComparison.InvariantCultureIgnoreCase) And
                                        o.Variante = pintVariante)
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of ProjektPosition) Implements IProjektPositionRepository.GetList
            ' Hands out the live list, so a caller adding or removing items changes the store.
            Return AllEntities
        End Function

        Public Function GetListByPrjNr(pstrPrjNr As String, pintVariante As Integer, ByRef prefstrErrMsg As String) As List(Of ProjektPosition) Implements IProjektPositionRepository.GetListByPrjNr
            ' Schluessel is ignored here; the result is a new list sorted ascending by LfdNr.
            Return AllEntities.Where(Function(o) String.Equals(o.PrjNr, pstrPrjNr, StringComparison.InvariantCultureIgnoreCase) And
                                        o.Variante = pintVariante).OrderBy(Function(o) o.LfdNr).ToList()
        End Function

        Public Sub Insert(pEntity As ProjektPosition, ByRef prefstrErrMsg As String) Implements IProjektPositionRepository.Insert
            ' No duplicate-key check, so the same key can be inserted twice.
            AllEntities.Add(pEntity)
        End Sub

        Public Sub Update(pEntity As ProjektPosition, ByRef prefstrErrMsg As String) Implements IProjektPositionRepository.Update
            Dim lst = AllEntities

            Dim i = lst.FindIndex(Function(o) String.Equals(o.PrjNr, pEntity.PrjNr, StringComparison.InvariantCultureIgnoreCase) And
                                        String.Equals(o.Schluessel, pEntity.Schluessel, StringComparison.InvariantCultureIgnoreCase) And
                                        o.Variante = pEntity.Variante)

            ' Only the first match is replaced; with no match the list stays unchanged rather than
            ' gaining the entity.
            If i >= 0 Then
                lst(i) = pEntity.Copy
            End If

        End Sub

#End Region

    End Class

End Namespace
