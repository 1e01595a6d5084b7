' Declares LeistungReihenfolge data access with two ways to address a row: an Integer Id for
' Delete and GetById, and LeistNr, BenutzerNr and ReihenfolgeNr together for lookup. Its members
' mirror IRepositoryBase but are declared independently.
Namespace Interfaces
  Public Interface ILeistungReihenfolgeRepository

    Sub Delete( _
       ByVal pintId As Integer, _
       ByRef prefstrErrMsg As String)

    Function GetById( _
       ByVal pintId As Integer, _
       ByRef prefstrErrMsg As String) As Entities.LeistungReihenfolge

    Function GetByLeistNrBenutzerNrReihenfolgeNr( _
       ByVal pstrLeistNr As String, _
       ByVal pintBenutzerNr As Integer, _
       ByVal pintReihenfolgeNr As Integer, _
       ByRef prefstrErrMsg As String) As Entities.LeistungReihenfolge

    Function GetList( _
       ByRef prefstrErrMsg As String) As List(Of Entities.LeistungReihenfolge)

    Sub Insert( _
       ByVal pEntity As Entities.LeistungReihenfolge, _
       ByRef prefstrErrMsg As String)

    Sub Update( _
       ByVal pEntity As Entities.LeistungReihenfolge, _
       ByRef prefstrErrMsg As String)

  End Interface
End Namespace
