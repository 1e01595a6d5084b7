' Reads and writes ArtikelReihenfolge rows through the DataAccess of the WDDBConnection passed to
' the constructor. The select, insert and update SQL is built on first use from DBColumns, the
' table name from DA.GetTableName and TableAlias, and is then cached. Every lookup goes through
' the private GetList, which appends a where clause to the cached select and maps each row with
' CreateEntityFromDataReader. Parameter dictionaries use column names as keys, matching the @
' placeholders in that SQL. Each public method first clears prefstrErrMsg, then catches exceptions
' and reports them there instead of throwing.
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces
Imports System.Text
Imports Common.Classes

Namespace Repositories
  Public Class ArtikelReihenfolgeRepository
    Implements IArtikelReihenfolgeRepository

    ''' <summary>
    ''' Value 0, which GetByArtikelNrBenutzerNrReihenfolgeNr treats as also matching rows whose
    ''' BenutzerNr is null.
    ''' </summary>
    Public Const AlleBenutzerNr As Integer = 0

#Region "Constructor"

    Public Sub New(pWDDBConnection As WDDBConnection)

      ' The connection is only stored here. Every SQL property and method later reaches the
      ' database through DA, which reads it.
      _DBConn = pWDDBConnection

    End Sub

#End Region

#Region "Fields"

    Private _DBConn As WDDBConnection

#End Region

