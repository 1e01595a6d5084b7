' Declares LohnKalk data access: delete and fetch by an Integer Nummer, list all, insert and
' update, each returning error text through the ByRef message.
Namespace Interfaces
  Public Interface ILohnKalkRepository

    Sub Delete( _
       ByVal pintNummer As Integer, _
       ByRef prefstrErrMsg As String)

    Function GetByNummer( _
       ByVal pintNummer As Integer, _
       ByRef prefstrErrMsg As String) As Entities.LohnKalk

    Function GetList( _
       ByRef prefstrErrMsg As String) As List(Of Entities.LohnKalk)

    Sub Insert( _
       ByVal pEntity As Entities.LohnKalk, _
       ByRef prefstrErrMsg As String)

    Sub Update( _
       ByVal pEntity As Entities.LohnKalk, _
       ByRef prefstrErrMsg As String)

  End Interface
End Namespace
