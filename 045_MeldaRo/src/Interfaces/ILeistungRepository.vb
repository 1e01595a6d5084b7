' Declares Leistung data access keyed by an Integer RecordNr for Delete and GetById, and by the
' LeistNr string for a second single lookup. Only the two list reads take pbolRhflgBenutzerSpez
' and pintBenutzerNr; unlike IArtikelRepository, the single lookups here do not.
Namespace Interfaces
  Public Interface ILeistungRepository

    Sub Delete( _
       ByVal pintRecordNr As Integer, _
       ByRef prefstrErrMsg As String)

    Function GetById( _
       ByVal pintRecordNr As Integer, _
       ByRef prefstrErrMsg As String) As Entities.Leistung

    Function GetByLeistNr( _
       ByVal pstrLeistNr As String, _
       ByRef prefstrErrMsg As String) As Entities.Leistung

    Function GetCountByWarengruppe( _
       ByVal pstrWarengruppe As String, _
       ByRef prefstrErrMsg As String) As Integer

    Function GetList( _
       ByVal pbolRhflgBenutzerSpez As Boolean, _
       ByVal pintBenutzerNr As Integer, _
       ByRef prefstrErrMsg As String) As List(Of Entities.Leistung)

    Function GetListByWarengruppe( _
       ByVal pstrWarengruppe As String, _
       ByVal pbolRhflgBenutzerSpez As Boolean, _
       ByVal pintBenutzerNr As Integer, _
       ByRef prefstrErrMsg As String) As List(Of Entities.Leistung)

    Sub Insert( _
       ByVal pEntity As Entities.Leistung, _
       ByRef prefstrErrMsg As String)

    Sub Update( _
       ByVal pEntity As Entities.Leistung, _
       ByRef prefstrErrMsg As String)

  End Interface
End Namespace
