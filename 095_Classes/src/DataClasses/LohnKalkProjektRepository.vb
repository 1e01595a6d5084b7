' Maps rows of the LohnKalkProjekt table to LohnKalkProjekt entities and back, through a
' DataAccess instance supplied to the constructor. Insert, select and update SQL is built from the
' DBColumns list on first use and then cached; reads go through the private GetList, which adds a
' caller-built where clause to the cached select. Each public method clears the ByRef error
' message first and writes any caught exception into it instead of throwing. Column names, the
' select aliases read back by CreateEntityFromDataReader, and the keys of
' CreateParamsDictFromEntity must all stay in step.
Imports Common.VB.Classes

Namespace DataClasses
Public Class LohnKalkProjektRepository
  Private _DA As DataAccess
  Private ReadOnly Property DA As DataAccess
    Get
      Return _DA
    End Get
  End Property

  ''' <summary>
  ''' Shared column list that drives every generated statement; a Static local in a Shared property
  ''' exists once for the whole type, so it is filled on the first read only.
  ''' </summary>
  Public Shared ReadOnly Property DBColumns As List(Of String)
    Get
      Static _dbColumns As List(Of String) = Nothing
      If IsNothing(_dbColumns) Then
        _dbColumns = New List(Of String)
        With _dbColumns
          .Add("Nummer")
          .Add("Bezeichnung")
          .Add("BezLohn")
          .Add("Gemeinkosten")
          .Add("FixeLGK")
          .Add("Gewinn")
          .Add("VerLohn")
          .Add("DefaultLohngruppe")
          .Add("PrjNr")
        End With
      End If

      Return _dbColumns
    End Get
  End Property

  Public Shared ReadOnly Property DBName As String
    Get
      Return "Projek"
    End Get
  End Property

  ''' <summary>
  ''' A Static local in an instance property is kept per repository instance, so each instance
  ''' builds this once, using its own DA for the table name. Parameter names are column names with
  ''' spaces and hyphens turned into underscores; the current columns have neither, so they match
  ''' the keys from CreateParamsDictFromEntity exactly.
  ''' </summary>
  Private ReadOnly Property SQLInsertString As String
    Get
      Static _strInsertSQL As String = ""
      If String.IsNullOrEmpty(_strInsertSQL) Then
        Dim sb As New Text.StringBuilder()
        Dim lstCols As New List(Of String)
        lstCols.AddRange(LohnKalkProjektRepository.DBColumns)
        Dim lstParams As New List(Of String)
        lstCols.ForEach(Sub(col)
                          lstParams.Add(col.Replace(" ", "_").Replace("-", "_"))
                        End Sub)
        sb.Append("insert into " & DA.GetTableName(LohnKalkProjektRepository.DBName, LohnKalkProjektRepository.TableName))
        sb.Append(" ([" & String.Join("], [", lstCols) & "])")
        sb.Append(" values (@" & String.Join(", @", lstParams) & ")")
        _strInsertSQL = sb.ToString
      End If

      Return _strInsertSQL
    End Get
  End Property

  Private ReadOnly Property SQLSelectString As String
    Get
      Static _strSelectSQL As String = ""
      If String.IsNullOrEmpty(_strSelectSQL) Then
        Dim sb As New Text.StringBuilder
        sb.Append("select ")
        LohnKalkProjektRepository.DBColumns.ForEach(Sub(strCol)
                                                   ' Each column gets an alias prefixed with
                                                   ' TableAlias, e.g. ProjekLohnKa.[Nummer] as
                                                   ' [ProjekLohnKaNummer]; CreateEntityFromDataReader
                                                   ' reads by exactly these aliases.
                                                   sb.Append(Me.TableAlias & ".[" & strCol & "] as [" & Me.TableAlias & strCol & "], ")
                                                 End Sub)
        ' Drops the trailing ", " left after the last column.
        sb.Remove(sb.Length - 2, 2)
        sb.Append(" from " & DA.GetTableName(LohnKalkProjektRepository.DBName, LohnKalkProjektRepository.TableName) & " as " & Me.TableAlias)
        _strSelectSQL = sb.ToString
      End If

      Return _strSelectSQL
    End Get
  End Property

  ''' <summary>
  ''' Builds only the set list, with no where clause; Update appends the condition on every call, so
  ''' this cached text can be reused.
  ''' </summary>
  Private ReadOnly Property SQLUpdateString As String
    Get
      Static _strUpdateSQL As String = ""
      If String.IsNullOrEmpty(_strUpdateSQL) Then
        Dim sb As New Text.StringBuilder
        Dim lstCols As New List(Of String)
        lstCols.AddRange(LohnKalkProjektRepository.DBColumns)
        sb.Append("update " & DA.GetTableName(LohnKalkProjektRepository.DBName, LohnKalkProjektRepository.TableName) & " set ")
        lstCols.ForEach(Sub(strColName)
                          sb.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                        End Sub)
        sb.Remove(sb.Length - 2, 2)
        _strUpdateSQL = sb.ToString
      End If

      Return _strUpdateSQL
    End Get
  End Property

  Friend ReadOnly Property TableAlias As String
    Get
      ' The first six characters of each name: "Projek" & "LohnKa" gives "ProjekLohnKa".
      Return Left(LohnKalkProjektRepository.DBName, 6) & Left(LohnKalkProjektRepository.TableName, 6)
    End Get
  End Property

  Public Shared ReadOnly Property TableName As String
    Get
      Return "LohnKalkProjekt"
    End Get
  End Property

  Public Sub New(pDA As DataAccess)
    _DA = pDA
  End Sub

  ''' <summary>
  ''' Passed to DBSelect as the per-row factory; values are converted through the DataAccess
  ''' helpers.
  ''' </summary>
  Friend Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As LohnKalkProjekt
    Dim KalkProjekt As New LohnKalkProjekt

    KalkProjekt.Bezeichnung = DataAccess.CStr(pDataReader(Me.TableAlias & "Bezeichnung"))
    KalkProjekt.BezLohn = DataAccess.CDbl(pDataReader(Me.TableAlias & "BezLohn"))
    KalkProjekt.DefaultLohngruppe = DataAccess.CBool(pDataReader(Me.TableAlias & "DefaultLohngruppe"))
    KalkProjekt.FixeLGK = DataAccess.CDbl(pDataReader(Me.TableAlias & "FixeLGK"))
    KalkProjekt.Gemeinkosten = DataAccess.CDbl(pDataReader(Me.TableAlias & "Gemeinkosten"))
    KalkProjekt.Gewinn = DataAccess.CDbl(pDataReader(Me.TableAlias & "Gewinn"))
    KalkProjekt.Nummer = DataAccess.CInt(pDataReader(Me.TableAlias & "Nummer"))
    KalkProjekt.PrjNr = DataAccess.CStr(pDataReader(Me.TableAlias & "PrjNr"))
    KalkProjekt.VerLohn = DataAccess.CDbl(pDataReader(Me.TableAlias & "VerLohn"))

    Return KalkProjekt
  End Function

  ''' <summary>
  ''' Keys must equal the parameter names in the insert and update SQL. A column added to DBColumns
  ''' needs an entry here, or that statement will lack a value.
  ''' </summary>
  Private Function CreateParamsDictFromEntity(ByVal pEntity As LohnKalkProjekt) As Dictionary(Of String, Object)
    Dim dicParams As New Dictionary(Of String, Object)
    dicParams.Add("Bezeichnung", pEntity.Bezeichnung)
    dicParams.Add("BezLohn", pEntity.BezLohn)
    dicParams.Add("DefaultLohngruppe", pEntity.DefaultLohngruppe)
    dicParams.Add("FixeLGK", pEntity.FixeLGK)
    dicParams.Add("Gemeinkosten", pEntity.Gemeinkosten)
    dicParams.Add("Gewinn", pEntity.Gewinn)
    dicParams.Add("Nummer", pEntity.Nummer)
    dicParams.Add("PrjNr", pEntity.PrjNr)
    dicParams.Add("VerLohn", pEntity.VerLohn)

    Return dicParams
  End Function

  Public Sub Delete(ByVal pstrPrjNr As String, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""

    Try
      ' An empty or Nothing project number also deletes rows whose PrjNr is null, e.g. Delete("")
      ' runs "where ([PrjNr] = @PrjNr or [PrjNr] is null)".
      Dim strWhereSql As String = "delete from " & DA.GetTableName(LohnKalkProjektRepository.DBName, LohnKalkProjektRepository.TableName) & " where ([PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or [PrjNr] is null)", ")")

      Dim dicParams As New Dictionary(Of String, Object)
      dicParams.Add("PrjNr", pstrPrjNr)

      Me.DA.DBNonQuery(LohnKalkProjektRepository.DBName, strWhereSql, dicParams)
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try
  End Sub

  Public Function GetDefaultLohngruppeByPrjNr(ByVal pstrPrjNr As String, ByRef prefstrErrMsg As String) As LohnKalkProjekt
    Dim elmList As LohnKalkProjekt = Nothing
    prefstrErrMsg = ""

    Try
      Dim strAddSQL As String = "where (" & Me.TableAlias & ".[PrjNr] = @PrjNr and " & Me.TableAlias & ".[DefaultLohngruppe] = @DefaultLohngruppe)"
      Dim dicParams As New Dictionary(Of String, Object)
      dicParams.Add("PrjNr", pstrPrjNr)
      dicParams.Add("DefaultLohngruppe", True)

      Dim lstResult As List(Of LohnKalkProjekt) = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)
      ' Only the first match is returned; Nothing means no default row was found or the query
      ' failed.
      If lstResult.Count > 0 Then
        elmList = lstResult(0)
      End If
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try

    Return elmList
  End Function

  ''' <summary>
  ''' pstrAddSQL is appended after the select, so it must start with "where" or be empty. Errors
  ''' come back as an empty list plus the message.
  ''' </summary>
  Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of LohnKalkProjekt)
    Dim lstElm As New List(Of LohnKalkProjekt)
    prefstrErrMsg = ""

    Try
      Dim strSQL As String = Me.SQLSelectString & " " & pstrAddSQL

      lstElm = Me.DA.DBSelect(LohnKalkProjektRepository.DBName, strSQL, pdicParams, AddressOf Me.CreateEntityFromDataReader, Nothing).OfType(Of LohnKalkProjekt).ToList
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try

    Return lstElm
  End Function

  Public Function GetList(ByRef prefstrErrMsg As String) As List(Of LohnKalkProjekt)
    Dim lstElm As List(Of LohnKalkProjekt) = Me.GetList("", Nothing, prefstrErrMsg)
    Return lstElm
  End Function

  Public Function GetListByPrjNr(ByVal pstrPrjNr As String, ByRef prefstrErrMsg As String) As List(Of LohnKalkProjekt)
    Dim elmList As List(Of LohnKalkProjekt) = Nothing
    prefstrErrMsg = ""

    Try
      Dim strAddSQL As String = "where "
      Dim dicParams As New Dictionary(Of String, Object)
      ' LIKE lets the caller pass SQL wildcards in pstrPrjNr; without them this acts as equality.
      strAddSQL = strAddSQL & Me.TableAlias & ".[PrjNr] LIKE @PrjNr"
      dicParams.Add("PrjNr", pstrPrjNr)
      elmList = Me.GetList(strAddSQL, dicParams, prefstrErrMsg)
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try

    Return elmList
  End Function

  Public Function GetListDefaultLohngruppenByPrjNrList(ByVal pstrPrjNrList As List(Of String), ByRef prefstrErrMsg As String) As List(Of LohnKalkProjekt)
    prefstrErrMsg = ""

    Try
      Dim dicParams As New Dictionary(Of String, Object)
      Dim strSql As String = "where " & Me.TableAlias & ".[DefaultLohngruppe] = @DefaultLohngruppe and ("
      dicParams.Add("DefaultLohngruppe", True)

      Dim i As Integer = 0
      ' One numbered parameter per entry. For two numbers the clause becomes "... and
      ' (ProjekLohnKa.[PrjNr] = @PrjNr1 or ProjekLohnKa.[PrjNr] = @PrjNr2)".
      For Each prjnr As String In pstrPrjNrList
        i += 1
        strSql = strSql & Me.TableAlias & ".[PrjNr] = @PrjNr" & i.ToString & " or "
        dicParams.Add("PrjNr" & i.ToString, prjnr)
      Next
      ' An empty list returns early, since trimming would otherwise leave an unbalanced "and ("
      ' clause.
      If i = 0 Then
        Return New List(Of LohnKalkProjekt)
      End If
      ' Cuts the trailing " or " (four characters) and closes the parenthesis.
      strSql = strSql.Substring(0, strSql.Length - 4) & ")"

      Return GetList(strSql, dicParams, prefstrErrMsg)
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
      Return New List(Of LohnKalkProjekt)
    End Try
  End Function

  Public Sub Insert(ByVal pEntity As LohnKalkProjekt, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""
    Try
      Dim strSqlInsert As String = Me.SQLInsertString
      Dim dicParams As Dictionary(Of String, Object) = Me.CreateParamsDictFromEntity(pEntity)

      Me.DA.DBNonQuery(LohnKalkProjektRepository.DBName, strSqlInsert, dicParams)
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try
  End Sub

  Public Sub Update(ByVal pEntity As LohnKalkProjekt, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""
    Try
      Dim strSqlUpdate As String = Me.SQLUpdateString

      ' As in Delete, an empty PrjNr on the entity also matches rows where PrjNr is null.
      strSqlUpdate = strSqlUpdate & " where ([PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pEntity.PrjNr), " or [PrjNr] is null)", ")")

      Dim dicParams As Dictionary(Of String, Object) = Me.CreateParamsDictFromEntity(pEntity)

      Me.DA.DBNonQuery(LohnKalkProjektRepository.DBName, strSqlUpdate, dicParams)
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
    End Try
  End Sub

End Class
End Namespace
