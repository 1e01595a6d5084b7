' Maps rows of the table "Firma" in a per-user database to VelvelorBenutzerFirma entities and
' back, for one user number fixed at construction. DBColumnMapping pairs entity property names
' with column names, and PropertiesFilter narrows which of those pairs take part. The insert,
' select and update SQL texts are built lazily from both and cached until the filter changes.
' GetList and GetByFirmenNr run the cached select through DataAccess.DBSelect and turn each row
' into an entity with CreateEntityFromDataReader. Insert, Update and Delete send parameter
' dictionaries to DBNonQuery, and every public method reports failures through its ByRef message
' instead of throwing.
Namespace Common.VB.Data.Repositories

    Public Class VelvelorBenutzerFirmaRepository

#Region "Fields"

        Private _BenutzerNr As Integer
        ''' <summary>
        ''' Supplied by the caller at construction and used for every table-name lookup and database
        ''' call.
        ''' </summary>
        Private _DA As Classes.DataAccess

#End Region ' Fields

#Region "Properties"

        Private ReadOnly Property BenutzerNr As Integer
            Get
                Return _BenutzerNr
            End Get
        End Property

#Region "DBColumnMapping"
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        ''' <summary>
        ''' Keys are entity property names, which also serve as SQL parameter names and column-alias
        ''' suffixes; values are the database column names. Here each key equals its value. The
        ''' dictionary is built on first access and shared by all instances.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("RecordNr", "RecordNr")                              'mit Classes.DataAccess.CInt lesen
                        .Add("Firmenname", "Firmenname")                            'mit Classes.DataAccess.CStr lesen
                        .Add("Brief", "Brief")                                   'mit Classes.DataAccess.CStr lesen
                        .Add("AngelegtWer", "AngelegtWer")                           'mit Classes.DataAccess.CStr lesen
                        .Add("AngelegtWann", "AngelegtWann")                          'mit Classes.DataAccess.CStr lesen
                        .Add("GeändertWer", "GeändertWer")                           'mit Classes.DataAccess.CStr lesen
                        .Add("GeändertWann", "GeändertWann")                          'mit Classes.DataAccess.CStr lesen
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property
#End Region

        Private ReadOnly Property DA As Classes.DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' The database name is "cd" followed by the user number, so user 12 gives "cd12". It is
        ''' fixed for the life of the instance, which is why the cached SQL never has to be rebuilt
        ''' for it.
        ''' </summary>
        Public ReadOnly Property DBName As String
            Get
                Return "cd" & BenutzerNr.ToString
            End Get
        End Property

        ''' <summary>
        ''' An empty filter means every mapped column is used. Otherwise only mapping keys listed
        ''' here are used, and entries that match no key are ignored. The same rule is applied in
        ''' the three SQL builders and in CreateParamsDictFromEntity.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As System.Collections.ObjectModel.ObservableCollection(Of String)

        Private ReadOnly Property SQLInsertString As String
            Get
                ' The cache is empty at start and after every filter change, so the text is
                ' rebuilt only then.
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim newSBString As New System.Text.StringBuilder

                    'Auflistung der gewünschten Spalten ermitteln                    
                    Dim dicDBColumns As New Dictionary(Of String, String)
                    For Each item As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(item.Key) Then
                            dicDBColumns.Add(item.Key, item.Value)
                        End If
                    Next

                    ' For a dictionary that has never had items removed, Keys and Values enumerate
                    ' in the same order, so each column in the list lines up with its parameter.
                    Dim lstDBColumnNames As List(Of String) = dicDBColumns.Values.ToList
                    Dim lstPropertyNames As List(Of String) = dicDBColumns.Keys.ToList

                    ' With no filter this yields "insert into <table> ([RecordNr], [Firmenname],
                    ' ...) values (@RecordNr, @Firmenname, ...)". The values come from the
                    ' dictionary built by CreateParamsDictFromEntity.
                    newSBString.Append("insert into " & DA.GetTableName(DBName, TableName))
                    newSBString.Append(" (" & "[" & String.Join("], [", lstDBColumnNames) & "])")
                    newSBString.Append(" values (" & "@" & String.Join(", @", lstPropertyNames) & ")")

                    _SQLInsertString = newSBString.ToString
                End If
                Return _SQLInsertString
            End Get

        End Property
        Private _SQLInsertString As String = ""

        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim newSBString As New System.Text.StringBuilder

                    'Auflistung der gewünschten Spalten ermitteln
                    Dim dicDBColumns As New Dictionary(Of String, String)
                    For Each item As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(item.Key) Then
                            dicDBColumns.Add(item.Key, item.Value)
                        End If
                    Next

                    newSBString.Append("select ")
                    For Each item As KeyValuePair(Of String, String) In dicDBColumns
                        ' Each column gets the alias TableAlias plus the property name, for
                        ' example "cd12FirmaRecordNr". CreateEntityFromDataReader looks columns up
                        ' by exactly these aliases.
                        newSBString.Append(TableAlias & ".[" & item.Value & "] as [" & TableAlias & item.Key & "], ")
                    Next
                    ' Drops the trailing ", " left by the last column.
                    newSBString.Remove(newSBString.Length - 2, 2)
                    ' The table is aliased with TableAlias, so extra WHERE text appended by
                    ' GetList has to qualify columns with that alias, as GetByFirmenNr does.
                    newSBString.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    _SQLSelectString = newSBString.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property
        Private _SQLSelectString As String = ""

        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim newSBString As New System.Text.StringBuilder

                    'Auflistung der gewünschten Spalten ermitteln
                    Dim dicDBColumns As New Dictionary(Of String, String)
                    For Each item As KeyValuePair(Of String, String) In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(item.Key) Then
                            dicDBColumns.Add(item.Key, item.Value)
                        End If
                    Next

                    ' Only the SET part is cached. Update appends its own WHERE clause on every
                    ' call, so the cached text never carries a record number.
                    newSBString.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each item As KeyValuePair(Of String, String) In dicDBColumns
                        newSBString.Append("[" & item.Value & "]=@" & item.Key & ", ")
                    Next
                    newSBString.Remove(newSBString.Length - 2, 2)

                    _SQLUpdateString = newSBString.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property
        Private _SQLUpdateString As String = ""

        Friend ReadOnly Property TableAlias As String
            Get
                ' Each part is cut to at most six characters. User 12 gives "cd12" & "Firma" =
                ' "cd12Firma", while user 1234567 gives "cd1234" & "Firma".
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Firma"
            End Get
        End Property

#End Region 'Properties

#Region "Event-Handling"

        ''' <summary>
        ''' The cached SQL depends on the filter, so any add, remove or clear empties all three
        ''' caches. The next access rebuilds them to match the parameters that
        ''' CreateParamsDictFromEntity will produce.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

#End Region 'Event-Handling

#Region "Constructor"

        Public Sub New(pDA As Classes.DataAccess, pintBenutzerNr As Integer)
            _DA = pDA
            _BenutzerNr = pintBenutzerNr

            _PropertiesFilter = New System.Collections.ObjectModel.ObservableCollection(Of String)
            ' Removing before adding keeps the handler attached to the new collection exactly
            ' once.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

#End Region ' Constructor

#Region "Methods"

#Region "Private"

#Region "Mapping DB <-> Entity"

        ''' <summary>
        ''' Used as the row callback for DBSelect. It collects the reader's column names and sets
        ''' only the properties whose aliased column is present, so columns left out by the filter
        ''' keep the entity's default values.
        ''' </summary>
        Friend Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.VelvelorBenutzerFirma
            Dim lstDBColumns As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList
            Dim idxCol As Integer      'ermittelte Position (Index) der zu lesenden Felder in der Feldliste des DataReaders

            Dim entRet As New Entities.VelvelorBenutzerFirma
            With entRet
                ' The user number is not read from the database; it is copied from the repository
                ' so the entity records which per-user database it came from.
                .BenutzerNr = BenutzerNr

                'Properties mit eigener Id (die immer gelesen wird und als Objekt-Identität dient) werden dann ausgelesen, wenn diese laut Filterliste per SQL gelesen wurden                
                idxCol = lstDBColumns.IndexOf(TableAlias & "RecordNr")
                If idxCol >= 0 Then
                    .RecordNr = Classes.DataAccess.CInt(pDataReader(idxCol))
                End If

                idxCol = lstDBColumns.IndexOf(TableAlias & "Firmenname")
                If idxCol >= 0 Then
                    .Firmenname = Classes.DataAccess.CStr(pDataReader(idxCol))
                End If

                idxCol = lstDBColumns.IndexOf(TableAlias & "Brief")
                If idxCol >= 0 Then
                    .Brief = Classes.DataAccess.CStr(pDataReader(idxCol))
                End If

                idxCol = lstDBColumns.IndexOf(TableAlias & "AngelegtWer")
                If idxCol >= 0 Then
                    .AngelegtWer = Classes.DataAccess.CStr(pDataReader(idxCol))
                End If

                idxCol = lstDBColumns.IndexOf(TableAlias & "AngelegtWann")
                If idxCol >= 0 Then
                    ' The timestamp columns are read as strings through DataAccess.CStr, in line
                    ' with the notes in DBColumnMapping.
                    .AngelegtWann = Classes.DataAccess.CStr(pDataReader(idxCol))
                End If

                idxCol = lstDBColumns.IndexOf(TableAlias & "GeändertWer")
                If idxCol >= 0 Then
                    .GeändertWer = Classes.DataAccess.CStr(pDataReader(idxCol))
                End If

                idxCol = lstDBColumns.IndexOf(TableAlias & "GeändertWann")
                If idxCol >= 0 Then
                    .GeändertWann = Classes.DataAccess.CStr(pDataReader(idxCol))
                End If
            End With
            Return entRet
        End Function

        Private Function CreateParamsDictFromEntity(pEntity As Entities.VelvelorBenutzerFirma) As Dictionary(Of String, Object)
            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then
                    .Add("RecordNr", pEntity.RecordNr)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Firmenname") Then
                    .Add("Firmenname", pEntity.Firmenname)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Brief") Then
                    .Add("Brief", pEntity.Brief)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWer") Then
                    .Add("AngelegtWer", pEntity.AngelegtWer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtWann") Then
                    .Add("AngelegtWann", pEntity.AngelegtWann)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWer") Then
                    .Add("GeändertWer", pEntity.GeändertWer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GeändertWann") Then
                    .Add("GeändertWann", pEntity.GeändertWann)
                End If
            End With
            Return dicParams
        End Function

#End Region

#End Region 'Private

#Region "Public"

        ''' <summary>
        ''' An error leaves a non-empty message in prefstrErrMsg, and success leaves it empty.
        ''' Nothing is returned to say how many rows were affected.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer,
                                  ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim dbSQLString As String = "delete from " & DA.GetTableName(DBName, TableName) &
                                                " where ([RecordNr] = @RecordNr" & If(pintRecordNr = 0, " or [RecordNr] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)

                DA.DBNonQuery(DBName, dbSQLString, dicParams)

            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' The record number is matched against RecordNr, and the first row returned is used. If
        ''' nothing matches, the result is Nothing and the message stays empty. A failure inside
        ''' GetList also yields Nothing, with its message passed back through the same ByRef
        ''' argument.
        ''' </summary>
        Public Function GetByFirmenNr(pintFirmenNr As Integer,
                                     ByRef prefstrErrMsg As String) As Entities.VelvelorBenutzerFirma
            Dim entRet As Entities.VelvelorBenutzerFirma = Nothing
            prefstrErrMsg = ""
            Try
                ' The clause is qualified with TableAlias because it is appended to the aliased
                ' select. 0 also matches NULL, as in Delete.
                Dim dbSQLString As String = "where (" & TableAlias & ".[RecordNr] = @RecordNr" & If(pintFirmenNr = 0, " or " & TableAlias & ".[RecordNr] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintFirmenNr)

                Dim lstEntitys As List(Of Entities.VelvelorBenutzerFirma) = GetList(dbSQLString, dicParams, prefstrErrMsg)
                If lstEntitys.Count > 0 Then entRet = lstEntitys.Item(0)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return entRet
        End Function

        ''' <summary>
        ''' pstrAddSQL is appended after a space to the cached select and can carry a WHERE clause
        ''' that uses the parameters in pdicParams. On an exception the empty list is returned
        ''' together with the error text.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String,
                              pdicParams As Dictionary(Of String, Object),
                              ByRef prefstrErrMsg As String) As List(Of Entities.VelvelorBenutzerFirma)
            Dim lstRet As New List(Of Entities.VelvelorBenutzerFirma)
            prefstrErrMsg = ""
            Try
                Dim dbSQLString As String = Me.SQLSelectString & " " & pstrAddSQL

                ' OfType keeps only the entity objects produced by CreateEntityFromDataReader and
                ' turns them into a typed list.
                Dim lstEntitys As List(Of Entities.VelvelorBenutzerFirma) = DA.DBSelect(DBName, dbSQLString, pdicParams, AddressOf CreateEntityFromDataReader).
                                                                                            OfType(Of Entities.VelvelorBenutzerFirma).
                                                                                            ToList

                lstRet = lstEntitys
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return lstRet
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.VelvelorBenutzerFirma)
            ' Passes no extra SQL and no parameters, so every row of the user's table is returned
            ' with the columns allowed by the current filter.
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        Public Sub Insert(pEntity As Entities.VelvelorBenutzerFirma,
                                  ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' With a filter set, only the filtered columns are inserted and the rest take the
                ' database's defaults. RecordNr is written only when it passes the filter.
                Dim dbSQLString As String = Me.SQLInsertString

                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

                DA.DBNonQuery(DBName, dbSQLString, dicParams)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Sub Update(pEntity As Entities.VelvelorBenutzerFirma,
                          ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim dbSQLString As String = Me.SQLUpdateString
                ' The WHERE clause is rebuilt on each call from the entity's RecordNr, and 0 also
                ' matches NULL rows. Update writes no concurrency check, so the last writer wins.
                dbSQLString &= " where ([RecordNr] = @RecordNr" & If(pEntity.RecordNr = 0, " or [RecordNr] is null)", ")")

                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' The WHERE clause always needs @RecordNr. If the filter leaves RecordNr out of
                ' the SET list, the parameter is added here. If the filter includes it, the SET
                ' part writes back the same value that the WHERE clause matches.
                If Not dicParams.ContainsKey("RecordNr") Then dicParams.Add("RecordNr", pEntity.RecordNr)

                DA.DBNonQuery(DBName, dbSQLString, dicParams)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

#End Region 'Public

#End Region 'Methods

    End Class

End Namespace
