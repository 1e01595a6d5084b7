' Maps BemassungsLinie entities to rows of the BemassungsLinien table, with the EnumAdressArt
' given at construction choosing the database name passed to every DataAccess call. The shared
' DBColumns list is the single source for the insert, select and update SQL, which each property
' builds on first use and caches in a Static local. The select text aliases every column as
' TableAlias plus column name, and CreateEntityFromDataReader reads rows back by exactly those
' aliases. Public methods do not throw: they catch exceptions and report them through a ByRef
' message string, which is left empty on success.
Imports Common.VB.Classes
Imports Classes.Entities
Imports System.Text

Namespace Classes.Repositories
  Public Class BemassungsLinieRepository

#Region "Properties: Non-persistent"

#Region "Properties: Private"

    ''' <summary>
    ''' how do we access data?
    ''' </summary>
    ''' <remarks></remarks>
    Private _AdressArt As EnumAdressArt

    ''' <summary>
    ''' how do we access data?
    ''' </summary>
    ''' <remarks></remarks>
    Private _DA As DataAccess

#End Region

#Region "Properties: Read-only"

    Private ReadOnly Property AdressArt() As EnumAdressArt
      Get
        Return _AdressArt
      End Get
    End Property

    Private ReadOnly Property DA() As DataAccess
      Get
        Return _DA
      End Get
    End Property

#End Region

#End Region

