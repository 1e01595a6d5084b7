' Reads and writes rows of the "Einstellungen" settings table through the DataAccess object and
' database name passed to the constructor. Each row holds a setting name, a value, a user key and
' change stamps. The select, insert and update statements are built on first use from the shared
' column mapping, restricted by PropertiesFilter, and cached until the filter changes. The select
' renames every column to the table alias plus the property key, and CreateEntityFromDataReader
' finds columns by those names. The reading methods pass a where fragment and parameters to the
' private GetList, and EinstellungSpeichern chooses between Update and Insert after a lookup by
' name and user. Public methods report failures through a ByRef message string instead of
' throwing.
Imports Common.Classes
Imports Common.Data.Entities

Namespace Common.Data.Repositories
  Public Class EinstellungRepository
#Region "Fields"
    Private Shared _ComputerUser As String = ""
    ''' <summary>
    ''' Maps property keys to database column names. The keys serve as SQL parameter names and alias
    ''' suffixes, and the values serve as column names. It is built once and shared by all
    ''' instances.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

    Private _DA As Classes.DataAccess
    Private _DBName As String = ""
    ''' <summary>
    ''' Property keys that limit the generated SQL and parameters. An empty collection means all
    ''' mapped columns are used.
    ''' </summary>
    Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
    ''' <summary>
    ''' An empty string means the statement is built again on its next read. The filter handler
    ''' resets all three cached statements this way.
    ''' </summary>
    Private _SQLInsertString As String = ""
    Private _SQLSelectString As String = ""
    Private _SQLUpdateString As String = ""
#End Region ' Fields

