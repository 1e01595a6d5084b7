' Generic CRUD contract that several repositories inherit: rows are addressed by an Integer Id,
' and each member returns error text through the ByRef prefstrErrMsg.
Namespace Interfaces
  Public Interface IRepositoryBase(Of TEntity)

    Sub Delete( _
       ByVal pintId As Integer, _
       ByRef prefstrErrMsg As String)

    Function GetById( _
       ByVal pintId As Integer, _
       ByRef prefstrErrMsg As String) As TEntity

    Function GetList( _
       ByRef prefstrErrMsg As String) As List(Of TEntity)

    Sub Insert( _
       ByVal pEntity As TEntity, _
       ByRef prefstrErrMsg As String)

    Sub Update( _
       ByVal pEntity As TEntity, _
       ByRef prefstrErrMsg As String)

  End Interface
End Namespace
