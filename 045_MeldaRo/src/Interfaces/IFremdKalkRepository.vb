' Declares FremdKalk data access as its own contract, independent of IRepositoryBase, with records
' addressed by an Integer Nummer and each member passing error text back ByRef.
Namespace Interfaces
  Public Interface IFremdKalkRepository

    Sub Delete( _
       ByVal pintNummer As Integer, _
       ByRef prefstrErrMsg As String)

    Function GetByNummer( _
       ByVal pintNummer As Integer, _
       ByRef prefstrErrMsg As String) As Entities.FremdKalk

    Function GetList( _
       ByRef prefstrErrMsg As String) As List(Of Entities.FremdKalk)

    Sub Insert( _
       ByVal pEntity As Entities.FremdKalk, _
       ByRef prefstrErrMsg As String)

    Sub Update( _
       ByVal pEntity As Entities.FremdKalk, _
       ByRef prefstrErrMsg As String)

  End Interface
End Namespace
