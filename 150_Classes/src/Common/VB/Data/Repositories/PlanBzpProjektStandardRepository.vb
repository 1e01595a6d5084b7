' Maps rows of the ProjekteStandard table in the Plan_BZP database to PlanBzpProjektStandard
' entities and back, building insert, select and update SQL from a shared property-to-column map.
' PropertiesFilter narrows which properties take part, and when it is empty every mapped column is
' used. Each instance builds its SQL strings on first use and caches them; the filter's
' CollectionChanged handler clears these caches so the next access rebuilds them. Reads go through
' the private GetList, which appends a where clause to the cached select and passes
' CreateEntityFromDataReader to DA.DBSelect. Writes send a parameter dictionary from
' CreateParamsDictFromEntity to DA.DBNonQuery, and every public operation reports failures through
' a ByRef message string instead of throwing.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Data
Imports System.Linq
Imports System.Text
Imports Common.VB.Classes.DataAccess
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories
Public Class PlanBzpProjektStandardRepository

#Region "Fields"

  ''' <summary>
  ''' Set only by the constructor; every query and table-name lookup in this class runs through it.
  ''' </summary>
  Private _DA As DataAccess

#End Region ' Fields

#Region "Properties"

  Private ReadOnly Property DA As DataAccess
    Get
      Return _DA
    End Get
  End Property

  Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
    Get
      ' Built on first access and then shared by all instances; keys are entity property names,
      ' used as parameter names and alias suffixes, and values are database column names.
      If IsNothing(_DBColumnMapping) Then
        _DBColumnMapping = New Dictionary(Of String, String)

        With _DBColumnMapping
          .Add("StdPrjIndex", "StdPrjIndex")
          .Add("Bezeichnung", "Bezeichnung")
          .Add("KurzBezeichnung", "KurzBezeichnung")
          .Add("GültigMitarbeiter", "GültigMitarbeiter")
          .Add("GültigFahrzeugGerät", "GültigFahrzeugGerät")
          .Add("Fix", "Fix")
          .Add("LA_Nummer", "LA_Nummer")

        End With
      End If

      Return _DBColumnMapping
    End Get

  End Property
  Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

  Public Shared ReadOnly Property DBName As String
    Get
      Return "Plan_BZP"
    End Get

  End Property

  ''' <summary>
  ''' Holds property names that must match mapping keys exactly; names not in the mapping are
  ''' ignored by the SQL builders.
  ''' </summary>
  Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String) = New ObservableCollection(Of String)

  Private ReadOnly Property SQLInsertString As String
    Get
      ' An empty string marks the cache as not built; Evt_PropertiesFilter_CollectionChanged
      ' resets it to this state.
      If String.IsNullOrEmpty(_SQLInsertString) Then
        Dim sql As New StringBuilder
        Dim DictCols As New Dictionary(Of String, String)

        For Each item As KeyValuePair(Of String, String) In DBColumnMapping
          ' DictCols keeps the mapping's order, so column list and value list stay aligned.
          If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(item.Key) Then DictCols.Add(item.Key, item.Value)
        Next

        Dim ColNames As List(Of String) = DictCols.Values.ToList
        Dim PropNames As List(Of String) = DictCols.Keys.ToList

        sql.Append("insert into " & DA.GetTableName(DBName, TableName))
        sql.Append(" (" & "[" & String.Join("], [", ColNames) & "]" & ")")
        ' With filter {"Bezeichnung","Fix"} this gives "insert into <table> ([Bezeichnung], [Fix])
        ' values (@Bezeichnung, @Fix)"; the placeholders must match the keys that
        ' CreateParamsDictFromEntity adds under the same filter.
        sql.Append(" values (" & "@" & String.Join(", @", PropNames) & ")")

        _SQLInsertString = sql.ToString
      End If

      Return _SQLInsertString
    End Get
  End Property
  Private _SQLInsertString As String = ""

  Private ReadOnly Property SQLSelectString As String
    Get
      If String.IsNullOrEmpty(_SQLSelectString) Then
        Dim sql As New StringBuilder
        Dim DictCols As New Dictionary(Of String, String)

        For Each item As KeyValuePair(Of String, String) In DBColumnMapping
          If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(item.Key) Then DictCols.Add(item.Key, item.Value)
        Next

        sql.Append("select ")

        For Each item As KeyValuePair(Of String, String) In DictCols
          ' Each column is aliased as TableAlias plus property name, e.g. Bezeichnung becomes
          ' [Plan_BProjekBezeichnung]; CreateEntityFromDataReader finds columns by exactly these
          ' names.
          sql.Append(TableAlias & ".[" & item.Value & "] as [" & TableAlias & item.Key & "], ")
        Next

        ' Drops the trailing ", " left by the last column.
        sql.Remove(sql.Length - 2, 2)
        sql.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

        _SQLSelectString = sql.ToString
      End If

      Return _SQLSelectString
    End Get
  End Property
  Private _SQLSelectString As String = ""

  Private ReadOnly Property SQLUpdateString As String
    Get
      If String.IsNullOrEmpty(_SQLUpdateString) Then
        Dim sql As New StringBuilder
        Dim DictCols As New Dictionary(Of String, String)

        For Each item As KeyValuePair(Of String, String) In DBColumnMapping
          If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(item.Key) Then DictCols.Add(item.Key, item.Value)
        Next

        sql.Append("update " & DA.GetTableName(DBName, TableName) & " set ")

        For Each item As KeyValuePair(Of String, String) In DictCols
          sql.Append("[" & item.Value & "]=" & "@" + item.Key & ", ")
        Next

        ' The string ends after the set list with no where clause; Update appends one per call, so
        ' the cached text stays reusable.
        sql.Remove(sql.Length - 2, 2)

        _SQLUpdateString = sql.ToString
      End If

      Return _SQLUpdateString
    End Get
  End Property
  Private _SQLUpdateString As String = ""

  Friend Shared ReadOnly Property TableAlias As String
    Get
      ' Takes the first six characters of each name: "Plan_B" & "Projek" gives "Plan_BProjek".
      Return Left(DBName, 6) & Left(TableName, 6)
    End Get
  End Property

  Public Shared ReadOnly Property TableName As String
    Get
      Return "ProjekteStandard"
    End Get
  End Property

#End Region ' Properties

#Region "Private Methods"

  ''' <summary>
  ''' Clears all three cached statements so the next access rebuilds them with the current filter.
  ''' </summary>
  Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
    _SQLInsertString = String.Empty
    _SQLSelectString = String.Empty
    _SQLUpdateString = String.Empty
  End Sub

