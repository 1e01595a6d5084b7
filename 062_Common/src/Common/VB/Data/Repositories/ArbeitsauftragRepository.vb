' Builds and runs the SQL for the Arbeitsauftraege table through the DataAccess instance passed to
' the constructor. Insert, select and update statements are assembled from the shared
' property-to-column mapping, narrowed by PropertiesFilter when that collection is not empty. The
' statement text is built on first use and cached per instance, and any change to PropertiesFilter
' clears that cache so the next request rebuilds it. Reads go through the private GetList, which
' appends a where clause to the cached select and turns each row into an entity with
' CreateEntityFromDataReader, matching columns by the alias-prefixed names the select emits. The
' query and write methods catch exceptions and report them through the ByRef error string, which
' is empty on success.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports System.Runtime.InteropServices

Namespace Common.VB.Data.Repositories

    Public Class ArbeitsauftragRepository

#Region "Properties"

        ''' <summary>
        ''' Set once in the constructor; used to resolve the physical table name and to execute
        ''' every statement.
        ''' </summary>
        Private _DA As DataAccess

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Keys are entity property names, which also serve as SQL parameter names and as column
        ''' alias suffixes; values are database column names.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                ' Built on first access and reused by every instance afterwards.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)

                    With _DBColumnMapping
                        .Add("RecordNr", "RecordNr")
                        .Add("ArbeitsauftragGUID", "ArbeitsauftragGUID")
                        .Add("DokumentGUID", "DokumentGUID")
                        .Add("ArbAufRubrikGUID", "ArbAufRubrikGUID")
                        .Add("AdresseKey", "AdresseKey")
                        .Add("AuftragKey", "AuftragKey")
                    End With
                End If

                Return _DBColumnMapping
            End Get
        End Property

        ''' <summary>
        ''' Passed to each DataAccess call, and its first six characters form the first half of
        ''' TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                Return "ArbAuf"
            End Get
        End Property

        ''' <summary>
        ''' An empty filter means every mapped property takes part; otherwise only the listed
        ''' property names are used in the generated SQL and in the parameters, and names that are
        ''' not keys of DBColumnMapping have no effect.
        ''' </summary>
        Private _PropertiesFilter As New ObservableCollection(Of String)

        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        ''' <summary>
        ''' An empty string means the insert statement has not been built yet for the current
        ''' filter.
        ''' </summary>
        Private _SQLInsertString As String = ""

        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim sbSQL As New Text.StringBuilder
                    Dim dicProperties As New Dictionary(Of String, String)

                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse _
                           PropertiesFilter.Contains(kvp.Key) Then
                            dicProperties.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    ' The insert never writes RecordNr, and Insert removes the matching parameter
                    ' for the same reason.
                    dicProperties.Remove("RecordNr")

                    ' Keys and Values of one dictionary enumerate in matching order, so column i
                    ' lines up with @parameter i, for example [DokumentGUID] with @DokumentGUID.
                    Dim liColNames As List(Of String) = dicProperties.Values.ToList
                    Dim liPropertyNames As List(Of String) = dicProperties.Keys.ToList

                    sbSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                    sbSQL.Append(" ([" & String.Join("], [", liColNames) & "])")
                    sbSQL.Append(" values (@" & String.Join(", @", liPropertyNames) & ")")
                    _SQLInsertString = sbSQL.ToString
                End If

                Return _SQLInsertString
            End Get
        End Property

        Private _SQLSelectString As String = ""

        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim sbSQL As New Text.StringBuilder
                    Dim dicProperties As New Dictionary(Of String, String)

                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse _
                           PropertiesFilter.Contains(kvp.Key) Then
                            dicProperties.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    sbSQL.Append("select ")
                    For Each kvp As KeyValuePair(Of String, String) In dicProperties
                        ' Each column is aliased as TableAlias plus the property name, for example
                        ' ArbAufArbeitRecordNr, which is exactly the name
                        ' CreateEntityFromDataReader looks up.
                        sbSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Removes the trailing ", " left by the last column.
                    sbSQL.Remove(sbSQL.Length - 2, 2)
                    sbSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = sbSQL.ToString
                End If

                Return _SQLSelectString
            End Get
        End Property

        Private _SQLUpdateString As String = ""

        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim sbSQL As New Text.StringBuilder
                    Dim dicProperties As New Dictionary(Of String, String)

                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse _
                           PropertiesFilter.Contains(kvp.Key) Then
                            dicProperties.Add(kvp.Key, kvp.Value)
                        End If
                    Next

                    'RecordNr darf nicht im update enthalten sein
                    dicProperties.Remove("RecordNr")

                    ' The statement has no where clause here; Update appends the RecordNr
                    ' condition on each call.
                    sbSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In dicProperties
                        sbSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    ' Removes the trailing ", " after the last assignment.
                    sbSQL.Remove(sbSQL.Length - 2, 2)
                    _SQLUpdateString = sbSQL.ToString
                End If

                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Concatenates the first six characters of each name: Left("ArbAuf", 6) gives "ArbAuf" and
        ''' Left("Arbeitsauftraege", 6) gives "Arbeit", so the alias is "ArbAufArbeit".
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Arbeitsauftraege"
            End Get
        End Property

