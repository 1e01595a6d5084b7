' Maps ArbAufTermin entities to rows of the table that DataAccess.GetTableName resolves from
' DBName and TableName, and builds its select, insert and update SQL from one shared
' property-to-column map. PropertiesFilter narrows which mapped properties take part, and any
' change to it clears the cached SQL so the next access rebuilds it. Reads go through the private
' GetList, which appends a WHERE fragment to the cached select and lets DA.DBSelect turn rows into
' entities through CreateEntityFromDataReader. Writes take their parameters from
' CreateParamsDictFromEntity. Public methods catch exceptions and report them through a ByRef
' message, which is first set to an empty string.
Imports System.Collections.ObjectModel
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories
    Public Class ArbAufTerminRepository

        ''' <summary>
        ''' Set once in the constructor; all table-name resolution and SQL execution go through it.
        ''' </summary>
        Private ReadOnly _DA As DataAccess

        Private ReadOnly Property DA() As DataAccess
            Get

                Return _DA

            End Get
        End Property

        ''' <summary>
        ''' Built on the first read of DBColumnMapping and shared by every instance. The key is the
        ''' entity property name, which also serves as the SQL parameter name and the alias suffix;
        ''' the value is the database column.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        Public Shared ReadOnly Property DBColumnMapping() As System.Collections.Generic.Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New System.Collections.Generic.Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("RecordNr", "RecordNr")
                        .Add("ArbAufTerminGUID", "ArbAufTerminGUID")
                        .Add("ArbeitsauftragGUID", "ArbeitsauftragGUID")
                        .Add("DatumZeit", "DatumZeit")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        Public Shared ReadOnly Property DBName() As String
            Get
                Return "ArbAuf"
            End Get
        End Property
        ''' <summary>
        ''' When empty, every mapped property is used. Otherwise only mapped keys that are listed
        ''' here are used, and listed names missing from the map are ignored.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter() As System.Collections.ObjectModel.ObservableCollection(Of String) =
    New System.Collections.ObjectModel.ObservableCollection(Of String)

        ''' <summary>
        ''' An empty string marks the cache as stale, so the getter rebuilds it. The same convention
        ''' holds for the select and update caches.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString() As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim StrTmp As New System.Text.StringBuilder

                    Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
                    For Each kvp As System.Collections.Generic.KeyValuePair(Of String, String) In DBColumnMapping
                        If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key)) Then
                            dic.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' RecordNr is never written on insert, and Insert removes it from its
                    ' parameters so the two lists match.
                    dic.Remove("RecordNr")
                    ' Values and Keys come from the same dictionary, so column i lines up with
                    ' parameter i. With an empty filter this yields insert into <table>
                    ' ([ArbAufTerminGUID], [ArbeitsauftragGUID], [DatumZeit]) values
                    ' (@ArbAufTerminGUID, @ArbeitsauftragGUID, @DatumZeit).
                    Dim columnnames As System.Collections.Generic.List(Of String) = dic.Values.ToList
                    Dim parameternames As System.Collections.Generic.List(Of String) = dic.Keys.ToList
                    StrTmp.Append("insert into " & DA.GetTableName(DBName, TableName))
                    StrTmp.Append(" ([" & String.Join("], [", columnnames) & "])")
                    StrTmp.Append(" values (@" & String.Join(", @", parameternames) & ")")
                    _SQLInsertString = StrTmp.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        Private _SQLSelectString As String = ""
        Private ReadOnly Property SQLSelectString() As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim StrTmp As New System.Text.StringBuilder

                    Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
                    For Each kvp As System.Collections.Generic.KeyValuePair(Of String, String) In DBColumnMapping
                        If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key)) Then
                            dic.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    StrTmp.Append("select ")
                    For Each kvp As KeyValuePair(Of String, String) In dic
                        ' Each column is aliased as TableAlias plus the property name, and
                        ' CreateEntityFromDataReader looks up exactly those names. For example,
                        ' DatumZeit becomes ArbAufTermin.[DatumZeit] as [ArbAufTerminDatumZeit].
                        StrTmp.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Strips the trailing ", " left by the last column.
                    StrTmp.Remove(StrTmp.Length - 2, 2)
                    StrTmp.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = StrTmp.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property


        Private _SQLUpdateString As String = ""
        Private ReadOnly Property SQLUpdateString() As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim StrTmp As New System.Text.StringBuilder

                    Dim dic As New System.Collections.Generic.Dictionary(Of String, String)
                    For Each kvp As System.Collections.Generic.KeyValuePair(Of String, String) In DBColumnMapping
                        If (Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key)) Then
                            dic.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    ' RecordNr is kept out of the SET list because Update uses it only in the
                    ' WHERE clause it appends.
                    dic.Remove("RecordNr")
                    StrTmp.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In dic
                        StrTmp.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    ' The string ends after the SET list; Update appends the row condition on
                    ' every call.
                    StrTmp.Remove(StrTmp.Length - 2, 2)
                    _SQLUpdateString = StrTmp.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Takes the first six characters of each name: Left("ArbAuf",6) &amp; Left("Termine",6)
        ''' gives "ArbAufTermin". The select aliases and the reader lookups both depend on this
        ''' value.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias() As String
            Get

                Return Left(DBName, 6) & Left(TableName, 6)

            End Get
        End Property

        Public Shared ReadOnly Property TableName() As String
            Get

                Return "Termine"

            End Get
        End Property

        ''' <summary>
        ''' Clearing the caches of this instance makes the next SQL access rebuild them with the
        ''' current filter.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)

            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty

        End Sub

        Public Sub New(pDA As DataAccess)

            _DA = pDA
            ' Removing the handler before adding it keeps at most one subscription of this
            ' handler.
            RemoveHandler Me.PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler Me.PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged

        End Sub

        Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As System.Data.IDataReader) As ArbAufTermin
            ' Projects an array with FieldCount elements onto the column names by index, so the
            ' position in the list equals the reader ordinal. A reader with no fields gives an
            ' empty list.
            Dim lstFieldnames As List(Of String) = New Integer(pDataReader.FieldCount - 1) {}.Select(Function(zero, index) pDataReader.GetName(index)).ToList
            Dim objEntity As New ArbAufTermin
            Dim intIndex As Integer
            With objEntity
                ' A column that is absent, for example because the filter excluded it, leaves the
                ' property at the value a new ArbAufTermin has.
                intIndex = lstFieldnames.IndexOf(TableAlias & "RecordNr")
                If intIndex >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(intIndex))
                intIndex = lstFieldnames.IndexOf(TableAlias & "ArbAufTerminGUID")
                If intIndex >= 0 Then .ArbAufTerminGUID = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lstFieldnames.IndexOf(TableAlias & "ArbeitsauftragGUID")
                If intIndex >= 0 Then .ArbeitsauftragGUID = DataAccess.CStr(pDataReader(intIndex))
                intIndex = lstFieldnames.IndexOf(TableAlias & "DatumZeit")
                ' When DataAccess.CDate yields Nothing, the fixed literal in the code is used
                ' instead.
                If intIndex >= 0 Then .DatumZeit = If(DataAccess.CDate(pDataReader(intIndex)), #1/1/1900#)
            End With
            Return objEntity
        End Function

        ''' <summary>
        ''' Includes only the properties the filter admits. The keys equal the @ parameter names
        ''' used in the generated insert and update strings.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As ArbAufTermin) As System.Collections.Generic.Dictionary(Of String, Object)
            Dim dicParams As New System.Collections.Generic.Dictionary(Of String, Object)
            With dicParams
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ArbAufTerminGUID") Then .Add("ArbAufTerminGUID", pEntity.ArbAufTerminGUID)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ArbeitsauftragGUID") Then .Add("ArbeitsauftragGUID", pEntity.ArbeitsauftragGUID)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("DatumZeit") Then .Add("DatumZeit", pEntity.DatumZeit)
            End With
            Return dicParams
        End Function

        ''' <summary>
        ''' Ignores PropertiesFilter and deletes by RecordNr alone. The unaliased table is used
        ''' because no select is involved.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                Dim dicParams As New System.Collections.Generic.Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Function GetByArbAufTerminGUID(pstrArbAufTerminGUID As String, ByRef prefstrErrMsg As String) As ArbAufTermin
            Dim objEntity As ArbAufTermin = Nothing
            prefstrErrMsg = ""
            Try
                ' An empty or Nothing GUID also matches rows whose GUID is NULL, giving where
                ' (ArbAufTermin.[ArbAufTerminGUID] = @ArbAufTerminGUID or
                ' ArbAufTermin.[ArbAufTerminGUID] is null).
                Dim strAddSQL As String = "where (" & TableAlias & ".[ArbAufTerminGUID] = @ArbAufTerminGUID" & If(String.IsNullOrEmpty(pstrArbAufTerminGUID), " or " & TableAlias & ".[ArbAufTerminGUID] is null)", ")")
                Dim dicParams As New System.Collections.Generic.Dictionary(Of String, Object)
                dicParams.Add("ArbAufTerminGUID", pstrArbAufTerminGUID)
                ' GetList catches its own errors and fills prefstrErrMsg. A failure therefore
                ' arrives as an empty list, and the method returns Nothing with the message set.
                Dim lstEntities As List(Of ArbAufTermin) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                ' No ORDER BY is added, so when several rows match, the row taken as the first one
                ' is not fixed by this query.
                If lstEntities.Count > 0 Then objEntity = lstEntities(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return objEntity
        End Function

        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As ArbAufTermin
            Dim objEntity As ArbAufTermin = Nothing
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParams As New System.Collections.Generic.Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                Dim lstEntities As List(Of ArbAufTermin) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lstEntities.Count > 0 Then objEntity = lstEntities(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return objEntity
        End Function

        Private Function GetList(pstrAddSQL As String, pdicParams As System.Collections.Generic.Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of ArbAufTermin)
            Dim objList As New List(Of ArbAufTermin)
            prefstrErrMsg = ""
            Try
                ' The fragment follows a single space. An empty fragment gives the unfiltered
                ' select.
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only the ArbAufTermin items from whatever DBSelect returns.
                Dim lstEntities As List(Of ArbAufTermin) = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of ArbAufTermin)().ToList()
                objList = lstEntities
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return objList
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of ArbAufTermin)
            ' Passes no parameters and an empty WHERE fragment, so every row is read within the
            ' current filter.
            Return GetList(String.Empty, Nothing, prefstrErrMsg)
        End Function

        Public Function GetListByZeitraum(ByVal pdatDatumVon As Date?, ByVal pdatDatumBis As Date?, ByRef prefstrErrMsg As String) As List(Of ArbAufTermin)
            prefstrErrMsg = ""
            Try
                ' "where 1=1" lets each optional condition start with " and", so any combination
                ' of bounds stays valid SQL.
                Dim strAddSQL As String = "where 1=1"
                Dim dicParams As New System.Collections.Generic.Dictionary(Of String, Object)

                If pdatDatumVon.HasValue Then
                    dicParams.Add("DatumVon", pdatDatumVon.Value.Date)
                    ' The column is named without the table alias.
                    strAddSQL &= " and DatumZeit >= @DatumVon"
                End If
                If pdatDatumBis.HasValue Then
                    ' The end bound is inclusive by whole days. With Von at day 3 14:00 and Bis at
                    ' day 5 09:30, the query keeps DatumZeit >= day 3 00:00 and < day 6 00:00. The
                    ' time parts are discarded by .Date.
                    dicParams.Add("DatumBis", pdatDatumBis.Value.Date.AddDays(1))
                    strAddSQL &= " and DatumZeit < @DatumBis"
                End If
                ' Passing no bound at all reads every row, the same as GetList.
                Return GetList(strAddSQL, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of ArbAufTermin)
            End Try
        End Function

        Public Sub Insert(pEntity As ArbAufTermin, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLInsertString
                Dim dicParams As System.Collections.Generic.Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is removed so that the parameters match the insert string, which omits
                ' it.
                dicParams.Remove("RecordNr")
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Sub Update(pEntity As ArbAufTermin, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLUpdateString
                strSQL &= " where [RecordNr] = @RecordNr"

                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is removed here and added again below from the entity without checking
                ' the filter. This keeps the WHERE parameter present even when PropertiesFilter
                ' excludes RecordNr.
                dicParams.Remove("RecordNr")
                Dim dicParamsNew As New Dictionary(Of String, Object)
                ' Copying into a new dictionary before adding RecordNr leaves the method's source
                ' dictionary unchanged and places RecordNr last.
                dicParams.ToList.ForEach(Sub(kvp) dicParamsNew.Add(kvp.Key, kvp.Value))
                dicParamsNew.Add("RecordNr", pEntity.RecordNr)

                DA.DBNonQuery(DBName, strSQL, dicParamsNew)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

    End Class
End Namespace
