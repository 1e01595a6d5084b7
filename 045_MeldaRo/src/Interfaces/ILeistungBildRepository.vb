' Declares LeistungBild data access, where one row is identified by LeistNr and BildPfad together,
' so Delete and the single lookup need both strings, while GetListByLeistNr returns all rows for
' one LeistNr. It has no integer-key members.
Namespace Interfaces
  Public Interface ILeistungBildRepository

    Sub Delete( _
       ByVal pstrLeistNr As String, _
       ByVal pstrBildPfad As String, _
       ByRef prefstrErrMsg As String)

    Function GetByLeistNrBildPfad( _
       ByVal pstrLeistNr As String, _
       ByVal pstrBildPfad As String, _
       ByRef prefstrErrMsg As String) As Entities.LeistungBild

    Function GetList( _
       ByRef prefstrErrMsg As String) As List(Of Entities.LeistungBild)

    Function GetListByLeistNr( _
       ByVal pstrLeistNr As String, _
       ByRef prefstrErrMsg As String) As List(Of Entities.LeistungBild)

    Sub Insert( _
       ByVal pEntity As Entities.LeistungBild, _
       ByRef prefstrErrMsg As String)

    Sub Update( _
       ByVal pEntity As Entities.LeistungBild, _
       ByRef prefstrErrMsg As String)

  End Interface
End Namespace