#End Region ' Private Methods

#Region "Constructor"

  Public Sub New(pDA As DataAccess)
    _DA = pDA

    ' Removing first ensures the handler is attached only once; removing a handler that is not
    ' attached has no effect.
    RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged

    AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
  End Sub

#End Region ' Constructor

#Region "Factory"

  ''' <summary>
  ''' Shared so DBSelect can call it as a delegate for each row; any property whose aliased column
  ''' is absent, for example because the filter excluded it, keeps the entity's default value.
  ''' </summary>
  Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As PlanBzpProjektStandard
    ' Collects the reader's column names by ordinal so each lookup below is an exact name match
    ' via IndexOf.
    Dim liste As List(Of String) = (From idx In Enumerable.Range(0, pDataReader.FieldCount) Select pDataReader.GetName(idx)).ToList()

    Dim intIdx As Integer
    Dim Entity As New PlanBzpProjektStandard()

    With Entity
      intIdx = liste.IndexOf(TableAlias & "StdPrjIndex")
      If intIdx >= 0 Then .StdPrjIndex = DataAccess.CInt(pDataReader(intIdx))

      intIdx = liste.IndexOf(TableAlias & "Bezeichnung")
      If intIdx >= 0 Then .Bezeichnung = DataAccess.CStr(pDataReader(intIdx))

      intIdx = liste.IndexOf(TableAlias & "KurzBezeichnung")
      If intIdx >= 0 Then .KurzBezeichnung = DataAccess.CStr(pDataReader(intIdx))

      intIdx = liste.IndexOf(TableAlias & "GültigMitarbeiter")
      If intIdx >= 0 Then .GültigMitarbeiter = DataAccess.CBool(pDataReader(intIdx))

      intIdx = liste.IndexOf(TableAlias & "GültigFahrzeugGerät")
      If intIdx >= 0 Then .GültigFahrzeugGerät = DataAccess.CBool(pDataReader(intIdx))

      intIdx = liste.IndexOf(TableAlias & "Fix")
      If intIdx >= 0 Then .Fix = DataAccess.CBool(pDataReader(intIdx))

      intIdx = liste.IndexOf(TableAlias & "LA_Nummer")
      If intIdx >= 0 Then .LA_Nummer = DataAccess.CStr(pDataReader(intIdx))
    End With

    Return Entity
  End Function

  ''' <summary>
  ''' Applies the same filter test as the SQL builders, so the parameter set matches the
  ''' placeholders in the cached statements.
  ''' </summary>
  Private Function CreateParamsDictFromEntity(pEntity As PlanBzpProjektStandard) As Dictionary(Of String, Object)
    Dim params As New Dictionary(Of String, Object)

    With params
      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("StdPrjIndex") Then .Add("StdPrjIndex", pEntity.StdPrjIndex)

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bezeichnung") Then .Add("Bezeichnung", pEntity.Bezeichnung)

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KurzBezeichnung") Then .Add("KurzBezeichnung", pEntity.KurzBezeichnung)

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GültigMitarbeiter") Then .Add("GültigMitarbeiter", pEntity.GültigMitarbeiter)

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GültigFahrzeugGerät") Then .Add("GültigFahrzeugGerät", pEntity.GültigFahrzeugGerät)

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Fix") Then .Add("Fix", pEntity.Fix)

      If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LA_Nummer") Then .Add("LA_Nummer", pEntity.LA_Nummer)
    End With

    Return params
  End Function