#Region "Properties: Database Meta Data: Read-only"

    ''' <summary>
    ''' Built once on first access and shared by all instances. The order here sets the column order
    ''' in every generated statement, and each name must match a key in CreateParamsDictFromEntity
    ''' and an alias read in CreateEntityFromDataReader.
    ''' </summary>
    Public Shared ReadOnly Property DBColumns() As List(Of String)
      Get

        'This is NOT thread safe!!!
        Static list As List(Of String) = Nothing

        If IsNothing(list) Then
          list = New List(Of String)
          With list
            .Add("RecordNr")
            .Add("KundenNr")
            .Add("BaustellenNr")
            .Add("Bezeichnung")
            .Add("Laenge")
            .Add("NeigungsWinkel")
            .Add("StartpunktBreitengrad")
            .Add("StartpunktIndex")
            .Add("StartpunktLaengengrad")
            .Add("EndpunktBreitengrad")
            .Add("EndpunktIndex")
            .Add("EndpunktLaengengrad")
            .Add("Auswahl")
          End With
        End If

        Return list

      End Get
    End Property

    ''' <summary>
    ''' Any enum value not listed yields an empty string, and that empty name is then used both for
    ''' the table lookup and for TableAlias.
    ''' </summary>
    Public Function DBName() As String

      Dim strKB As String

      Select Case Me.AdressArt
        Case EnumAdressArt.Kunde : strKB = "SKunde"
        Case EnumAdressArt.Interessent : strKB = "SInter"
        Case EnumAdressArt.Lieferant : strKB = "SLiefe"
        Case EnumAdressArt.Architekt : strKB = "SArchi"
        Case EnumAdressArt.Sonstige : strKB = "SAdres"

        Case Else : strKB = ""
      End Select

      Return strKB

    End Function

#End Region

#Region "Properties: SQL Strings: Read-only"

    ''' <summary>
    ''' sql string for inserts
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property SQLInsertString() As String
      Get

        'This is NOT thread safe!!!
        Static strSQL As String = ""

        ' A Static local in an instance property is kept per repository instance, so the text is
        ' built once with this instance's DBName and reused on every later insert.
        If String.IsNullOrEmpty(strSQL) Then

          Dim Columns As List(Of String)
          Dim objParams As StringBuilder

          'build sql string from database meta data
          objParams = New StringBuilder
          Columns = New List(Of String)
          Columns.AddRange(DBColumns)
          ' RecordNr is left out of the insert, and Insert removes the same key from its
          ' parameters, so the twelve columns and twelve parameters stay aligned.
          Columns.Remove("RecordNr")
          Dim lstParams As New List(Of String)
          ' Parameter names swap spaces and hyphens for underscores. No current column contains
          ' either, so each parameter name equals its column name and its dictionary key.
          Columns.ForEach(Sub(col) lstParams.Add(col.Replace(" ", "_").Replace("-", "_")))

          objParams.Append("insert into " & Me.DA.GetTableName(Me.DBName, Me.TableName))
          objParams.Append(" ([" & String.Join("], [", Columns) & "])")
          ' Produces "insert into <table> ([KundenNr], [BaustellenNr], … [Auswahl]) values
          ' (@KundenNr, @BaustellenNr, … @Auswahl)".
          objParams.Append(" values (@" & String.Join(", @", lstParams) & ")")

          strSQL = objParams.ToString

        End If

        SQLInsertString = strSQL

      End Get
    End Property

    ''' <summary>
    ''' sql string for selects
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property SQLSelectString() As String
      Get

        'This is NOT thread safe!!!
        Static strSQL As String = ""

        If String.IsNullOrEmpty(strSQL) Then

          Dim objParams As StringBuilder

          objParams = New StringBuilder

          objParams.Append("select ")
          ' With alias "SKundeBemass", the column Laenge becomes SKundeBemass.[Laenge] as
          ' [SKundeBemassLaenge], which is the name CreateEntityFromDataReader looks up.
          DBColumns.ForEach(Sub(strCol) objParams.Append(Me.TableAlias & ".[" & strCol & "] as [" & Me.TableAlias & strCol & "], "))
          ' Strips the ", " left after the last column.
          objParams.Remove(objParams.Length - 2, 2)
          ' No where clause is cached here; GetList appends the caller's condition after a space.
          objParams.Append(" from " & Me.DA.GetTableName(Me.DBName, Me.TableName) & " as " & Me.TableAlias)

          strSQL = objParams.ToString

        End If

        SQLSelectString = strSQL

      End Get
    End Property

    ''' <summary>
    ''' sql for update
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property SQLUpdateString() As String
      Get

        'This is NOT thread safe!!!
        Static strSQL As String = ""

        If String.IsNullOrEmpty(strSQL) Then

          Dim Columns As List(Of String)
          Dim objParams As StringBuilder

          'build sql string from database meta data
          objParams = New StringBuilder
          Columns = New List(Of String)
          Columns.AddRange(DBColumns)
          ' RecordNr is not in the set list; Update appends it as the where condition instead.
          Columns.Remove("RecordNr")

          objParams.Append("update " & Me.DA.GetTableName(Me.DBName, Me.TableName) & " set ")

          Columns.ForEach(Sub(strColName) objParams.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")) 'Da die keys den spaltennamen entsprechen und die values-Parameter sind, wird daraus ein SQL update statement
          ' Strips the trailing ", " after the last assignment.
          objParams.Remove(objParams.Length - 2, 2)

          strSQL = objParams.ToString

        End If

        SQLUpdateString = strSQL

      End Get
    End Property

#End Region

#Region "Properties: SQL Parameters: Read-only"

    Friend ReadOnly Property TableAlias As String
      Get
        ' Takes up to six characters of each name, so "SKunde" and "BemassungsLinien" give
        ' "SKundeBemass"; an empty DBName gives just "Bemass".
        Return Left(Me.DBName, 6) & Left(Me.TableName, 6)
      End Get
    End Property

    Public Shared ReadOnly Property TableName() As String
      Get
        Return "BemassungsLinien"
      End Get
    End Property

#End Region

#Region "Constructor"

    Public Sub New(ByVal pDA As DataAccess, ByVal penuAdressArt As EnumAdressArt)

      _DA = pDA
      _AdressArt = penuAdressArt

    End Sub

#End Region

#Region "Methods: Conversion"

#Region "Methods: Conversion: Entity from DataReader"

    ''' <summary>
    ''' GetList passes this to DA.DBSelect as the row converter. It reads columns by their aliased
    ''' names, so it works only on rows produced by SQLSelectString.
    ''' </summary>
    Friend Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As BemassungsLinie

      Dim Entity As New BemassungsLinie
      With Entity

        .RecordNr = DataAccess.CInt(pDataReader(Me.TableAlias & "RecordNr"))
        .KundenNr = DataAccess.CStr(pDataReader(Me.TableAlias & "KundenNr"))
        .BaustellenNr = DataAccess.CInt(pDataReader(Me.TableAlias & "BaustellenNr"))
        .Bezeichnung = DataAccess.CStr(pDataReader(Me.TableAlias & "Bezeichnung"))
        .Laenge = DataAccess.CDbl(pDataReader(Me.TableAlias & "Laenge"))
        .NeigungsWinkel = DataAccess.CDbl(pDataReader(Me.TableAlias & "NeigungsWinkel"))
        .StartpunktBreitengrad = DataAccess.CDbl(pDataReader(Me.TableAlias & "StartpunktBreitengrad"))
        .StartpunktIndex = DataAccess.CInt(pDataReader(Me.TableAlias & "StartpunktIndex"))
        .StartpunktLaengengrad = DataAccess.CDbl(pDataReader(Me.TableAlias & "StartpunktLaengengrad"))
        .EndpunktBreitengrad = DataAccess.CDbl(pDataReader(Me.TableAlias & "EndpunktBreitengrad"))
        .EndpunktIndex = DataAccess.CInt(pDataReader(Me.TableAlias & "EndpunktIndex"))
        .EndpunktLaengengrad = DataAccess.CDbl(pDataReader(Me.TableAlias & "EndpunktLaengengrad"))
        .Auswahl = DataAccess.CBool(pDataReader(Me.TableAlias & "Auswahl"))

      End With

      Return Entity

    End Function

#End Region

#Region "Methods: Conversion: Dictionary from Entity"

    ''' <summary>
    ''' Keys equal the column and parameter names in the generated SQL. RecordNr is included, and
    ''' Insert and Update each remove it before use.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(ByVal pEntity As BemassungsLinie) As Dictionary(Of String, Object)

      With pEntity

        Dim dicParams As New Dictionary(Of String, Object)
        dicParams.Add("RecordNr", .RecordNr)
        dicParams.Add("KundenNr", .KundenNr)
        dicParams.Add("BaustellenNr", .BaustellenNr)
        dicParams.Add("Bezeichnung", .Bezeichnung)
        dicParams.Add("Laenge", .Laenge)
        dicParams.Add("NeigungsWinkel", .NeigungsWinkel)
        dicParams.Add("StartpunktBreitengrad", .StartpunktBreitengrad)
        dicParams.Add("StartpunktIndex", .StartpunktIndex)
        dicParams.Add("StartpunktLaengengrad", .StartpunktLaengengrad)
        dicParams.Add("EndpunktBreitengrad", .EndpunktBreitengrad)
        dicParams.Add("EndpunktIndex", .EndpunktIndex)
        dicParams.Add("EndpunktLaengengrad", .EndpunktLaengengrad)
        dicParams.Add("Auswahl", .Auswahl)

        Return dicParams

      End With

    End Function

