' Extends the base WLGruppe CRUD contract with a lookup by Gruppe string.
Namespace Interfaces
  Public Interface IWLGruppeRepository
    Inherits IRepositoryBase(Of Entities.WLGruppe)

    Function GetByGruppe( _
       ByVal pstrGruppe As String, _
       ByRef prefstrErrMsg As String) As Entities.WLGruppe

  End Interface
End Namespace
