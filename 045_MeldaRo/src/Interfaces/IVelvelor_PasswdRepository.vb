' Extends the base CRUD contract for Velvelor_Passwd with a lookup by Integer Nummer.
Namespace Interfaces
  Public Interface IVelvelor_PasswdRepository
    Inherits IRepositoryBase(Of Entities.Velvelor_Passwd)

    Function GetByNummer( _
       ByVal pintNummer As Integer, _
       ByRef prefstrErrMsg As String) As Entities.Velvelor_Passwd

  End Interface
End Namespace
