' Extends the base CRUD contract for ArtikelBild with a lookup by article number.
Namespace Interfaces
  Public Interface IArtikelBildRepository
    Inherits IRepositoryBase(Of Entities.ArtikelBild)

    Function GetByArtikelNr( _
       ByVal pstrArtikelNr As String, _
       ByRef prefstrErrMsg As String) As Entities.ArtikelBild

  End Interface
End Namespace