#End Region ' Factory

#Region "CRUD Operations"

  Public Sub Delete(ByVal pintStdPrjIndex As Integer, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""
    Try
      ' For index 0 the clause also matches rows whose StdPrjIndex is null, e.g. "where
      ' ([StdPrjIndex] = @StdPrjIndex or [StdPrjIndex] is null)".
      Dim sql As String = "delete from " & DA.GetTableName(DBName, TableName) & " where (" & "[StdPrjIndex] = @StdPrjIndex" & If(pintStdPrjIndex = 0, " or [StdPrjIndex] is null)", ")")

      Dim dict As New Dictionary(Of String, Object)
      dict.Add("StdPrjIndex", pintStdPrjIndex)

      Dim retVal As Integer = DA.DBNonQuery(DBName, sql, dict)

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try
  End Sub

  Public Function GetByStdPrjIndex(ByVal pintStdPrjIndex As Integer, ByRef prefstrErrMsg As String) As PlanBzpProjektStandard
    Dim retVal As PlanBzpProjektStandard = Nothing

    prefstrErrMsg = ""
    Try
      ' Uses TableAlias because the cached select names the table by that alias; index 0 again
      ' also matches null keys.
      Dim sql As String = "where (" & TableAlias & ".[StdPrjIndex] = @StdPrjIndex" & If(pintStdPrjIndex = 0, " or " & TableAlias & ".[StdPrjIndex] is null)", ")")

      Dim dict As New Dictionary(Of String, Object)
      dict.Add("StdPrjIndex", pintStdPrjIndex)

      ' GetList sets prefstrErrMsg itself and returns an empty list on failure, so retVal then
      ' stays Nothing.
      Dim liste As List(Of PlanBzpProjektStandard) = GetList(sql, dict, prefstrErrMsg)

      ' Only the first row is returned even if several match, as can happen with index 0 and null
      ' keys.
      If liste.Count > 0 Then retVal = liste(0)

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)

    End Try

    Return retVal
  End Function

  Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of PlanBzpProjektStandard)
    Dim liste As New List(Of PlanBzpProjektStandard)

    prefstrErrMsg = ""
    Try
      ' pstrAddSQL is appended right after the FROM alias, so it must be empty or begin with a
      ' clause such as where.
      Dim sql As String = SQLSelectString & " " & pstrAddSQL

      ' OfType keeps only items that are PlanBzpProjektStandard, discarding anything else the
      ' delegate path returns.
      liste = DA.DBSelect(DBName, sql, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of PlanBzpProjektStandard)().ToList()

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)

    End Try

    Return liste
  End Function

  Public Function GetList(ByRef prefstrErrMsg As String) As List(Of PlanBzpProjektStandard)
    Dim retVal As List(Of PlanBzpProjektStandard)

    ' An empty clause and no parameters select every row through the cached select.
    retVal = GetList("", Nothing, prefstrErrMsg)

    Return retVal
  End Function

  Public Sub Insert(pEntity As PlanBzpProjektStandard, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""
    Try
      ' With a non-empty filter only the filtered columns are inserted; the others are left to the
      ' database.
      Dim sql As String = SQLInsertString
      Dim params As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

      Dim retVal As Integer = DA.DBNonQuery(DBName, sql, params)

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try
  End Sub

  ''' <summary>
  ''' Update a record.
  ''' </summary>
  Public Sub Update(pEntity As PlanBzpProjektStandard, ByRef prefstrErrMsg As String)
    prefstrErrMsg = ""
    Try
      Dim sql As String = SQLUpdateString

      ' The where clause reads @StdPrjIndex from the same parameter dictionary, so StdPrjIndex
      ' must be included by the filter, or the filter left empty, for the statement to get that
      ' value.
      sql = sql & " where (" & "[StdPrjIndex] = @StdPrjIndex" & If(pEntity.StdPrjIndex = 0, " or [StdPrjIndex] is null)", ")")

      Dim params As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

      Dim retVal As Integer = DA.DBNonQuery(DBName, sql, params)

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
    End Try
  End Sub

#End Region ' CRUD Operations

End Class

End Namespace
