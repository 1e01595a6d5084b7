' Maps rows of the Projektdaten table in the Plan database to PlanProjektdaten entities and back.
' Insert, select and update SQL are built on first use from the shared property-to-column mapping,
' limited by PropertiesFilter, and cached per instance until the filter changes. Read methods
' append a where clause to the cached select and pass it to DataAccess.DBSelect with
' CreateEntityFromDataReader as the row factory. Write methods build a parameter dictionary from
' the entity using the same filter test, so parameter names match the placeholders in the cached
' SQL. Each public method first clears its ByRef error message and reports a caught exception
' there instead of throwing, returning Nothing or an empty list for reads.
Namespace Common.VB.Data.Repositories

    Public Class PlanProjektdatenRepository

#Region "Attributes"

        ''' <summary>
        ''' Data access object supplied to the constructor; it resolves the physical table name and
        ''' runs every query of this instance.
        ''' </summary>
        Private _DA As Classes.DataAccess
        ''' <summary>
        ''' Shared across all instances and filled once, on the first read of DBColumnMapping.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        ''' <summary>
        ''' Entity property names (mapping keys) to include in the SQL and parameters; an empty
        ''' collection means all columns. Any change clears the cached SQL through the
        ''' CollectionChanged handler.
        ''' </summary>
        Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
        ''' <summary>
        ''' The three cached SQL strings use an empty value to mean that the next read must rebuild
        ''' the statement from the current filter.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private _SQLSelectString As String = ""
        Private _SQLUpdateString As String = ""

#End Region ' Attributes

#Region "Properties"

        Private ReadOnly Property DA() As Classes.DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("GUID", "GUID")
                        .Add("PrjNr", "PrjNr")
                        .Add("Datum", "Datum")
                        .Add("FM_Index", "FM_Index")
                        .Add("Nummer", "Nummer")
                        .Add("Dauer", "Dauer")
                        .Add("BL", "BL")
                        .Add("TL", "TL")
                        .Add("VM", "VM")
                        .Add("NM", "NM")
                        .Add("Typ", "Typ")
                        .Add("BZPGUID", "BZPGUID")
                        .Add("Bezeichnung", "Bezeichnung")
                        .Add("Reparatur", "Reparatur")
                        .Add("PlanerEdit", "PlanerEdit")
                        .Add("StdPrjIndex", "StdPrjIndex")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        Public Shared ReadOnly Property DBName() As String
            Get
                Return "Plan"
            End Get
        End Property

        Public ReadOnly Property PropertiesFilter() As ObjectModel.ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        Private ReadOnly Property SQLInsertString() As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then

                    Dim stbSQLInsertString As New Text.StringBuilder
                    Dim dicColumnMapping As New Dictionary(Of String, String)
                    For Each kvpColumnMapping In DBColumnMapping
                        ' Filter entries that are not mapping keys are ignored; they add no
                        ' column.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumnMapping.Key) Then dicColumnMapping.Add(kvpColumnMapping.Key, kvpColumnMapping.Value)
                    Next
                    ' Values and keys come from the same dictionary, so the column list and the
                    ' parameter list line up pair by pair.
                    Dim lstValues As List(Of String) = dicColumnMapping.Values.ToList
                    Dim lstKeys As List(Of String) = dicColumnMapping.Keys.ToList
                    stbSQLInsertString.Append("insert into " & DA.GetTableName(DBName, TableName))
                    stbSQLInsertString.Append(" ([" & String.Join("], [", lstValues) & "])")
                    stbSQLInsertString.Append(" values (@" & String.Join(", @", lstKeys) & ")")
                    _SQLInsertString = stbSQLInsertString.ToString

                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Every selected column gets an alias made of TableAlias plus the property name, e.g.
        ''' "PlanProjek.[GUID] as [PlanProjekGUID]"; CreateEntityFromDataReader looks columns up by
        ''' exactly these aliases.
        ''' </summary>
        Private ReadOnly Property SQLSelectString() As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then

                    Dim stbSQLSelectString As New Text.StringBuilder
                    Dim dicColumnMapping As New Dictionary(Of String, String)
                    For Each kvpColumnMapping In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumnMapping.Key) Then dicColumnMapping.Add(kvpColumnMapping.Key, kvpColumnMapping.Value)
                    Next
                    stbSQLSelectString.Append("select ")
                    For Each kvpColumnMapping In dicColumnMapping
                        stbSQLSelectString.Append(TableAlias & ".[" & kvpColumnMapping.Value & "] as [" & TableAlias & kvpColumnMapping.Key & "], ")
                    Next
                    ' Drops the ", " that the loop leaves after the last column.
                    stbSQLSelectString.Remove(stbSQLSelectString.Length - 2, 2)
                    ' The table is aliased as TableAlias, so where clauses added by callers of
                    ' GetList may qualify columns with that alias, as GetByGUID does.
                    stbSQLSelectString.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = stbSQLSelectString.ToString

                End If
                Return _SQLSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString() As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then

                    Dim stbSQLUpdateString As New Text.StringBuilder
                    Dim dicColumnMapping As New Dictionary(Of String, String)
                    For Each kvpColumnMapping In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvpColumnMapping.Key) Then dicColumnMapping.Add(kvpColumnMapping.Key, kvpColumnMapping.Value)
                    Next
                    stbSQLUpdateString.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvpColumnMapping In dicColumnMapping
                        stbSQLUpdateString.Append("[" & kvpColumnMapping.Value & "]=@" & kvpColumnMapping.Key & ", ")
                    Next
                    stbSQLUpdateString.Remove(stbSQLUpdateString.Length - 2, 2)
                    _SQLUpdateString = stbSQLUpdateString.ToString

                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Left takes at most six characters of each part: "Plan" stays "Plan", "Projektdaten"
        ''' becomes "Projek", giving "PlanProjek".
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias() As String
            Get
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName() As String
            Get
                Return "Projektdaten"
            End Get
        End Property

