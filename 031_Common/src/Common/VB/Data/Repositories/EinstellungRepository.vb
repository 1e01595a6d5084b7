' Stores and reads named setting values (Einstellungen) per user ID in one database table,
' building parameterized SQL over the DataAccess helper. The shared column mapping and the
' PropertiesFilter together decide which columns the cached insert, select and update strings
' contain, and a change to the filter clears those caches so they are rebuilt on the next use.
' Reads run through the private GetList, which appends a WHERE clause to the select string and
' maps each row with CreateEntityFromDataReader. Errors are not thrown but returned through the
' ByRef error-message argument, and callers check it after each step.
#Region "Imports"
Imports System.Collections.ObjectModel
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Data.Entities
#End Region

Namespace Common.VB.Data.Repositories
    ''' <summary>
    ''' Each instance is bound to one DataAccess and one database name, so two instances can address
    ''' the same table in different databases, as TransferUserSettings does.
    ''' </summary>
    Public Class EinstellungRepository

#Region "Fields"
        ''' <summary>
        ''' Every query and command of the instance is run through this object.
        ''' </summary>
        Private _DA As DataAccess
        Private _DBName As String = ""
        ''' <summary>
        ''' An empty filter means all mapped properties are used; otherwise only the listed property
        ''' names take part in select, insert, update and parameter building.
        ''' </summary>
        Private _PropertiesFilter As New ObservableCollection(Of String)
        ''' <summary>
        ''' The three SQL fields cache generated statements; an empty string means not built yet.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private _SQLSelectString As String = ""
        Private _SQLUpdateString As String = ""
        ''' <summary>
        ''' Built lazily and shared by all instances, since the property-to-column mapping does not
        ''' depend on the database.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        ''' <summary>
        ''' Cached once per process after the first read of ComputerUser.
        ''' </summary>
        Private Shared _ComputerUser As String = ""
#End Region

#Region "Properties"
        Private Shared ReadOnly Property ComputerUser As String
            Get
                If String.IsNullOrEmpty(_ComputerUser) Then
                    ' Combines machine and Windows user name, for example "PC01\anna"; this value
                    ' is written to GeändertWer and also used as a user ID for machine-specific
                    ' settings.
                    _ComputerUser = $"{System.Environment.MachineName}\{System.Environment.UserName}"
                End If
                Return _ComputerUser
            End Get
        End Property

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                ' Keys are entity property names and values are table column names; here every
                ' pair is identical, but the SQL builders use keys for parameters and aliases and
                ' values for columns, so they can be changed independently.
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

        Public ReadOnly Property DBName As String
            Get
                Return _DBName
            End Get
        End Property

        ''' <summary>
        ''' a list that allows to filter the properties to load.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                ' The filtered mapping drops RecordNr, so the insert never supplies it; with no
                ' filter this yields "insert into <table> ([Einstellung], [Wert], [UserID],
                ' [GeändertWer], [GeändertWann]) values (@Einstellung, @Wert, @UserID,
                ' @GeändertWer, @GeändertWann)".
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim strSQL As New StringBuilder
                    Dim dicColumnMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        ' Property names in the filter that are not keys of the mapping are
                        ' ignored here.
                        If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key) Then
                            dicColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    dicColumnMapping.Remove("RecordNr")
                    Dim lstColumns As List(Of String) = dicColumnMapping.Values.ToList
                    Dim lstProperties As List(Of String) = dicColumnMapping.Keys.ToList

                    strSQL.Append("insert into " & DA.GetTableName(Me.DBName, Me.TableName))
                    strSQL.Append(" ([" & String.Join("], [", lstColumns) & "])")
                    ' Parameter names are the property keys, matching the dictionary keys produced
                    ' by CreateParamsDictFromEntity.
                    strSQL.Append(" values (@" & String.Join(", @", lstProperties) & ")")

                    _SQLInsertString = strSQL.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        Private ReadOnly Property SQLSelectString As String
            Get
                ' Each column is aliased as table alias plus property name; with alias
                ' "ProdukEinste" the first item is "ProdukEinste.[RecordNr] as
                ' [ProdukEinsteRecordNr]". CreateEntityFromDataReader finds the values by exactly
                ' these aliased names.
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim strSQL As New StringBuilder
                    Dim dicColumnMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            dicColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    strSQL.Append("select ")
                    For Each kvp As KeyValuePair(Of String, String) In dicColumnMapping
                        strSQL.Append(Me.TableAlias & ".[" & kvp.Value & "] as [" & Me.TableAlias & kvp.Key & "], ")
                    Next
                    ' Cuts the trailing ", " left by the loop before the FROM clause is added.
                    strSQL.Remove(strSQL.Length - 2, 2)
                    ' The table alias is declared here, so every WHERE clause passed to GetList
                    ' must qualify columns with TableAlias.
                    strSQL.Append(" from " & DA.GetTableName(Me.DBName, Me.TableName) & " as " & Me.TableAlias)

                    _SQLSelectString = strSQL.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                ' Yields only "update <table> set [col]=@prop, ..." without a WHERE clause; Update
                ' appends the RecordNr condition on each call so the cached text stays reusable.
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim strSQL As New StringBuilder
                    Dim dicColumnMapping As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key) Then
                            dicColumnMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' RecordNr is excluded from the SET list because it is used only as the row
                    ' key.
                    dicColumnMapping.Remove("RecordNr")

                    strSQL.Append("update " & DA.GetTableName(Me.DBName, Me.TableName) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In dicColumnMapping
                        strSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    ' Removes the trailing ", " after the last assignment.
                    strSQL.Remove(strSQL.Length - 2, 2)

                    _SQLUpdateString = strSQL.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        Friend ReadOnly Property TableAlias As String
            Get
                ' Takes up to six characters of each name; for DBName "Produktion" this gives
                ' "Produk" & "Einste" = "ProdukEinste". Shorter names are used whole.
                Return Left(Me.DBName, 6) & Left(Me.TableName, 6)
            End Get
        End Property

        ''' <summary>
        ''' Shared, so the static TransferUserSettings and instance code share the same table name.
        ''' </summary>
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Einstellungen"
            End Get
        End Property