#Region "Properties"
    Private Shared ReadOnly Property ComputerUser() As String
      Get
        If String.IsNullOrEmpty(_ComputerUser) Then _ComputerUser = String.Concat(Environment.MachineName, "\", Environment.UserName)
        Return _ComputerUser
      End Get
    End Property

    Private ReadOnly Property DA() As DataAccess
      Get
        Return _DA
      End Get
    End Property

    Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
      Get
        If IsNothing(_DBColumnMapping) Then
          _DBColumnMapping = New Dictionary(Of String, String)
          With _DBColumnMapping
            .Add("RecordNr", "RecordNr")
            .Add("Einstellung", "Einstellung")
            .Add("Wert", "Wert")
            .Add("UserID", "UserID")
            .Add("GeändertWer", "GeändertWer")
            .Add("GeändertWann", "GeändertWann")
          End With
        End If
        Return _DBColumnMapping
      End Get
    End Property
    Public ReadOnly Property DBName() As String
      Get
        Return _DBName
      End Get
    End Property

    Public ReadOnly Property PropertiesFilter() As ObjectModel.ObservableCollection(Of String)
      Get
        Return _PropertiesFilter
      End Get
    End Property

    Private ReadOnly Property SQLInsertString() As String
      Get
        'full insert string does not exist, but is requested -> create it and save it for later use
        If String.IsNullOrEmpty(_SQLInsertString) Then
          Dim bldInsert As New Text.StringBuilder
          'add all (not filtered out) DB columns
          Dim dicMapping As New Dictionary(Of String, String)
          ' Keeps a mapping entry when the filter is empty or names its key, which is the same
          ' test used by the select, update and parameter builders.
          For Each kvpMap As KeyValuePair(Of String, String) In EinstellungRepository.DBColumnMapping
            If (PropertiesFilter.Count = 0) OrElse (PropertiesFilter.Contains(kvpMap.Key)) Then
              dicMapping.Add(kvpMap.Key, kvpMap.Value)
            End If
          Next
          'RecordNr isn't inserted
          dicMapping.Remove("RecordNr")
          ' Values and Keys are taken from the same dictionary, so they enumerate in the same
          ' order and each column lines up with its parameter.
          Dim lisDBClNames As List(Of String) = dicMapping.Values.ToList
          Dim lisPropertyNames As List(Of String) = dicMapping.Keys.ToList
          'generate the SQL statement
          bldInsert.Append("insert into " & _DA.GetTableName(DBName, TableName))
          ' With an empty filter the statement is "insert into <table> ([Einstellung], [Wert],
          ' [UserID], [GeändertWer], [GeändertWann]) values (@Einstellung, @Wert, ...)". The table
          ' name comes from _DA.GetTableName.
          bldInsert.Append(" ([" & String.Join("], [", lisDBClNames) & "])")
          bldInsert.Append(" values (@" & String.Join(", @", lisPropertyNames) & ")")
          '  terminate the string
          _SQLInsertString = bldInsert.ToString()
        End If
        Return _SQLInsertString
      End Get
    End Property

    Private ReadOnly Property SQLSelectString() As String
      Get
        'full select string does not exist, but is requested -> create and save it for later use
        If String.IsNullOrEmpty(_SQLSelectString) Then
          Dim bldSelect As New Text.StringBuilder
          'add all (not filtered out) DB columns
          Dim dicMapping As New Dictionary(Of String, String)
          For Each kvpMap As KeyValuePair(Of String, String) In EinstellungRepository.DBColumnMapping
            If (PropertiesFilter.Count = 0) OrElse (PropertiesFilter.Contains(kvpMap.Key)) Then
              dicMapping.Add(kvpMap.Key, kvpMap.Value)
            End If
          Next
          bldSelect.Append("select ")
          For Each kvpMap As KeyValuePair(Of String, String) In dicMapping
            ' For example, with alias "SettinEinste" this appends "SettinEinste.[Wert] as
            ' [SettinEinsteWert], ". CreateEntityFromDataReader looks up exactly these result
            ' names.
            bldSelect.Append(TableAlias & ".[" & kvpMap.Value & "] as [" & TableAlias & kvpMap.Key & "], ")
          Next
          'remove last ", "
          bldSelect.Remove(bldSelect.Length - 2, 2)
          ' The alias after "from" is the prefix used in the column list and in the where
          ' fragments that callers append.
          bldSelect.Append(" from " & _DA.GetTableName(DBName, TableName) & " as " & TableAlias)
          _SQLSelectString = bldSelect.ToString()
        End If
        Return _SQLSelectString
      End Get
    End Property

    Private ReadOnly Property SQLUpdateString() As String
      Get
        'full update string does not exist, but is requested -> create and save it for later use
        If String.IsNullOrEmpty(_SQLUpdateString) Then
          Dim bldUpdate As New Text.StringBuilder
          'add all (not filtered out) DB columns
          Dim dicMapping As New Dictionary(Of String, String)
          For Each kvpMap As KeyValuePair(Of String, String) In EinstellungRepository.DBColumnMapping
            If (PropertiesFilter.Count = 0) OrElse (PropertiesFilter.Contains(kvpMap.Key)) Then
              dicMapping.Add(kvpMap.Key, kvpMap.Value)
            End If
          Next
          'RecordNr is not updated
          dicMapping.Remove("RecordNr")
          ' No where clause is added here. Update appends "where [RecordNr] = @RecordNr" each time
          ' it runs.
          bldUpdate.Append("update " & _DA.GetTableName(DBName, TableName) & " set ")
          For Each kvpMap In dicMapping
            bldUpdate.Append("[" & kvpMap.Value & "]=@" & kvpMap.Key & ", ")
          Next
          'remove last ", "
          bldUpdate.Remove(bldUpdate.Length - 2, 2)
          'terminate the string
          _SQLUpdateString = bldUpdate.ToString
        End If
        Return _SQLUpdateString
      End Get
    End Property

    Friend ReadOnly Property TableAlias() As String
      Get
        ' Takes the first six characters of each name. For example, DBName "Settings" gives
        ' "Settin" + "Einste" = "SettinEinste". Shorter names are used whole.
        Return String.Concat(Left(DBName, 6), Left(TableName, 6))
      End Get
    End Property

    Public Shared ReadOnly Property TableName() As String
      Get
        Return "Einstellungen"
      End Get
    End Property
#End Region ' Properties

#Region "Methods"
    ''' <summary>
    ''' Any add, remove or clear on the filter lands here, so the next read of each SQL property
    ''' rebuilds it with the new column set.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
      ' reset stored SQL strings
      _SQLInsertString = String.Empty
      _SQLSelectString = String.Empty
      _SQLUpdateString = String.Empty
    End Sub

    Public Sub New(ByVal pDA As Classes.DataAccess, ByVal pstrDBName As String)
      _DA = pDA
      _DBName = pstrDBName
      ' Removing the handler before adding it keeps this instance subscribed only once.
      RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
      AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

    Friend Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Entities.Einstellung
      ' Collects the result column names by position. The Integer array only supplies the indexes
      ' 0 to FieldCount-1 to the Select call.
      Dim lisDBClNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList
      Dim ENTEinst As New Entities.Einstellung
      With ENTEinst
        ' A column missing from the result, for example one excluded by the filter, leaves the
        ' entity property at its default.
        Dim intIdx = lisDBClNames.IndexOf(String.Concat(TableAlias, "RecordNr"))
        If intIdx >= 0 Then .RecordNr = DataAccess.[CInt](pDataReader(intIdx))
        intIdx = lisDBClNames.IndexOf(String.Concat(TableAlias, "Einstellung"))
        ' The "Einstellung" column is stored in the entity's dv property.
        If intIdx >= 0 Then .dv = DataAccess.[CStr](pDataReader(intIdx))
        intIdx = lisDBClNames.IndexOf(String.Concat(TableAlias, "Wert"))
        If intIdx >= 0 Then .Wert = DataAccess.[CStr](pDataReader(intIdx))
        intIdx = lisDBClNames.IndexOf(String.Concat(TableAlias, "UserID"))
        If intIdx >= 0 Then .UserID = DataAccess.[CStr](pDataReader(intIdx))
        intIdx = lisDBClNames.IndexOf(String.Concat(TableAlias, "GeändertWer"))
        If intIdx >= 0 Then .GeändertWer = DataAccess.[CStr](pDataReader(intIdx))
        intIdx = lisDBClNames.IndexOf(String.Concat(TableAlias, "GeändertWann"))
        If intIdx >= 0 Then .GeändertWann = DataAccess.[CDate](pDataReader(intIdx))
      End With
      Return ENTEinst
    End Function

    ''' <summary>
    ''' Parameter names equal the mapping keys used after "@" in the generated SQL, and the same
    ''' filter test keeps both sides matched.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(ByVal pEntity As Entities.Einstellung) As Dictionary(Of String, Object)
      Dim dicParams As New Dictionary(Of String, Object)
      With dicParams
        If (PropertiesFilter.Count = 0) OrElse (PropertiesFilter.Contains("RecordNr")) Then .Add("RecordNr", pEntity.RecordNr)
        If (PropertiesFilter.Count = 0) OrElse (PropertiesFilter.Contains("Einstellung")) Then .Add("Einstellung", pEntity.dv)
        If (PropertiesFilter.Count = 0) OrElse (PropertiesFilter.Contains("Wert")) Then .Add("Wert", pEntity.Wert)
        If (PropertiesFilter.Count = 0) OrElse (PropertiesFilter.Contains("UserID")) Then .Add("UserID", pEntity.UserID)
        If (PropertiesFilter.Count = 0) OrElse (PropertiesFilter.Contains("GeändertWer")) Then .Add("GeändertWer", pEntity.GeändertWer)
        If (PropertiesFilter.Count = 0) OrElse (PropertiesFilter.Contains("GeändertWann")) Then .Add("GeändertWann", pEntity.GeändertWann)
      End With
      Return dicParams
    End Function

    ''' <summary>
    ''' Deletes by RecordNr alone, regardless of the filter.
    ''' </summary>
    Public Sub Delete(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String)
      prefstrErrMsg = ""
      Try
        Dim strSQL As String = "delete from " & _DA.GetTableName(DBName, TableName) &
                               " where [RecordNr] = @RecordNr"
        Dim dicParams As New Dictionary(Of String, Object)
        dicParams.Add("RecordNr", pintRecordNr)
        _DA.DBNonQuery(DBName, strSQL, dicParams)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
    End Sub

    ''' <summary>
    ''' When the list is Nothing, it is filled from three queries in this order: the user number as
    ''' text, ComputerUser, and the empty user key, which also matches NULL. The filled list is
    ''' handed back through the ByRef argument so that later calls reuse it. A list that the caller
    ''' passes in is searched as is, and prefstrErrMsg is left unchanged.
    ''' </summary>
    Public Function EinstellungLaden(ByRef preflisEinstellungen As List(Of Entities.Einstellung),
                                     ByVal pstrEinstellung As String, ByVal pintBenuzterNr As Integer,
                                     ByRef prefstrErrMsg As String) As Entities.Einstellung

      Try
        If IsNothing(preflisEinstellungen) Then
          Dim lisEinst As New List(Of Entities.Einstellung)
          lisEinst.AddRange(GetListByUserID(pintBenuzterNr.ToString, prefstrErrMsg))
          ' On the first failure the method returns before the ByRef list is assigned, so the next
          ' call queries again.
          If (Not String.IsNullOrEmpty(prefstrErrMsg)) Then Return Nothing
          lisEinst.AddRange(GetListByUserID(ComputerUser, prefstrErrMsg))
          If (Not String.IsNullOrEmpty(prefstrErrMsg)) Then Return Nothing
          lisEinst.AddRange(GetListByUserID(String.Empty, prefstrErrMsg))
          If (Not String.IsNullOrEmpty(prefstrErrMsg)) Then Return Nothing
          preflisEinstellungen = lisEinst
        End If

        ' FirstOrDefault returns the earliest match, so a user-number entry wins over a
        ' ComputerUser entry, which wins over a general one. The name comparison is exact and
        ' case-sensitive, and the method returns Nothing when no entry matches.
        Return preflisEinstellungen.FirstOrDefault(Function(Einst) String.Equals(Einst.dv, pstrEinstellung))
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        Return Nothing
      End Try
    End Function
    Public Sub EinstellungSpeichern(ByVal pstrEinstellung As String, ByVal pstrWert As String, ByVal pstrUserID As String, ByRef prefstrErrMsg As String)
      Dim ENTEinst As Entities.Einstellung = GetByEinstellungUserID(pstrEinstellung, pstrUserID, prefstrErrMsg)
      ' A failed lookup stops the method, so a database error is not turned into an insert.
      If (Not String.IsNullOrEmpty(prefstrErrMsg)) Then Exit Sub
      If (Not IsNothing(ENTEinst)) Then
        With ENTEinst
          ' If the value is unchanged, nothing is written and the change stamps stay as they are.
          If (Not String.Equals(.Wert, pstrWert)) Then
            .GeändertWann = DateTime.Now
            .Wert = pstrWert
            .GeändertWer = ComputerUser
            ' Uses the RecordNr loaded by the lookup for the update's where clause.
            Update(ENTEinst, prefstrErrMsg)
          End If
        End With
      Else
        ' A new row gets no RecordNr because the insert statement and its parameters leave it out.
        ENTEinst = New Entities.Einstellung With {
          .dv = pstrEinstellung,
          .UserID = pstrUserID,
          .Wert = pstrWert,
          .GeändertWer = ComputerUser,
          .GeändertWann = DateTime.Now
        }
        Insert(ENTEinst, prefstrErrMsg)
      End If
    End Sub

    Public Function GetByEinstellungUserID(ByVal pstrEinstellung As String, ByVal pstrUserID As String,
                                           ByRef prefstrErrMsg As String) As Entities.Einstellung
      Dim ENTEinst As Entities.Einstellung = Nothing
      prefstrErrMsg = ""
      Try
        ' The name must match pstrEinstellung exactly. An empty name or user also
        ' matches NULL in that column.
        Dim strAddSQL As String = "where (" & TableAlias & ".[Einstellung] = @Einstellung" &
                                  If(String.IsNullOrEmpty(pstrEinstellung), " or " + TableAlias + ".[Einstellung] is null)", ")")
        strAddSQL &= " and (" & TableAlias & ".[UserID] = @UserID" &
                                  If(String.IsNullOrEmpty(pstrUserID), " or " + TableAlias + ".[UserID] is null)", ")")

        Dim dicParams As New Dictionary(Of String, Object)
        ' An empty name or user is still passed as a parameter, and the "or ... is null" branch
        ' added above covers rows holding NULL.
        dicParams.Add("Einstellung", pstrEinstellung)
        dicParams.Add("UserID", pstrUserID)
        Dim lisEinstellungen As List(Of Entities.Einstellung) = GetList(strAddSQL, dicParams, prefstrErrMsg)
        ' When several rows match, only the first one returned by the query is used.
        If (lisEinstellungen.Count > 0) Then ENTEinst = lisEinstellungen(0)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
      Return ENTEinst
    End Function

    Public Function GetByRecordNr(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Entities.Einstellung
      Dim ENTEinst As Entities.Einstellung = Nothing
      prefstrErrMsg = ""
      Try
        Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
        Dim dicParams As New Dictionary(Of String, Object)
        dicParams.Add("RecordNr", pintRecordNr)
        Dim lisEinstellungen As List(Of Entities.Einstellung) = GetList(strAddSQL, dicParams, prefstrErrMsg)
        If (lisEinstellungen.Count > 0) Then ENTEinst = lisEinstellungen(0)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
      Return ENTEinst
    End Function

    Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object),
                             ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
      Dim lisEinst As New List(Of Entities.Einstellung)
      prefstrErrMsg = ""
      Try
        ' The fragment follows the cached select after a space. An empty fragment selects every
        ' row.
        Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
        ' Passes CreateEntityFromDataReader to the data layer to build entities. OfType keeps only
        ' Einstellung items, and an exception leaves the empty list.
        lisEinst = _DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of Entities.Einstellung).ToList
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
      Return lisEinst
    End Function

    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
      ' Passing Nothing for the parameters together with an empty fragment reads the whole table.
      Return GetList("", Nothing, prefstrErrMsg)
    End Function

    Public Function GetListByUserID(ByVal pstrUserID As String, ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
      prefstrErrMsg = ""
      Try
        Dim strAddSQL As String = "where (" & TableAlias & ".[UserID] = @UserID" &
                                  If(String.IsNullOrEmpty(pstrUserID), " or " + TableAlias + ".[UserID] is null)", ")")
        Dim dicParams As New Dictionary(Of String, Object)
        dicParams.Add("UserID", pstrUserID)
        Return GetList(strAddSQL, dicParams, prefstrErrMsg)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        Return New List(Of Entities.Einstellung)
      End Try
    End Function

    Public Function GetListByUserIDStorageKey(ByVal pstrUserID As String, ByVal pstrStorageKey As String,
                                              ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
      prefstrErrMsg = ""
      Try
        Dim strAddSQL As String = "where (" & TableAlias & ".[UserID] = @UserID" &
                                  If(String.IsNullOrEmpty(pstrUserID), " or " + TableAlias + ".[UserID] is null)", ")") &
                                  " and (" & TableAlias & ".[Einstellung] like @StorageKey" &
                                  If(String.IsNullOrEmpty(pstrStorageKey), " or " + TableAlias + ".[Einstellung] is null)", ")")
        Dim dicParams As New Dictionary(Of String, Object)
        dicParams.Add("UserID", pstrUserID)
        ' In LIKE, "_" matches any single character and "%" matches any run of characters. For
        ' example, key "Grid" becomes "Grid_%", which matches names that start with "Grid" and
        ' have at least one more character.
        dicParams.Add("StorageKey", pstrStorageKey & "_%")
        Return GetList(strAddSQL, dicParams, prefstrErrMsg)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        Return New List(Of Entities.Einstellung)
      End Try
    End Function

    Public Function GetUserSettingsExist(ByVal pstrUserID As String, ByRef prefstrErrMsg As String, Optional ByVal pstrStorageKey As String = "") As Boolean
      prefstrErrMsg = ""
      Try
        Dim dicParams As New Dictionary(Of String, Object)
        ' Queries the table without the alias and without the filtered select. The storage key
        ' condition is added only when a key is given.
        Dim strSQL As String = "select count(RecordNr) from " & _DA.GetTableName(DBName, TableName) &
                               " where ([UserID] = @UserID" & If(String.IsNullOrEmpty(pstrUserID), " or [UserID] is null)", ")")
        dicParams.Add("UserID", pstrUserID)
        If (Not String.IsNullOrEmpty(pstrStorageKey)) Then
          strSQL &= " And [Einstellung] like @StorageKey"
          dicParams.Add("StorageKey", pstrStorageKey & "_%")
        End If
        ' Only reports whether at least one row matches, not how many.
        Dim intCount As Integer = DataAccess.[CInt](_DA.DBScalar(DBName, strSQL, dicParams))
        Return (intCount > 0)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        Return False
      End Try
    End Function

    Public Sub Insert(ByVal pEntity As Entities.Einstellung, ByRef prefstrErrMsg As String)
      prefstrErrMsg = ""
      Try
        Dim strSQL As String = SQLInsertString
        Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
        ' RecordNr is removed so the parameters match the insert statement, which leaves that
        ' column out.
        dicParams.Remove("RecordNr")
        _DA.DBNonQuery(DBName, strSQL, dicParams)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
    End Sub

    Public Sub Update(ByVal pEntity As Entities.Einstellung, ByRef prefstrErrMsg As String)
      prefstrErrMsg = ""
      Try
        Dim strSQL As String = SQLUpdateString
        strSQL &= " where [RecordNr] = @RecordNr"
        Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
        ' The filter may have included RecordNr as an update parameter. It is removed here and
        ' added again below so that the where clause always receives the entity's RecordNr, even
        ' when the filter excludes it.
        dicParams.Remove("RecordNr")
        Dim dicParamsWithRecordNr As New Dictionary(Of String, Object)
        dicParams.ToList.ForEach(Sub(kvp) dicParamsWithRecordNr.Add(kvp.Key, kvp.Value))
        dicParamsWithRecordNr.Add("RecordNr", pEntity.RecordNr)
        _DA.DBNonQuery(DBName, strSQL, dicParamsWithRecordNr)
      Catch ex As Exception
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try
    End Sub
#End Region ' Methods
  End Class
End Namespace
