''' <summary>
''' Class for handling database-connection (SQL or ACCESS)
''' </summary>
Public Class WDDBConnection
  Implements IDisposable

#Region "Fields"

  ''' <summary>
  ''' The one DataAccess instance behind every property; ChangeConnection refills this same object
  ''' rather than replacing it, so a reference obtained through DataAccess stays current.
  ''' </summary>
  Private _DA As Common.Classes.DataAccess

#End Region

#Region "Properties"
  ''' <summary>
  ''' DataAccess
  ''' </summary>
  Friend ReadOnly Property DataAccess() As Common.Classes.DataAccess
    Get
      Return _DA
    End Get
  End Property


  ''' <summary>
  ''' current dbPath
  ''' </summary>
  Public ReadOnly Property DBPath As String
    Get
      Return _DA.DatabasePath
    End Get
  End Property

  ''' <summary>
  ''' current DBType
  ''' </summary>
  Public ReadOnly Property DBType As DBType
    Get
      ' Starts as Undefined, so any DataAccess type other than SQLServer or Access maps back to
      ' Undefined.
      Dim euDBType As DBType = MeldaRo.DBType.Undefined

      ' Reverses the mapping in FillDataAccess: built with DBType.SQL or its alias MSSQL (both 1),
      ' this returns DBType.SQL; JET or JET_OLDB returns DBType.JET.
      Select Case _DA.DBType
        Case Common.Classes.DataAccess.EnumDBType.SQLServer
          euDBType = MeldaRo.DBType.SQL
        Case Common.Classes.DataAccess.EnumDBType.Access
          euDBType = MeldaRo.DBType.JET
      End Select

      Return euDBType
    End Get
  End Property


  ''' <summary>
  ''' current Firmennummer
  ''' </summary>
  Public ReadOnly Property FirmenNr As Integer
    Get
      Return _DA.FirmenNr
    End Get
  End Property


  ''' <summary>
  ''' SQL-ConnectTimeout-Value in sec.
  ''' </summary>
  Public ReadOnly Property SQLConnectTimeout_sec As Integer
    Get
      Return _DA.SQLConnectTimeout_sec
    End Get
  End Property

  ''' <summary>
  ''' current SQLPassword
  ''' </summary>
  Public ReadOnly Property SQLPassword As String
    Get
      Return _DA.Password
    End Get
  End Property


  ''' <summary>
  ''' current SQLServer
  ''' </summary>
  Public ReadOnly Property SQLServer As String
    Get
      Return _DA.Server
    End Get
  End Property


  ''' <summary>
  ''' current SQLUser
  ''' </summary>
  Public ReadOnly Property SQLUser As String
    Get
      Return _DA.User
    End Get
  End Property

#End Region

#Region "Constructor"

  ''' <summary>
  ''' new instance with given params
  ''' </summary>
  Public Sub New(ByVal penuDBType As DBType _
                 , ByVal pstrSQLServer As String _
                 , ByVal pstrSQLUser As String _
                 , ByVal pstrSQLPassword As String _
                 , ByVal pstrDBPath As String _
                 , ByVal pintFirmenNr As Integer _
                 , ByVal pintSQLConnectTimeout_sec As Integer)

    ' Each instance owns its own DataAccess, filled here once and later refilled in place by
    ' ChangeConnection.
    Me._DA = New Common.Classes.DataAccess()

    FillDataAccess(Me._DA, penuDBType, pstrSQLServer, pstrSQLUser, pstrSQLPassword, pstrDBPath, pintFirmenNr, pintSQLConnectTimeout_sec)

  End Sub

#End Region

#Region "Methods"

  ''' <summary>
  ''' change connection-params
  ''' </summary>
  Public Sub ChangeConnection(ByVal penuDBType As DBType _
                 , ByVal pstrSQLServer As String _
                 , ByVal pstrSQLUser As String _
                 , ByVal pstrSQLPassword As String _
                 , ByVal pstrDBPath As String _
                 , ByVal pintFirmenNr As Integer _
                 , ByVal pintSQLConnectTimeout_sec As Integer)

    ' Calls the same Clear as Dispose, then FillDataAccess overwrites all seven settings it
    ' handles on the same object.
    Me._DA.Clear()

    FillDataAccess(Me._DA, penuDBType, pstrSQLServer, pstrSQLUser, pstrSQLPassword, pstrDBPath, pintFirmenNr, pintSQLConnectTimeout_sec)

  End Sub

  ''' <summary>
  ''' clear open connections
  ''' </summary>
  Public Sub Dispose() Implements System.IDisposable.Dispose
    Me._DA.Clear()
  End Sub

#End Region

#Region "Private-Methods"
  ''' <summary>
  ''' fill dest-DA with new values
  ''' </summary>
  Private Sub FillDataAccess(ByVal pDestDA As Common.Classes.DataAccess _
                             , ByVal penuDBType As DBType _
                             , ByVal pstrSQLServer As String _
                             , ByVal pstrSQLUser As String _
                             , ByVal pstrSQLPassword As String _
                             , ByVal pstrDBPath As String _
                             , ByVal pintFirmenNr As Integer _
                             , ByVal pintSQLConnectTimeout_sec As Integer)

    ' Stays at its default zero value when penuDBType is Undefined or matches no case below, and
    ' that zero is then written to DBType.
    Dim enuDataAccessDBType As Common.Classes.DataAccess.EnumDBType

    ' Matching is by numeric value, so the aliases MSSQL and JET_OLDB take the same branches as
    ' SQL and JET.
    Select Case penuDBType
      Case DBType.SQL
        enuDataAccessDBType = Common.Classes.DataAccess.EnumDBType.SQLServer
      Case DBType.JET
        enuDataAccessDBType = Common.Classes.DataAccess.EnumDBType.Access
    End Select

    ' Every parameter is assigned without checks, so empty or Nothing strings and a zero or
    ' negative timeout reach DataAccess as given; Server, User and Password are set even for JET.
    With pDestDA
      .DBType = enuDataAccessDBType
      .Server = pstrSQLServer
      .User = pstrSQLUser
      .Password = pstrSQLPassword
      .DatabasePath = pstrDBPath
      .FirmenNr = pintFirmenNr
      .SQLConnectTimeout_sec = pintSQLConnectTimeout_sec
    End With

  End Sub
#End Region

End Class

''' <summary>
''' Connection types for WDDBConnection; FillDataAccess and the DBType property switch on the values
''' 0, 1 and 2.
''' </summary>
Public Enum DBType
  ''' <summary>
  ''' undefined
  ''' </summary>
  Undefined = 0

  ''' <summary>
  ''' SQL-Server
  ''' </summary>
  SQL = 1

  ''' <summary>
  ''' Access 
  ''' </summary>
  JET = 2

  ' the same two under the names that 066's start uses
  MSSQL = SQL
  ''' <summary>
  ''' Because aliases share values, Enum.ToString on 1 or 2 returns one of the two names without a
  ''' guaranteed choice, so compare values rather than names.
  ''' </summary>
  JET_OLDB = JET

End Enum