#End Region

#End Region

#Region "Methods: Data-Select"

    ''' <summary>
    ''' The record number is sent as a parameter rather than concatenated into the SQL; any
    ''' exception becomes the returned message.
    ''' </summary>
    Public Sub Delete(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String)

      prefstrErrMsg = ""

      Try

        'build sql delete string
        Dim strSQL As String = ""
        Dim dicParams As New Dictionary(Of String, Object)

        strSQL = "delete from " & Me.DA.GetTableName(Me.DBName, Me.TableName) & " where [RecordNr] = @RecordNr"
        dicParams.Add("RecordNr", pintRecordNr)

        Me.DA.DBNonQuery(Me.DBName, strSQL, dicParams)

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
      End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing when no row matches or an error occurs, and takes the first row if several
    ''' match. A failure inside GetList reaches the caller through the shared message argument.
    ''' </summary>
    Public Function GetByRecordNr(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String) As BemassungsLinie

      Dim Entity As BemassungsLinie = Nothing

      prefstrErrMsg = ""

      Try

        Dim strAddSQL As String = "where " & Me.TableAlias & ".[RecordNr] = @RecordNr"
        Dim dicParams As New Dictionary(Of String, Object)

        'eq as long as we assign "new" values, we don't need to clear the list before
        dicParams.Add("RecordNr", pintRecordNr)

        Dim lstEntities As List(Of BemassungsLinie)

        'fillup list from db
        lstEntities = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)

        If lstEntities.Count > 0 Then
          Entity = lstEntities.Item(0)
        End If

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
      End Try

      Return Entity

    End Function

    ''' <summary>
    ''' Appends the caller's condition to the cached select text. On an exception the assignment
    ''' never happens, so the method returns an empty list together with the message. OfType drops
    ''' any converted item that is not a BemassungsLinie.
    ''' </summary>
    Private Function GetList(ByVal pstrAddSQL As String,
                             ByVal pdicParams As Dictionary(Of String, Object),
                             ByRef prefstrErrMsg As String) As List(Of BemassungsLinie)

      Dim lstEntities As New List(Of BemassungsLinie)

      prefstrErrMsg = ""

      Try

        'set sql string
        Dim strSQL As String = ""

        strSQL = ""
        strSQL &= Me.SQLSelectString & " "
        strSQL &= pstrAddSQL

        lstEntities = Me.DA.DBSelect(Me.DBName,
                                     strSQL,
                                     pdicParams,
                                     AddressOf Me.CreateEntityFromDataReader,
                                     Nothing).OfType(Of BemassungsLinie).ToList

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
      End Try

      Return lstEntities

    End Function

    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of BemassungsLinie)

      Dim lstEntities As List(Of BemassungsLinie)

      'no conditions, no params
      lstEntities = Me.GetList("", Nothing, prefstrErrMsg)

      Return lstEntities

    End Function

    Public Function GetListByKundenNrBaustellenNr(ByVal pstrKundenNr As String, ByVal pintBaustellenNr As Integer, ByRef prefstrErrMsg As String) As List(Of BemassungsLinie)

      Dim lstEntities As List(Of BemassungsLinie)
      Dim strAddSQL As String
      Dim dicParams As Dictionary(Of String, Object)

      'conditions
      strAddSQL = "where (" & Me.TableAlias & ".[KundenNr] = @KundenNr" & If(String.IsNullOrEmpty(pstrKundenNr), " or " & Me.TableAlias & ".[KundenNr] is null)", ")")
      ' The same pattern applies with 0 meaning "also null". For example, ("K1", 0) gives
      ' "(…[KundenNr] = @KundenNr) and (…[BaustellenNr] = @BaustellenNr or …[BaustellenNr] is
      ' null)".
      strAddSQL = strAddSQL & " and (" & Me.TableAlias & ".[BaustellenNr] = @BaustellenNr" & If(pintBaustellenNr = 0, " or " & Me.TableAlias & ".[BaustellenNr] is null)", ")")

      'params
      dicParams = New Dictionary(Of String, Object)
      dicParams.Add("KundenNr", pstrKundenNr)
      dicParams.Add("BaustellenNr", pintBaustellenNr)

      lstEntities = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)

      Return lstEntities

    End Function

    Public Sub Insert(ByVal pEntity As BemassungsLinie,
                      ByRef prefstrErrMsg As String)

      prefstrErrMsg = ""

      Try

        'set sql string
        Dim strSQL As String = Me.SQLInsertString

        Dim dicParams As Dictionary(Of String, Object)
        dicParams = Me.CreateParamsDictFromEntity(pEntity)
        ' Removing RecordNr leaves exactly the twelve parameters named in the insert text.
        dicParams.Remove("RecordNr")

        'do it
        Me.DA.DBNonQuery(Me.DBName, strSQL, dicParams)

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
      End Try

    End Sub

    Public Sub Update(ByVal pEntity As BemassungsLinie,
                      ByRef prefstrErrMsg As String)

      prefstrErrMsg = ""

      Try

        'set sql string
        Dim strSQL As String = Me.SQLUpdateString
        ' The where clause is appended on every call, so the cached update text itself never
        ' contains it.
        strSQL = strSQL & " where [RecordNr] = @RecordNr"


        Dim dicParams As Dictionary(Of String, Object)
        dicParams = Me.CreateParamsDictFromEntity(pEntity)
        dicParams.Remove("RecordNr")

        Dim dicFinalParams As New Dictionary(Of String, Object)
        ' Copies the set-clause parameters first and then re-adds RecordNr last, so the parameters
        ' are listed in the order they appear in the statement.
        dicParams.ToList.ForEach(Sub(kvp) dicFinalParams.Add(kvp.Key, kvp.Value))
        dicFinalParams.Add("RecordNr", pEntity.RecordNr)

        Me.DA.DBNonQuery(Me.DBName, strSQL, dicFinalParams)

      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
      End Try

    End Sub

#End Region

  End Class
End Namespace
