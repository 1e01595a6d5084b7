' Declares Artikel data access as a standalone contract, not derived from IRepositoryBase, so it
' has no Delete and no GetList without parameters. Every read returning Artikel entities also
' takes pbolRhflgBenutzerSpez and pintBenutzerNr, while the count by Warengruppe does not. Every
' member hands error text back through the ByRef message string.
Namespace Interfaces
  Public Interface IArtikelRepository

    Function GetByArtikelNr( _
       ByVal pstrArtikelNr As String, _
       ByVal pbolRhflgBenutzerSpez As Boolean, _
       ByVal pintBenutzerNr As Integer, _
       ByRef prefstrErrMsg As String) As Entities.Artikel

    Function GetById( _
       ByVal pintId As Integer, _
       ByVal pbolRhflgBenutzerSpez As Boolean, _
       ByVal pintBenutzerNr As Integer, _
       ByRef prefstrErrMsg As String) As Entities.Artikel

    Function GetCountByWarengruppe( _
       ByVal pstrWarengruppe As String, _
       ByRef prefstrErrMsg As String) As Integer

    Function GetList( _
       ByVal pbolRhflgBenutzerSpez As Boolean, _
       ByVal pintBenutzerNr As Integer, _
       ByRef prefstrErrMsg As String) As List(Of Entities.Artikel)

    Function GetListByWarengruppe( _
       ByVal pstrWarengruppe As String, _
       ByVal pbolRhflgBenutzerSpez As Boolean, _
       ByVal pintBenutzerNr As Integer, _
       ByRef prefstrErrMsg As String) As List(Of Entities.Artikel)

    Sub Insert( _
       ByVal pEntity As Entities.Artikel, _
       ByRef prefstrErrMsg As String)

    Sub Update( _
       ByVal pEntity As Entities.Artikel, _
       ByRef prefstrErrMsg As String)

  End Interface
End Namespace
