' Extends the base CRUD contract for ArtikelReihenfolge with one lookup keyed by article number,
' user number and order number together.
Namespace Interfaces
  Public Interface IArtikelReihenfolgeRepository
    Inherits IRepositoryBase(Of Entities.ArtikelReihenfolge)

    Function GetByArtikelNrBenutzerNrReihenfolgeNr( _
       ByVal pstrArtikelNr As String, _
       ByVal pintBenutzerNr As Integer, _
       ByVal pintReihenfolgeNr As Integer, _
       ByRef prefstrErrMsg As String) As Entities.ArtikelReihenfolge

  End Interface
End Namespace
