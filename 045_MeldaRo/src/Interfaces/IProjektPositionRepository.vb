' Declares ProjektPosition data access, where one position is identified by PrjNr, Schluessel and
' Variante together, so Delete and the single lookup need all three. GetListByPrjNr filters by
' project and Variante but not Schluessel, and GetList takes no filter.
Namespace Interfaces
  Public Interface IProjektPositionRepository

    Sub Delete( _
       ByVal pstrPrjNr As String, _
       ByVal pstrSchluessel As String, _
       ByVal pintVariante As Integer, _
       ByRef prefstrErrMsg As String)

    Function GetByPrjNrSchluesselVariante( _
       ByVal pstrPrjNr As String, _
       ByVal pstrSchluessel As String, _
       ByVal pintVariante As Integer, _
       ByRef prefstrErrMsg As String) As Entities.ProjektPosition

    Function GetList( _
       ByRef prefstrErrMsg As String) As List(Of Entities.ProjektPosition)

    Function GetListByPrjNr( _
       ByVal pstrPrjNr As String, _
       ByVal pintVariante As Integer, _
       ByRef prefstrErrMsg As String) As List(Of Entities.ProjektPosition)

    Sub Insert( _
       ByVal pEntity As Entities.ProjektPosition, _
       ByRef prefstrErrMsg As String)

    Sub Update( _
       ByVal pEntity As Entities.ProjektPosition, _
       ByRef prefstrErrMsg As String)

  End Interface
End Namespace