#End Region ' Properties

#Region "Eventhandler"

        ''' <summary>
        ''' Clearing all three caches makes the next access rebuild each statement with the new
        ''' filter, keeping the SQL and CreateParamsDictFromEntity in step.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

#End Region ' Eventhandler

#Region "Constructor"

        Public Sub New(ByVal pDA As Classes.DataAccess)
            _DA = pDA
            ' Removing before adding ensures this handler is attached at most once to the
            ' collection.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

#End Region ' Constructor

#Region "Methods"

#Region "CreateEntityFromDataReader"

        ''' <summary>
        ''' Shared so it can be passed as a delegate to DBSelect, which calls it per row. A property
        ''' whose aliased column is absent from the reader, for example because the filter left it
        ''' out of the select, keeps the entity's default value.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As Entities.PlanProjektdaten

            ' Projects the indices 0 to FieldCount - 1 of a throwaway array onto the reader's
            ' column names, so a name's list position equals its reader ordinal; a reader with no
            ' fields gives an empty list and every lookup then returns -1.
            Dim lstColumnnames As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(intZero As Integer, intColumn As Integer) pDataReader.GetName(intColumn)).ToList
            Dim intIndex As Integer
            Dim objEntity As New Entities.PlanProjektdaten
            With objEntity

                intIndex = lstColumnnames.IndexOf(TableAlias & "GUID")
                If intIndex >= 0 Then .GUID = Classes.DataAccess.CStr(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "PrjNr")
                If intIndex >= 0 Then .PrjNr = Classes.DataAccess.CStr(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "Datum")
                ' If returns the second operand when the conversion yields Nothing, so a null
                ' Datum becomes 1 January 1900; PlanerEdit below has no such fallback.
                If intIndex >= 0 Then .Datum = If(Classes.DataAccess.CDate(pDataReader.Item(intIndex)), New Date(1900, 1, 1))

                intIndex = lstColumnnames.IndexOf(TableAlias & "FM_Index")
                If intIndex >= 0 Then .FM_Index = Classes.DataAccess.CInt(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "Nummer")
                If intIndex >= 0 Then .Nummer = Classes.DataAccess.CStr(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "Dauer")
                If intIndex >= 0 Then .Dauer = Classes.DataAccess.CInt(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "BL")
                If intIndex >= 0 Then .BL = Classes.DataAccess.CBool(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "TL")
                If intIndex >= 0 Then .TL = Classes.DataAccess.CBool(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "VM")
                If intIndex >= 0 Then .VM = Classes.DataAccess.CBool(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "NM")
                If intIndex >= 0 Then .NM = Classes.DataAccess.CBool(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "Typ")
                If intIndex >= 0 Then .Typ = Classes.DataAccess.CStr(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "BZPGUID")
                If intIndex >= 0 Then .BZPGUID = Classes.DataAccess.CStr(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "Bezeichnung")
                If intIndex >= 0 Then .Bezeichnung = Classes.DataAccess.CStr(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "Reparatur")
                If intIndex >= 0 Then .Reparatur = Classes.DataAccess.CBool(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "PlanerEdit")
                If intIndex >= 0 Then .PlanerEdit = Classes.DataAccess.CDate(pDataReader.Item(intIndex))

                intIndex = lstColumnnames.IndexOf(TableAlias & "StdPrjIndex")
                If intIndex >= 0 Then .StdPrjIndex = Classes.DataAccess.CInt(pDataReader.Item(intIndex))

            End With

            Return objEntity

        End Function

#End Region ' CreateEntityFromDataReader

        ''' <summary>
        ''' Uses the same "empty filter or contained" test as the SQL builders, so exactly the
        ''' parameters referenced by SQLInsertString and SQLUpdateString are supplied.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(ByVal pEntity As Entities.PlanProjektdaten) As Dictionary(Of String, Object)

            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("GUID") Then .Add("GUID", pEntity.GUID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then .Add("PrjNr", pEntity.PrjNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datum") Then .Add("Datum", pEntity.Datum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FM_Index") Then .Add("FM_Index", pEntity.FM_Index)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nummer") Then .Add("Nummer", pEntity.Nummer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Dauer") Then .Add("Dauer", pEntity.Dauer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BL") Then .Add("BL", pEntity.BL)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TL") Then .Add("TL", pEntity.TL)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("VM") Then .Add("VM", pEntity.VM)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NM") Then .Add("NM", pEntity.NM)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Typ") Then .Add("Typ", pEntity.Typ)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BZPGUID") Then .Add("BZPGUID", pEntity.BZPGUID)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bezeichnung") Then .Add("Bezeichnung", pEntity.Bezeichnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reparatur") Then .Add("Reparatur", pEntity.Reparatur)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PlanerEdit") Then .Add("PlanerEdit", pEntity.PlanerEdit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("StdPrjIndex") Then .Add("StdPrjIndex", pEntity.StdPrjIndex)
            End With

            Return dicParams

        End Function

        ''' <summary>
        ''' Deletes by GUID; an empty or Nothing GUID also deletes every row whose GUID is null.
        ''' </summary>
        Public Sub Delete(ByVal pstrGUID As String, _
                          ByRef prefstrErrMsg As String)

            prefstrErrMsg = ""
            Try

                ' For a non-empty GUID the clause is "where ([GUID] = @GUID)"; for an empty one it
                ' becomes "where ([GUID] = @GUID or [GUID] is null)".
                Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & _
                                       " where ([GUID] = @GUID" & If(String.IsNullOrEmpty(pstrGUID), " or [GUID] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("GUID", pstrGUID)
                DA.DBNonQuery(DBName, strSQL, dicParams)

            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

        ''' <summary>
        ''' Returns the first matching entity, or Nothing when none matches or an error occurs;
        ''' errors raised inside GetList arrive through prefstrErrMsg rather than as exceptions.
        ''' </summary>
        Public Function GetByGUID(ByVal pstrGUID As String, _
                                  ByRef prefstrErrMsg As String) As Entities.PlanProjektdaten

            GetByGUID = Nothing
            prefstrErrMsg = ""
            Try

                ' Columns are qualified with TableAlias because the cached select aliases the
                ' table; an empty GUID also matches rows with a null GUID.
                Dim strAddSQL As String = "where (" & TableAlias & ".[GUID] = @GUID" & If(String.IsNullOrEmpty(pstrGUID), " or " & TableAlias & ".[GUID] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("GUID", pstrGUID)
                Dim lstEntities As List(Of Entities.PlanProjektdaten) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lstEntities.Count > 0 Then GetByGUID = lstEntities.Item(0)

            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Function

        ''' <summary>
        ''' Shared worker for all reads: appends pstrAddSQL after the cached select and returns an
        ''' empty list, with the message set, on failure.
        ''' </summary>
        Private Function GetList(ByVal pstrAddSQL As String, _
                                 ByVal pdicParams As Dictionary(Of String, Object), _
                                 ByRef prefstrErrMsg As String) As List(Of Entities.PlanProjektdaten)

            GetList = New List(Of Entities.PlanProjektdaten)
            prefstrErrMsg = ""
            Try

                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                ' The DBSelect result is cast to List(Of Object) and filtered with OfType, so any
                ' element that is not a PlanProjektdaten is dropped from the returned list.
                GetList = DirectCast(DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing), List(Of Object)).OfType(Of Entities.PlanProjektdaten).ToList

            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Function

        ''' <summary>
        ''' No where clause and Nothing for the parameters, so every row is returned.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.PlanProjektdaten)
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        Public Function GetListByMinMaxDatum(ByVal pdatMinDatum As Nullable(Of DateTime), _
                                             ByVal pdatMaxDatum As Nullable(Of DateTime), _
                                             ByRef prefstrErrMsg As String) As List(Of Entities.PlanProjektdaten)

            prefstrErrMsg = ""
            Try

                Dim strAddSQL As String = ""
                Dim dicParams As New Dictionary(Of String, Object)
                If pdatMinDatum.HasValue Then
                    strAddSQL &= "where Datum >= @MinDatum"
                    dicParams.Add("MinDatum", pdatMinDatum)
                End If
                If pdatMaxDatum.HasValue Then
                    ' The keyword depends on whether the minimum clause was already added, so the
                    ' result is always one well-formed where clause.
                    strAddSQL &= If(String.IsNullOrEmpty(strAddSQL), "where", " and") & " Datum <= @MaxDatum"
                    dicParams.Add("MaxDatum", pdatMaxDatum)
                End If
                Return GetList(strAddSQL, dicParams, prefstrErrMsg)

            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of Entities.PlanProjektdaten)
            End Try

        End Function

        ''' <summary>
        ''' An empty project number also matches null PrjNr, and Reparatur False also matches null
        ''' Reparatur. The Typ integer is sent as a string and both date bounds are inclusive.
        ''' Unlike the other methods, the exception message here is built with True as the second
        ''' argument to GetErrMsg.
        ''' </summary>
        Public Function GetListByPrjNrTypZeitraum(ByVal pstrPrjNr As String, _
                                                  ByVal pbolReparatur As Boolean, _
                                                  ByVal pintTyp As Integer, _
                                                  ByVal pdatDatumVon As Date, _
                                                  ByVal pdatDatumBis As Date, _
                                                  ByRef pstrErrMsg As String) As List(Of Entities.PlanProjektdaten)

            pstrErrMsg = ""
            Try

                Dim strAddSQL As String = "where ([PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or [PrjNr] is null)", ")") & _
                                          " and ([Reparatur] = @Reparatur" & If(Not pbolReparatur, " or [Reparatur] is null)", ")") & _
                                          " and [Typ] = @Typ and [Datum] >= @DatumVon and [Datum] <= @DatumBis"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("PrjNr", pstrPrjNr)
                dicParams.Add("Reparatur", pbolReparatur)
                dicParams.Add("Typ", pintTyp.ToString)
                dicParams.Add("DatumVon", pdatDatumVon)
                dicParams.Add("DatumBis", pdatDatumBis)
                Return GetList(strAddSQL, dicParams, pstrErrMsg)

            Catch ex As Exception
                pstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, True)
                Return New List(Of Entities.PlanProjektdaten)
            End Try

        End Function

        ''' <summary>
        ''' Inserts only the columns admitted by PropertiesFilter; the others are left out of the
        ''' statement.
        ''' </summary>
        Public Sub Insert(ByVal pEntity As Entities.PlanProjektdaten, _
                          ByRef prefstrErrMsg As String)

            prefstrErrMsg = ""
            Try

                Dim strSQL As String = SQLInsertString
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                DA.DBNonQuery(DBName, strSQL, dicParams)

            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

        Public Sub Update(ByVal pEntity As Entities.PlanProjektdaten, _
                          ByRef prefstrErrMsg As String)

            prefstrErrMsg = ""
            Try

                ' Appended per call because the condition depends on this entity; an empty GUID
                ' also updates rows whose GUID is null.
                Dim strSQL As String = SQLUpdateString & " where ([GUID] = @GUID" & If(String.IsNullOrEmpty(pEntity.GUID), " or [GUID] is null)", ")")
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' The where clause always needs @GUID, so it is added even when the filter
                ' excludes GUID from the set list.
                If Not dicParams.ContainsKey("GUID") Then dicParams.Add("GUID", pEntity.GUID)
                DA.DBNonQuery(DBName, strSQL, dicParams)

            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
            End Try

        End Sub

#End Region ' Methods

    End Class

End Namespace