#Region "Properties"
    ''' <summary>
    ''' db connection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property DBConn As WDDBConnection
      Get
        Return _DBConn
      End Get
    End Property
    ''' <summary>
    ''' wrapper für DBConn.DataAccess
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property DA As DataAccess
      Get
        ' Without a connection, DA is Nothing, so the next DA call throws a
        ' NullReferenceException. The surrounding Try of the public method turns that into
        ' prefstrErrMsg.
        If Not IsNothing(DBConn) Then
          Return DBConn.DataAccess
        End If
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Liste der Spalten der Tabelle SArtik..Reihenfolge im SQL-Schema
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Probleme: Umlaute, Sonderzeichen</remarks>
    Public Shared ReadOnly Property DBColumns As List(Of String)
      Get
        ' A Static local in a Shared property gives one list for all instances, built on the first
        ' read. Its order fixes the column order in the select, insert and update statements.
        Static s_DBColumns As List(Of String)
        If IsNothing(s_DBColumns) Then
          s_DBColumns = New List(Of String)
          With s_DBColumns
            .Add("RecordNr")
            .Add("ArtikelNr")
            .Add("BenutzerNr")
            .Add("ReihenfolgeNr")
          End With
        End If
        Return s_DBColumns
      End Get
    End Property
    ''' <summary>
    '''  DBName für Repository
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property DBName As String
      Get
        Return "SArtik"
      End Get

    End Property

    ''' <summary>
    ''' SQL-Statement für Insert into SArtik..Reihenfolge, von @Param eingefasste Spalten-Variablen
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property SQLInsertString As String
      Get
        ' A Static local in an instance property is cached per instance. It is rebuilt only while
        ' empty, so DA must be available on the first call.
        Static s_SQLInsertString As String = ""
        If String.IsNullOrEmpty(s_SQLInsertString) Then
          Dim strValues As List(Of String)
          Dim lstCols As List(Of String)
          With New StringBuilder
            lstCols = New List(Of String)
            lstCols.AddRange(DBColumns)
            ' RecordNr is left out of both the column list and the values, so Insert must also
            ' drop it from its parameters.
            lstCols.Remove("RecordNr")
            strValues = New List(Of String)
            ' Placeholder names replace spaces and hyphens with underscores. The four current
            ' columns contain neither, so they stay unchanged, giving "([ArtikelNr], [BenutzerNr],
            ' [ReihenfolgeNr]) values (@ArtikelNr, @BenutzerNr, @ReihenfolgeNr)".
            lstCols.ForEach(Sub(col) strValues.Add(col.Replace(" ", "_").Replace("-", "_")))
            .Append("insert into " & DA.GetTableName(DBName, TableName))
            .Append(" ([" & String.Join("], [", lstCols) & "])")
            .Append(" values (@" & String.Join(", @", strValues) & ")")
            s_SQLInsertString = .ToString
          End With
        End If
        Return s_SQLInsertString
      End Get
    End Property
    ''' <summary>
    ''' SQL-Statement für SArtik..Reihenfolge:
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property SQLSelectString As String
      Get
        Static s_SQLSelectString As String = ""
        If String.IsNullOrEmpty(s_SQLSelectString) Then
          With New StringBuilder
            .Append("select ")
            ' Each column is read through the alias and renamed with the alias as prefix, e.g.
            ' "SArtikReihen.[RecordNr] as [SArtikReihenRecordNr]". CreateEntityFromDataReader
            ' reads the rows under these names.
            DBColumns.ForEach(Sub(strCol As String)
                                .Append(TableAlias & ".[" & strCol & "]" & " as " & "[" & TableAlias & strCol & "], ")
                              End Sub)
            ' Drops the ", " left after the last column before the from clause is added.
            .Remove(.Length - 2, 2)
            .Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
            s_SQLSelectString = .ToString
          End With
        End If
        Return s_SQLSelectString
      End Get
    End Property

    Private ReadOnly Property SQLUpdateString As String
        Get
        Static s_SQLUpdateString As String = ""
        If String.IsNullOrEmpty(s_SQLUpdateString) Then
          With New StringBuilder
            Dim lstCols As New List(Of String)
            lstCols.AddRange(DBColumns)
            lstCols.Remove("RecordNr")
            .Append("update " & DA.GetTableName(DBName, TableName) & " set ")
            lstCols.ForEach(Sub(strColName As String)
                              .Append("[" & strColName & "]" & "=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                            End Sub)
            .Remove(.Length - 2, 2)
            s_SQLUpdateString = .ToString
          End With
        End If
        Return s_SQLUpdateString
      End Get

    End Property
    ''' <summary>
    ''' Tabellenname in SQL
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property TableName As String
      Get
        Return "Reihenfolge"
      End Get
    End Property

    ''' <summary>
    ''' Alias für Tabelle in SQL
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared ReadOnly Property TableAlias() As String
      Get
        ' Left takes up to six characters of each part: "SArtik" plus "Reihen" gives
        ' "SArtikReihen".
        Return Left(DBName, 6) & Left(TableName, 6)
      End Get

    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Column names here must match the aliased names produced by SQLSelectString. The function is
    ''' Friend Shared, so it can map rows without a repository instance.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As ArtikelReihenfolge
      Dim result As New ArtikelReihenfolge
      With result
        .RecordNr = DataAccess.CInt(pDataReader(TableAlias & "RecordNr"))
        .ArtikelNr = DataAccess.CStr(pDataReader(TableAlias & "ArtikelNr"))
        .BenutzerNr = DataAccess.CInt(pDataReader(TableAlias & "BenutzerNr"))
        .ReihenfolgeNr = DataAccess.CInt(pDataReader(TableAlias & "ReihenfolgeNr"))
      End With
      Return result
    End Function

    ''' <summary>
    ''' Create Dictionary out of MeldaRo.Entities.ArtikelReihenfolge
    ''' </summary>
    ''' <param name="pEntity"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CreateParamsDictFromEntity(pEntity As ArtikelReihenfolge) As Dictionary(Of String, Object)
      ' Keys equal the placeholder names in the insert and update SQL. RecordNr is included, and
      ' each caller then removes it or moves it.
      Dim result As New Dictionary(Of String, Object)
      With result
        .Add("RecordNr", pEntity.RecordNr)
        .Add("ArtikelNr", pEntity.ArtikelNr)
        .Add("BenutzerNr", pEntity.BenutzerNr)
        .Add("ReihenfolgeNr", pEntity.ReihenfolgeNr)
      End With
      Return result
    End Function

    ''' <summary>
    ''' delete from SArtik..Reihenfolge
    ''' </summary>
    ''' <param name="pintRecordNr"></param>
    ''' <param name="prefstrErrMsg"></param>
    ''' <remarks></remarks>
    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String) Implements IArtikelReihenfolgeRepository.Delete

      prefstrErrMsg = ""
      Try
        ' The record number is passed as a parameter, and the where clause uses the bare column,
        ' since the delete has no alias.
        With New With {.strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr",
                  .dictParams = New Dictionary(Of String, Object)}
          .dictParams.Add("RecordNr", pintRecordNr)
          DA.DBNonQuery(DBName, .strSQL, .dictParams)
        End With
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
      End Try

    End Sub

    ''' <summary>
    ''' select from SArtik..Reihenfolge
    ''' </summary>
    ''' <param name="pintRecordNr"></param>
    ''' <param name="prefstrErrMsg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetById(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As ArtikelReihenfolge Implements IArtikelReihenfolgeRepository.GetById

      Dim result As ArtikelReihenfolge = Nothing
      prefstrErrMsg = ""
      Try
        With New With {.strWhere = "where " & TableAlias & ".[RecordNr] = @RecordNr",
                      .dictParams = New Dictionary(Of String, Object)}
          .dictParams.Add("RecordNr", pintRecordNr)
          Dim lst As List(Of ArtikelReihenfolge) = GetList(.strWhere, .dictParams, prefstrErrMsg)
          ' The private GetList returns an empty list on failure, with prefstrErrMsg already set.
          ' In that case result stays Nothing.
          If lst.Count > 0 Then
            result = lst(0)
          End If
        End With
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
      End Try
      Return result

    End Function

    ''' <summary>
    ''' in Kopie eines Artikels und Neuzuordnung eines Artikel wird die ArtikelNr leer initialisiert, ohne Where wird
    ''' null not in liste ergänzt!
    ''' </summary>
    ''' <param name="pstrArtikelNr"></param>
    ''' <param name="pintReihenfolgeNr"></param>
    ''' <param name="prefstrErrMsg"></param>
    ''' <returns></returns>
    Public Function GetByArtikelNrBenutzerNrReihenfolgeNr(pstrArtikelNr As String, pintBenutzerNr As Integer, pintReihenfolgeNr As Integer, ByRef prefstrErrMsg As String) As ArtikelReihenfolge Implements IArtikelReihenfolgeRepository.GetByArtikelNrBenutzerNrReihenfolgeNr

      Dim result As ArtikelReihenfolge = Nothing

      prefstrErrMsg = ""
      Try
        ' Empty or Nothing for pstrArtikelNr also accepts null in the column. For ("", 0, 3) the
        ' clause is "where (SArtikReihen.[ArtikelNr] = @ArtikelNr or SArtikReihen.[ArtikelNr] is
        ' null) and (... [BenutzerNr] = @BenutzerNr or ... is null) and
        ' (SArtikReihen.[ReihenfolgeNr] = @ReihenfolgeNr)".
        With New With {.strWhere = "where (" & TableAlias & ".[ArtikelNr] = @ArtikelNr" & If(String.IsNullOrEmpty(pstrArtikelNr), " or " & TableAlias & ".[ArtikelNr] is null)", ")"),
            .dictParams = New Dictionary(Of String, Object)}
          .strWhere = .strWhere & " and (" & TableAlias & ".[BenutzerNr] = @BenutzerNr" & If(pintBenutzerNr = 0, " or " & TableAlias & ".[BenutzerNr] is null)", ")")
          .strWhere = .strWhere & " and (" & TableAlias & ".[ReihenfolgeNr] = @ReihenfolgeNr" & If(pintReihenfolgeNr = 0, " or " & TableAlias & ".[ReihenfolgeNr] is null)", ")")
          ' All three parameters are added in every case, because each condition still compares
          ' against its placeholder even when the "is null" branch is appended.
          .dictParams.Add("ArtikelNr", pstrArtikelNr)
          .dictParams.Add("BenutzerNr", pintBenutzerNr)
          .dictParams.Add("ReihenfolgeNr", pintReihenfolgeNr)
          Dim lst As List(Of ArtikelReihenfolge) = GetList(.strWhere, .dictParams, prefstrErrMsg)
          ' There is no order by, so when several rows qualify, the one returned depends on the
          ' order the database delivers them.
          If lst.Count > 0 Then
            result = lst(0)
          End If
        End With
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
      End Try

      Return result

    End Function

    ''' <summary>
    ''' Shared by every read. pstrAddSQL is appended after the cached select and may be empty, and
    ''' pdicParams is passed through unchanged.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of ArtikelReihenfolge)
      Dim result As New List(Of ArtikelReihenfolge)
      prefstrErrMsg = ""
      Try
        With New With {.strSQL = SQLSelectString & " " & pstrAddSQL}
          ' OfType keeps only ArtikelReihenfolge items from what DBSelect returns, and ToList
          ' gives the caller its own list.
          result = DA.DBSelect(DBName, .strSQL, pdicParams,
                                   AddressOf CreateEntityFromDataReader).OfType(Of ArtikelReihenfolge).ToList
        End With
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
      End Try
      Return result
    End Function

    ''' <summary>
    ''' select list from SArtik..Reihenfolge
    ''' </summary>
    ''' <param name="prefstrErrMsg"></param>
    ''' <returns></returns>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of ArtikelReihenfolge) Implements IArtikelReihenfolgeRepository.GetList

      ' Passes no where clause and Nothing as parameters, so every row of the table is selected.
      Return GetList("", Nothing, prefstrErrMsg)

    End Function

    ''' <summary>
    ''' insert into SArtik..Reihenfolge
    ''' </summary>
    ''' <param name="pEntity"></param>
    ''' <param name="prefstrErrMsg"></param>
    ''' <remarks></remarks>
    Public Sub Insert(pEntity As ArtikelReihenfolge, ByRef prefstrErrMsg As String) Implements IArtikelReihenfolgeRepository.Insert

      prefstrErrMsg = ""
      Try
        With New With {.strSQL = SQLInsertString, .dicParams = CreateParamsDictFromEntity(pEntity)}
          ' The insert SQL has no @RecordNr placeholder, so the key is removed to match it.
          .dicParams.Remove("RecordNr")
          DA.DBNonQuery(DBName, .strSQL, .dicParams)
        End With
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
      End Try

    End Sub

    ''' <summary>
    ''' update SArtik..Reihenfolge
    ''' </summary>
    ''' <param name="pEntity"></param>
    ''' <param name="prefstrErrMsg"></param>
    ''' <remarks></remarks>
    Public Sub Update(pEntity As ArtikelReihenfolge, ByRef prefstrErrMsg As String) Implements IArtikelReihenfolgeRepository.Update

      prefstrErrMsg = ""
      Try
        ' The where clause needs @RecordNr, which the set part never uses.
        With New With {.strSQL = SQLUpdateString & " where [RecordNr] = @RecordNr", .dicParams = CreateParamsDictFromEntity(pEntity), .dictParamsNew = New Dictionary(Of String, Object)}
          .dicParams.Remove("RecordNr")
          ' The remaining pairs are copied into a new dictionary, and RecordNr is added last. The
          ' entries then follow the order in which their placeholders appear in the statement.
          .dicParams.ToList.ForEach(Sub(kvp As KeyValuePair(Of String, Object))
                                      .dictParamsNew.Add(kvp.Key, kvp.Value)
                                    End Sub)
          .dictParamsNew.Add("RecordNr", pEntity.RecordNr)
          DA.DBNonQuery(DBName, .strSQL, .dictParamsNew)
        End With
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
      End Try

    End Sub

#End Region


  End Class
End Namespace