#End Region


#Region "Constructor"
        ''' <summary>
        ''' The database name is passed to GetTableName and to every DA call, so it selects which
        ''' database this repository works on.
        ''' </summary>
        Public Sub New(pDA As DataAccess, pstrDBName As String)
            _DA = pDA
            _DBName = pstrDBName
            ' Removing before adding keeps the handler attached once even if this wiring runs
            ' again.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub
#End Region


#Region "Event Handlers"
        ''' <summary>
        ''' Any add, remove or replace in PropertiesFilter clears all three cached SQL strings so
        ''' they are rebuilt with the new column set.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub
#End Region

        ''' <summary>
        ''' Passed as a delegate to DBSelect and called per row. It first collects the column names
        ''' by position, then reads each property only if its aliased column is present, so columns
        ''' left out by the filter keep the entity's default values.
        ''' </summary>
        Friend Function CreateEntityFromDataReader(pDataReader As IDataReader) As [Einstellung]
            ' Creates an array of FieldCount elements only to get the indexes 0..FieldCount-1 and
            ' maps each index to its column name.
            Dim lstColumnNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList
            Dim intIndex As Integer
            Dim entity As New [Einstellung]
            With entity
                ' IndexOf returns -1 for a column that is not in the result, and that property is
                ' then skipped.
                intIndex = lstColumnNames.IndexOf(Me.TableAlias & "RecordNr")
                If intIndex >= 0 Then
                    .RecordNr = DataAccess.CInt(pDataReader(intIndex))
                End If
                intIndex = lstColumnNames.IndexOf(Me.TableAlias & "Einstellung")
                If intIndex >= 0 Then
                    .Einstellung = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lstColumnNames.IndexOf(Me.TableAlias & "Wert")
                If intIndex >= 0 Then
                    .Wert = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lstColumnNames.IndexOf(Me.TableAlias & "UserID")
                If intIndex >= 0 Then
                    .UserID = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lstColumnNames.IndexOf(Me.TableAlias & "GeändertWer")
                If intIndex >= 0 Then
                    .GeändertWer = DataAccess.CStr(pDataReader(intIndex))
                End If
                intIndex = lstColumnNames.IndexOf(Me.TableAlias & "GeändertWann")
                If intIndex >= 0 Then
                    .GeändertWann = DataAccess.CDate(pDataReader(intIndex))
                End If
            End With
            Return entity
        End Function

        ''' <summary>
        ''' Keys equal the SQL parameter names; the same filter rule as in the SQL builders applies,
        ''' so the dictionary and the cached statements contain the same parameters.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As [Einstellung]) As Dictionary(Of String, Object)
            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RecordNr") Then
                    .Add("RecordNr", pEntity.RecordNr)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Einstellung") Then
                    .Add("Einstellung", pEntity.Einstellung)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Wert") Then
                    .Add("Wert", pEntity.Wert)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("UserID") Then
                    .Add("UserID", pEntity.UserID)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("GeändertWer") Then
                    .Add("GeändertWer", pEntity.GeändertWer)
                End If
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("GeändertWann") Then
                    .Add("GeändertWann", pEntity.GeändertWann)
                End If
            End With
            Return dicParams
        End Function

        ''' <summary>
        ''' Deletes by key without the table alias, since the statement has no FROM alias; a
        ''' RecordNr with no matching row only affects nothing.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQLString As String = "delete from " & DA.GetTableName(Me.DBName, Me.TableName) & " where [RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                Me.DA.DBNonQuery(Me.DBName, strSQLString, dicParams)
            Catch ex As Exception
                ' Failures are reported only through the message argument; callers must check it.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Function EinstellungLaden(ByRef preflisEinstellungen As List(Of Entities.Einstellung), pstrEinstellung As String, pintBenuzterNr As Integer, ByRef prefstrErrMsg As String) As Entities.Einstellung
            Try
                ' A non-null list is used as is without any database access, so the caller's list
                ' acts as a cache across calls.
                If IsNothing(preflisEinstellungen) Then
                    Dim lisResult As New List(Of Entities.Einstellung)
                    ' Each GetListByUserID call first clears prefstrErrMsg, so the check after
                    ' each call sees only that call's error.
                    lisResult.AddRange(GetListByUserID(pintBenuzterNr.ToString, prefstrErrMsg))
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                        ' On any error the ByRef list is left unassigned, so a later call loads
                        ' again.
                        Return Nothing
                    End If
                    lisResult.AddRange(GetListByUserID(ComputerUser, prefstrErrMsg))
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                        Return Nothing
                    End If
                    lisResult.AddRange(GetListByUserID(String.Empty, prefstrErrMsg))
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                        Return Nothing
                    End If
                    preflisEinstellungen = lisResult
                End If
                ' String.Equals compares ordinally and case-sensitively; if no entry matches,
                ' Nothing is returned with an empty error message.
                Return preflisEinstellungen.FirstOrDefault(Function(e) String.Equals(e.Einstellung, pstrEinstellung))
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Looks up the row for this setting and user, updates it only when the value differs, or
        ''' inserts a new row when none exists; unchanged values cause no write.
        ''' </summary>
        Public Sub EinstellungSpeichern(pstrEinstellung As String, pstrWert As String, pstrUserID As String, ByRef prefstrErrMsg As String)
            Dim entity As Entities.Einstellung = GetByEinstellungUserID(pstrEinstellung, pstrUserID, prefstrErrMsg)
            ' If the lookup failed, nothing is written and the lookup's message is left for the
            ' caller.
            If String.IsNullOrEmpty(prefstrErrMsg) Then
                If Not IsNothing(entity) Then
                    With entity
                        If Not String.Equals(.Wert, pstrWert) Then
                            ' Change time and author are set only on a real value change.
                            .GeändertWann = Date.Now
                            .Wert = pstrWert
                            .GeändertWer = ComputerUser
                            Me.Update(entity, prefstrErrMsg)
                        End If
                    End With
                Else
                    ' RecordNr is left at its default because Insert does not send it.
                    entity = New Entities.Einstellung With {.Einstellung = pstrEinstellung, .UserID = pstrUserID, .Wert = pstrWert, .GeändertWer = ComputerUser, .GeändertWann = Date.Now}
                    Me.Insert(entity, prefstrErrMsg)
                End If
            End If
        End Sub

        Public Function GetByEinstellungUserID(pstrEinstellung As String, pstrUserID As String, ByRef prefstrErrMsg As String) As Entities.Einstellung
            Dim entity As Entities.Einstellung = Nothing
            prefstrErrMsg = ""
            Try
                ' Einstellung is compared with LIKE, so % and _ in the name act as SQL wildcards,
                ' and only the first returned row is used.
                Dim strAddSQL As String = "where (" & Me.TableAlias & ".[Einstellung] like @Einstellung" &
                                                    If(String.IsNullOrEmpty(pstrEinstellung), " or " & Me.TableAlias & ".[Einstellung] is null)", ")")
                strAddSQL &= " and (" & Me.TableAlias & ".[UserID] = @UserID" &
                                        If(String.IsNullOrEmpty(pstrUserID), " or " & Me.TableAlias & ".[UserID] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("Einstellung", pstrEinstellung)
                dicParams.Add("UserID", pstrUserID)
                Dim lisResult As List(Of Entities.Einstellung) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                ' GetList returns an empty list on failure, so this check also covers the error
                ' case.
                If lisResult.Count > 0 Then
                    entity = lisResult(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return entity
        End Function

        ''' <summary>
        ''' Same pattern as GetByEinstellungUserID but keyed on the record number; returns Nothing
        ''' if no row has that number.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Entities.Einstellung
            Dim entity As Entities.Einstellung = Nothing
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String = "where " & Me.TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                Dim lisResult As List(Of Entities.Einstellung) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lisResult.Count > 0 Then
                    entity = lisResult(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return entity
        End Function

        ''' <summary>
        ''' Appends pstrAddSQL to the cached select string with a space; the added text must use
        ''' TableAlias for column names. On failure it returns an empty list and sets the message.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
            Dim lisResult As New List(Of [Einstellung])
            prefstrErrMsg = ""
            Try
                Dim strSQLString As String = Me.SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only Einstellung objects from the results of the delegate.
                lisResult = Me.DA.DBSelect(Me.DBName, strSQLString, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of [Einstellung]).ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lisResult
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
            ' An empty WHERE text and no parameters read every row of the table.
            Dim lisResult As List(Of Entities.Einstellung) = GetList("", Nothing, prefstrErrMsg)
            Return lisResult
        End Function

        ''' <summary>
        ''' Returns all rows whose name matches pstrEinstellung by LIKE; an empty argument also
        ''' includes rows with NULL name.
        ''' </summary>
        Public Function GetListByEinstellung(pstrEinstellung As String, ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String = "where (" & Me.TableAlias & ".[Einstellung] like @Einstellung" &
                                                    If(String.IsNullOrEmpty(pstrEinstellung), " or " & Me.TableAlias & ".[Einstellung] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("Einstellung", pstrEinstellung)
                Return GetList(strAddSQL, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Entities.Einstellung)
            End Try
        End Function

        ''' <summary>
        ''' UserID is compared with "=", not LIKE; an empty or Nothing ID also returns rows where
        ''' UserID is NULL, which is how EinstellungLaden reads global settings.
        ''' </summary>
        Public Function GetListByUserID(pstrUserID As String, ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String = "where (" & Me.TableAlias & ".[UserID] = @UserID" &
                                                    If(String.IsNullOrEmpty(pstrUserID), " or " & Me.TableAlias & ".[UserID] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("UserID", pstrUserID)
                Return GetList(strAddSQL, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Entities.Einstellung)
            End Try
        End Function

        ''' <summary>
        ''' Narrows the user's rows to names starting with a storage key prefix.
        ''' </summary>
        Public Function GetListByUserIDStorageKey(pstrUserID As String, pstrStorageKey As String, ByRef prefstrErrMsg As String) As List(Of Entities.Einstellung)
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String = "where (" & Me.TableAlias & ".[UserID] = @UserID" &
                                                    If(String.IsNullOrEmpty(pstrUserID), " or " & Me.TableAlias & ".[UserID] is null)", ")") &
                                          " and (" & Me.TableAlias & ".[Einstellung] like @StorageKey" &
                                                    If(String.IsNullOrEmpty(pstrStorageKey), " or " & Me.TableAlias & ".[Einstellung] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("UserID", pstrUserID)
                ' The pattern is key + "_%", and _ matches exactly one character, so "Grid"
                ' matches "Grid_Spalten" and also "GridX" but not "Grid" itself. With an empty key
                ' the pattern "_%" matches any non-empty name, and the IS NULL clause adds unnamed
                ' rows.
                dicParams.Add("StorageKey", $"{pstrStorageKey}_%")
                Return GetList(strAddSQL, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Entities.Einstellung)
            End Try
        End Function

        ''' <summary>
        ''' Counts matching rows directly instead of loading them and returns True when at least one
        ''' exists; False is also returned on error, so check the message to tell the cases apart.
        ''' </summary>
        Public Function GetUserSettingsExist(pstrUserID As String, ByRef prefstrErrMsg As String, Optional pstrStorageKey As String = "") As Boolean
            prefstrErrMsg = ""
            Try
                Dim dicParams As New Dictionary(Of String, Object)
                Dim strSQLString As String = _
                    "select count(RecordNr) from " & Me.DA.GetTableName(Me.DBName, Me.TableName) &
                    " where ([UserID] = @UserID" &
                            If(String.IsNullOrEmpty(pstrUserID), " or [UserID] is null)", ")")
                dicParams.Add("UserID", pstrUserID)
                ' Without a storage key all rows of the user are counted; the prefix pattern works
                ' as in GetListByUserIDStorageKey, but NULL names are not included here.
                If Not String.IsNullOrEmpty(pstrStorageKey) Then
                    strSQLString &= " And [Einstellung] like @StorageKey"
                    dicParams.Add("StorageKey", $"{pstrStorageKey}_%")
                End If
                ' The scalar count goes through DataAccess.CInt before being compared with zero.
                Return DataAccess.CInt(Me.DA.DBScalar(Me.DBName, strSQLString, dicParams)) > 0
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return False
            End Try
        End Function

        Public Sub Insert(pEntity As [Einstellung], ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQLString As String = Me.SQLInsertString
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' The insert statement has no RecordNr column, so its parameter is dropped to
                ' match the statement's parameter list.
                dicParams.Remove("RecordNr")
                Me.DA.DBNonQuery(Me.DBName, strSQLString, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Replaces the destination user's settings with copies of the source user's settings,
        ''' optionally limited to one storage key prefix. Source and destination repositories may
        ''' point to different databases. The deletes and inserts run in one transaction scope,
        ''' which is completed only when every step succeeded.
        ''' </summary>
        Public Shared Sub TransferUserSettings(pstrSourceUserID As String,
                                               pstrDestUserID As String,
                                               pstrGeändertWer As String,
                                               ByRef prefstrErrMsg As String,
                                               pstrStorageKey As String,
                                               pbolTransferOnlyIfNewer As Boolean,
                                               pSourceRepo As EinstellungRepository,
                                               pDestRepo As EinstellungRepository)
            prefstrErrMsg = ""
            Try
                Dim lisSourceEinstellungen As List(Of Entities.Einstellung)
                If Not String.IsNullOrEmpty(pstrStorageKey) Then
                    ' A non-empty storage key limits both source and destination lists to names
                    ' starting with that prefix.
                    lisSourceEinstellungen = pSourceRepo.GetListByUserIDStorageKey(pstrSourceUserID, pstrStorageKey, prefstrErrMsg)
                Else
                    lisSourceEinstellungen = pSourceRepo.GetListByUserID(pstrSourceUserID, prefstrErrMsg)
                End If
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
                ' DefaultIfEmpty supplies one new entity when the list is empty, so Max always has
                ' an item; the following check treats a maximum without a value as no source
                ' settings.
                Dim datSourceMax As Date? = lisSourceEinstellungen.DefaultIfEmpty(New Entities.Einstellung).Max(Function(e) e.GeändertWann)
                ' In only-if-newer mode nothing happens when the source has no dated settings;
                ' without that mode the transfer goes on, and an empty source then just deletes
                ' the destination rows.
                If pbolTransferOnlyIfNewer AndAlso Not datSourceMax.HasValue Then
                    '1) keine Einstellungen als Quelle gefunden --> Tate Ende
                    Exit Sub
                End If

                Dim lisDestEinstellungen As List(Of Entities.Einstellung)
                If Not String.IsNullOrEmpty(pstrStorageKey) Then
                    lisDestEinstellungen = pDestRepo.GetListByUserIDStorageKey(pstrDestUserID, pstrStorageKey, prefstrErrMsg)
                Else

                    lisDestEinstellungen = pDestRepo.GetListByUserID(pstrDestUserID, prefstrErrMsg)
                End If

                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
                ' Gets the newest change time of the destination the same way as for the source.
                Dim datDestMax As Date? = lisDestEinstellungen.DefaultIfEmpty(New Entities.Einstellung).Max(Function(e) e.GeändertWann)

                ' Example: source newest 10:00, destination newest 11:00, so datDestMax <
                ' datSourceMax is false and the transfer stops. A destination without a dated
                ' maximum always gets the copy.
                If pbolTransferOnlyIfNewer AndAlso datDestMax.HasValue AndAlso Not (datDestMax < datSourceMax) Then
                    '1) Einstellungen als Quelle gefunden
                    '2) Einstellungen als Ziel gefunden
                    '3) Einstellungen als Ziel sind nicht älter als Eunstellungen als Quelle --> Tate Ende
                    Exit Sub
                End If
                ' Every delete and insert below belongs to this scope; an early Exit Sub leaves
                ' the Using block without Complete.
                Using scp As ITransactionScope = TransactionScopeFactory.CreateScope
                    ' All existing destination rows of the selection are removed first so the copy
                    ' replaces them instead of merging.
                    For Each d As Entities.Einstellung In lisDestEinstellungen
                        'Ziel löschen
                        pDestRepo.Delete(d.RecordNr, prefstrErrMsg)
                        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                            Exit Sub
                        End If
                    Next
                    'alle datensätze einfügen
                    Dim datGeändert As Date = Date.Now
                    ' The source entity objects are changed in place and reused as the new rows,
                    ' so the caller's source objects are changed too.
                    For Each s As Entities.Einstellung In lisSourceEinstellungen
                        ' RecordNr is reset although Insert does not send it; UserID is switched
                        ' to the destination user.
                        s.RecordNr = 0
                        s.UserID = pstrDestUserID
                        s.GeändertWer = pstrGeändertWer
                        ' All copied rows get the same change time and author given by
                        ' pstrGeändertWer.
                        s.GeändertWann = datGeändert
                        pDestRepo.Insert(s, prefstrErrMsg)
                        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                            Exit Sub
                        End If
                    Next
                    ' Reached only when every delete and insert returned no error message.
                    scp.Complete()
                End Using

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Writes all filtered columns of the entity to the row with the entity's RecordNr.
        ''' </summary>
        Public Sub Update(pEntity As [Einstellung], ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQLString As String = Me.SQLUpdateString
                ' The WHERE clause is appended to a local copy each time, so the cached update
                ' string stays without a key condition.
                strSQLString &= " where [RecordNr] = @RecordNr"
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is removed from the SET parameters and re-added below from the entity
                ' directly, so the key parameter is present even when the filter excludes
                ' RecordNr.
                dicParams.Remove("RecordNr")
                Dim dicParamsForNonQuery As New Dictionary(Of String, Object)
                dicParams.ToList.ForEach(Sub(kvp)
                                             dicParamsForNonQuery.Add(kvp.Key, kvp.Value)
                                         End Sub)
                ' Added last, so the parameter set holds every @name of the SET list plus
                ' @RecordNr for the WHERE clause.
                dicParamsForNonQuery.Add("RecordNr", pEntity.RecordNr)
                Me.DA.DBNonQuery(Me.DBName, strSQLString, dicParamsForNonQuery)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

    End Class

End Namespace