#End Region ' Properties

#Region "Events"

        ''' <summary>
        ''' Runs on every add, remove or clear of PropertiesFilter; CreateParamsDictFromEntity reads
        ''' the filter on each call, so it needs no reset.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            'Reset string, value will then be re-built next time when property is requested
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

#End Region ' Events

#Region "Constructor"

        Public Sub New(pDA As DataAccess)
            _DA = pDA

            ' Removing before adding makes sure the handler is attached only once.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

#End Region ' Constructor

#Region "Methods"

        Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Arbeitsauftrag
            ' The array exists only to supply the indices 0 to FieldCount - 1, so liFieldNames(i)
            ' is the name of result column i.
            Dim liFieldNames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList
            Dim entArbeitsauftrag As New Arbeitsauftrag
            Dim intIndex As Integer

            With entArbeitsauftrag
                ' A column that is absent, for example because the filter left it out of the
                ' select, leaves that entity property at its default value.
                intIndex = liFieldNames.IndexOf(TableAlias & "RecordNr")
                If intIndex >= 0 Then .RecordNr = DataAccess.CInt(CType(pDataReader, IDataRecord)(intIndex))
                intIndex = liFieldNames.IndexOf(TableAlias & "ArbeitsauftragGUID")
                If intIndex >= 0 Then .ArbeitsauftragGUID = DataAccess.CStr(CType(pDataReader, IDataRecord)(intIndex))
                intIndex = liFieldNames.IndexOf(TableAlias & "DokumentGUID")
                If intIndex >= 0 Then .DokumentGUID = DataAccess.CStr(CType(pDataReader, IDataRecord)(intIndex))
                intIndex = liFieldNames.IndexOf(TableAlias & "ArbAufRubrikGUID")
                If intIndex >= 0 Then .ArbAufRubrikGUID = DataAccess.CStr(CType(pDataReader, IDataRecord)(intIndex))
                intIndex = liFieldNames.IndexOf(TableAlias & "AdresseKey")
                If intIndex >= 0 Then .AdresseKey = DataAccess.CStr(CType(pDataReader, IDataRecord)(intIndex))
                intIndex = liFieldNames.IndexOf(TableAlias & "AuftragKey")
                If intIndex >= 0 Then .AuftragKey = DataAccess.CStr(CType(pDataReader, IDataRecord)(intIndex))
            End With

            Return entArbeitsauftrag
        End Function

        ''' <summary>
        ''' Keys are the property names used as parameter names in the cached statements, and the
        ''' same filter test keeps this parameter set in step with the columns those statements
        ''' contain.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(ByVal pEntity As Arbeitsauftrag) As Dictionary(Of String, Object)
            Dim dicParams As New Dictionary(Of String, Object)

            With dicParams
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbeitsauftragGUID") Then .Add("ArbeitsauftragGUID", pEntity.ArbeitsauftragGUID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DokumentGUID") Then .Add("DokumentGUID", pEntity.DokumentGUID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ArbAufRubrikGUID") Then .Add("ArbAufRubrikGUID", pEntity.ArbAufRubrikGUID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AdresseKey") Then .Add("AdresseKey", pEntity.AdresseKey)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AuftragKey") Then .Add("AuftragKey", pEntity.AuftragKey)
            End With

            Return dicParams

        End Function

        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""

            Try
                ' Uses a fixed statement with the RecordNr parameter, independent of
                ' PropertiesFilter.
                Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)

                dicParams.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

        Public Function GetByArbeitsauftragGUID(pstrArbeitsauftragGUID As String, ByRef prefstrErrMsg As String) As Arbeitsauftrag
            Dim entArbeitsauftrag As Arbeitsauftrag = Nothing
            prefstrErrMsg = ""

            Try
                ' A null or empty GUID also matches rows whose column is null, giving for "" the
                ' clause where (ArbAufArbeit.[ArbeitsauftragGUID] = @ArbeitsauftragGUID or
                ' ArbAufArbeit.[ArbeitsauftragGUID] is null).
                Dim strAddSQL As String = "where (" & TableAlias & ".[ArbeitsauftragGUID] = @ArbeitsauftragGUID" & If(String.IsNullOrEmpty(pstrArbeitsauftragGUID), " or " & TableAlias & ".[ArbeitsauftragGUID] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)

                dicParams.Add("ArbeitsauftragGUID", pstrArbeitsauftragGUID)

                Dim liResult As List(Of Arbeitsauftrag) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                ' Only the first returned row is used; the select has no order by. If GetList
                ' fails it returns an empty list with the message set, so the result stays
                ' Nothing.
                If liResult.Count > 0 Then entArbeitsauftrag = liResult(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return entArbeitsauftrag
        End Function

        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Arbeitsauftrag
            Dim entArbeitsauftrag As Arbeitsauftrag = Nothing
            prefstrErrMsg = ""

            Try
                ' The alias prefix is needed because the cached select names the table as
                ' TableAlias.
                Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)

                dicParams.Add("RecordNr", pintRecordNr)

                Dim liResult As List(Of Arbeitsauftrag) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If liResult.Count > 0 Then entArbeitsauftrag = liResult(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return entArbeitsauftrag
        End Function

        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Arbeitsauftrag)
            Dim liArbeitsauftraege As New List(Of Arbeitsauftrag)
            prefstrErrMsg = ""

            Try
                ' The extra clause follows after a space, so an empty string returns every row.
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only Arbeitsauftrag items from whatever DBSelect returns and drops
                ' Nothing entries.
                Dim liResult As List(Of Arbeitsauftrag) = DA.DBSelect(DBName,
                                                                      strSQL,
                                                                      pdicParams,
                                                                      AddressOf CreateEntityFromDataReader,
                                                                      Nothing).OfType(Of Arbeitsauftrag).ToList

                Return liResult
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

            ' Reached only when an exception was caught, so callers get an empty list together
            ' with the message.
            Return liArbeitsauftraege
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Arbeitsauftrag)
            ' Passes no where clause and Nothing as the parameters, which returns the whole table.
            GetList = GetList("", Nothing, prefstrErrMsg)
        End Function

        Public Function GetListByArbAufGUIDs(plisArbAufGUIDs As List(Of String), ByRef prefstrErrMsg As String) As List(Of Arbeitsauftrag)
            Dim liResult As List(Of Arbeitsauftrag)
            prefstrErrMsg = ""

            Try
                ' An empty list returns at once, because "where " followed by no conditions would
                ' not be valid SQL.
                If plisArbAufGUIDs.Count = 0 Then
                    Return New List(Of Arbeitsauftrag)
                End If
                Dim dicParams As New Dictionary(Of String, Object)
                Dim liConditions As New List(Of String)
                For intIdx As Integer = 0 To plisArbAufGUIDs.Count - 1
                    ' For two GUIDs this builds where ArbeitsauftragGUID=@ArbAufGUID0 or
                    ' ArbeitsauftragGUID=@ArbAufGUID1, one numbered parameter per entry. A Nothing
                    ' list fails inside the Try and returns an empty list with the message set.
                    liConditions.Add("ArbeitsauftragGUID=@ArbAufGUID" & intIdx)
                    dicParams.Add("ArbAufGUID" & intIdx, plisArbAufGUIDs(intIdx))
                Next
                Dim strAddSQL As String = "where " & String.Join(" or ", liConditions)
                Return GetList(strAddSQL, dicParams, prefstrErrMsg)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Arbeitsauftrag)
            End Try
        End Function

        Public Sub Insert(pEntity As Arbeitsauftrag, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""

            Try
                Dim strSQL As String = SQLInsertString
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

                ' Matches SQLInsertString, which leaves out RecordNr; both read the same filter,
                ' so the remaining parameters match the insert's columns.
                dicParams.Remove("RecordNr")
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

        Public Sub Update(pEntity As Arbeitsauftrag, ByRef prefstrErrMsg As String)

            prefstrErrMsg = ""

            Try
                Dim strSQL As String = SQLUpdateString & " where [RecordNr] = @RecordNr"
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                Dim dicUpdateParams As New Dictionary(Of String, Object)

                'RecordNr darf nicht in Params enthalten sein
                dicParams.Remove("RecordNr")

                'Da SQL Statement in 3. Zeile als WHERE Bedingung einen weiteren Parameter (der nicht im Entity enthalten ist)
                'muss ein neues Dictionary dafür angelegt werden:
                dicParams.ToList.ForEach(Sub(kvp) dicUpdateParams.Add(kvp.Key, kvp.Value))
                ' RecordNr comes straight from the entity, so the where condition gets its value
                ' even when PropertiesFilter excludes RecordNr.
                dicUpdateParams.Add("RecordNr", pEntity.RecordNr)

                DA.DBNonQuery(DBName, strSQL, dicUpdateParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

#End Region ' Methods

    End Class

End Namespace
