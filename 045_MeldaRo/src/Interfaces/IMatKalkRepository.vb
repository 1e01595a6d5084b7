' Declares MatKalk data access with the same shape: Integer Nummer for delete and fetch, plus
' list, insert and update, errors via ByRef message.
Namespace Interfaces
  Public Interface IMatKalkRepository

    Sub Delete( _
       ByVal pintNummer As Integer, _
       ByRef prefstrErrMsg As String)

    Function GetByNummer( _
       ByVal pintNummer As Integer, _
       ByRef prefstrErrMsg As String) As Entities.MatKalk

    Function GetList( _
       ByRef prefstrErrMsg As String) As List(Of Entities.MatKalk)

    Sub Insert( _
       ByVal pEntity As Entities.MatKalk, _
       ByRef prefstrErrMsg As String)

    Sub Update( _
       ByVal pEntity As Entities.MatKalk, _
       ByRef prefstrErrMsg As String)

  End Interface
End Namespace
