' Gives typed read, insert, update and delete access to the reminder rows of the Erinnerungen
' table in the Tat database, going through the injected DataAccess for every statement. Insert,
' select and update SQL text is built lazily from the shared column mapping, narrowed by the
' instance's PropertiesFilter, and cached until the filter changes. Each lookup method builds a
' where clause plus a parameter dictionary, runs it through the private GetList, lets the shared
' CreateEntityFromDataReader map each row, and returns the first entity or Nothing. Public methods
' report failures through the ByRef error text instead of throwing.
Namespace Common.VB.Data.Repositories
Public Class ErinnerungRepository
    ''' <summary>
    ''' Set once by the constructor; every statement is executed and every table name resolved
    ''' through this object.
    ''' </summary>
    Private _DA As Classes.DataAccess
    ''' <summary>
    ''' Shared by all instances and filled on first access to DBColumnMapping.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

    Private ReadOnly Property DA As Classes.DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Empty means all mapped columns are used; otherwise only keys listed here go into the
    ''' generated SQL and the parameter dictionary. Matching uses ordinary string equality, so
    ''' entries must be spelled exactly like the mapping keys, e.g. "ProjektNr".
    ''' </summary>
    Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String) = New ObjectModel.ObservableCollection(Of String)

    ''' <summary>
    ''' Keys are the entity property and SQL parameter names, values are the database column names;
    ''' at present each pair is identical, but the builders keep the two sides apart so a column can
    ''' be renamed by changing only the value.
    ''' </summary>
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
        Get
            If IsNothing(_DBColumnMapping) Then
                _DBColumnMapping = New Dictionary(Of String, String) From {
                    {"Datum", "Datum"},
                    {"Mitarbeiter", "Mitarbeiter"},
                    {"ProjektNr", "ProjektNr"},
                    {"Erinnerungsart", "Erinnerungsart"},
                    {"TatNr", "TatNr"},
                    {"RecNrTaetigkeiten", "RecNrTaetigkeiten"},
                    {"Reparatur", "Reparatur"},
                    {"AnruflisteGUID", "AnruflisteGUID"}
                }
            End If

            Return _DBColumnMapping
        End Get
    End Property

    ''' <summary>
    ''' Database name handed to DataAccess with every call; also the first part of TableAlias.
    ''' </summary>
    Public Shared ReadOnly Property DBName As String
        Get
            Return "Tat"
        End Get
    End Property

    Private _SQLInsertString As String = ""
    ''' <summary>
    ''' Built once per filter state and cached; the filter's CollectionChanged handler empties the
    ''' cache so the next read rebuilds it.
    ''' </summary>
    Private ReadOnly Property SQLInsertString As String
        Get
            If String.IsNullOrEmpty(_SQLInsertString) Then
                Dim objSQLStringBuilder As New Text.StringBuilder
                Dim lstColNameDBColMappingFiltered As New Dictionary(Of String, String)
                For Each pair In DBColumnMapping
                    'Spalten-Filter beachten
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(pair.Key) Then
                        lstColNameDBColMappingFiltered.Add(pair.Key, pair.Value)
                    End If
                Next

                ' TatNr is never written by the insert, whether or not the filter includes it;
                ' Insert drops the matching parameter to stay in step.
                lstColNameDBColMappingFiltered.Remove("TatNr")
                Dim lstDBCols = lstColNameDBColMappingFiltered.Values.ToList
                Dim lstColNames = lstColNameDBColMappingFiltered.Keys.ToList
                ' With no filter the result reads like "insert into <table> ([Datum],
                ' [Mitarbeiter], ...) values (@Datum, @Mitarbeiter, ...)", column names taken from
                ' the mapping values and placeholders from the keys in the same order.
                objSQLStringBuilder.Append("insert into " & DA.GetTableName(DBName, TableName))
                objSQLStringBuilder.Append(" ([" & String.Join("], [", lstDBCols) & "])")
                objSQLStringBuilder.Append(" values (@" & String.Join(", @", lstColNames) & ")")

                _SQLInsertString = objSQLStringBuilder.ToString()
            End If

            Return _SQLInsertString
        End Get
    End Property

    Private _SQLSelectString As String = ""
    ''' <summary>
    ''' Cached like SQLInsertString; each selected column is aliased with TableAlias in front of its
    ''' key so CreateEntityFromDataReader can find it by name.
    ''' </summary>
    Private ReadOnly Property SQLSelectString As String
        Get
            If String.IsNullOrEmpty(_SQLSelectString) Then
                Dim objSQLStringBuilder As New Text.StringBuilder
                Dim lstColNameDBColMappingFiltered As New Dictionary(Of String, String)
                For Each pair In DBColumnMapping
                    'Spalten-Filter beachten
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(pair.Key) Then
                        lstColNameDBColMappingFiltered.Add(pair.Key, pair.Value)
                    End If
                Next

                objSQLStringBuilder.Append("select ")
                For Each pair In lstColNameDBColMappingFiltered
                    ' With TableAlias "TatErinne" the Datum entry becomes "TatErinne.[Datum] as
                    ' [TatErinneDatum], ".
                    objSQLStringBuilder.Append(TableAlias & ".[" & pair.Value & "] as [" & TableAlias & pair.Key & "], ")
                Next
                ' Drops the trailing ", " left by the last column before the from clause is
                ' appended.
                objSQLStringBuilder.Remove(objSQLStringBuilder.Length - 2, 2)
                objSQLStringBuilder.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                _SQLSelectString = objSQLStringBuilder.ToString()
            End If

            Return _SQLSelectString
        End Get
    End Property

    Private _SQLUpdateString As String = ""
    ''' <summary>
    ''' Produces only the set part; Update appends the where clause on TatNr.
    ''' </summary>
    Private ReadOnly Property SQLUpdateString As String
        Get
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                Dim objSQLStringBuilder As New Text.StringBuilder()
                'In Update dürfen Primärschlüssel nicht geändert werden...
                Dim lstColNameDBColMappingFiltered As New Dictionary(Of String, String)
                For Each pair In DBColumnMapping
                    'Spalten-Filter beachten
                    If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(pair.Key) Then
                        lstColNameDBColMappingFiltered.Add(pair.Key, pair.Value)
                    End If
                Next

                ' The key column stays out of the set list, so an update can never change which
                ' row TatNr identifies.
                lstColNameDBColMappingFiltered.Remove("TatNr")

                objSQLStringBuilder.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                For Each pair In lstColNameDBColMappingFiltered
                    objSQLStringBuilder.Append("[" & pair.Value & "]=@" & pair.Key & ", ")
                Next

                ' Strips the final ", " after the last assignment.
                objSQLStringBuilder.Remove(objSQLStringBuilder.Length - 2, 2)
                _SQLUpdateString = objSQLStringBuilder.ToString()
            End If

            Return _SQLUpdateString
        End Get
    End Property

    Friend Shared ReadOnly Property TableAlias As String
        Get
            ' Left returns the whole string when it is shorter than six characters, so "Tat" plus
            ' "Erinne" gives "TatErinne".
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    Public Shared ReadOnly Property TableName As String
        Get
            Return "Erinnerungen"
        End Get
    End Property

    ''' <summary>
    ''' Any add, remove or clear on the filter invalidates all three cached statements, as each
    ''' depends on which columns are selected.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub

    Public Sub New(pDA As Classes.DataAccess)
        _DA = pDA

        ' Removing before adding leaves exactly one subscription of the handler.
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

    ''' <summary>
    ''' Shared and driven by column names rather than positions, so a select narrowed by
    ''' PropertiesFilter simply leaves the missing properties at their defaults. Each value passes
    ''' through the matching DataAccess conversion helper.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.Erinnerung
        'Spaltennamen ermitteln...
        'aktuelles DB-Schema/Tabelle beachten...
        Dim lstColumnNames = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero As Integer, index As Integer) pDataReader.GetName(index)).ToList()
        Dim colIndex As Integer

        Dim objEntity As New Entities.Erinnerung
        With objEntity
            ' IndexOf returns -1 when the aliased column was not selected, which is why each
            ' assignment is guarded by colIndex >= 0.
            colIndex = lstColumnNames.IndexOf(TableAlias & "Datum")
            If colIndex >= 0 Then .Datum = Classes.DataAccess.CDate(pDataReader(colIndex))
            colIndex = lstColumnNames.IndexOf(TableAlias & "Mitarbeiter")
            If colIndex >= 0 Then .Mitarbeiter = Classes.DataAccess.CStr(pDataReader(colIndex))
            colIndex = lstColumnNames.IndexOf(TableAlias & "ProjektNr")
            If colIndex >= 0 Then .ProjektNr = Classes.DataAccess.CStr(pDataReader(colIndex))
            colIndex = lstColumnNames.IndexOf(TableAlias & "Erinnerungsart")
            If colIndex >= 0 Then .Erinnerungsart = Classes.DataAccess.CInt(pDataReader(colIndex))
            colIndex = lstColumnNames.IndexOf(TableAlias & "TatNr")
            If colIndex >= 0 Then .TatNr = Classes.DataAccess.CInt(pDataReader(colIndex))
            colIndex = lstColumnNames.IndexOf(TableAlias & "RecNrTaetigkeiten")
            If colIndex >= 0 Then .RecNrTaetigkeiten = Classes.DataAccess.CInt(pDataReader(colIndex))
            colIndex = lstColumnNames.IndexOf(TableAlias & "Reparatur")
            If colIndex >= 0 Then .Reparatur = Classes.DataAccess.CBool(pDataReader(colIndex))
            colIndex = lstColumnNames.IndexOf(TableAlias & "AnruflisteGUID")
            If colIndex >= 0 Then .AnruflisteGUID = Classes.DataAccess.CStr(pDataReader(colIndex))
        End With

        Return objEntity
    End Function

    ''' <summary>
    ''' Applies the same filter rule as the SQL builders so the parameter set matches the
    ''' placeholders; TatNr is included here and then handled separately by Insert and Update.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(pEntity As Entities.Erinnerung) As Dictionary(Of String, Object)
        Dim dicParams As New Dictionary(Of String, Object)
        With dicParams
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Datum") Then .Add("Datum", pEntity.Datum)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mitarbeiter") Then .Add("Mitarbeiter", pEntity.Mitarbeiter)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ProjektNr") Then .Add("ProjektNr", pEntity.ProjektNr)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Erinnerungsart") Then .Add("Erinnerungsart", pEntity.Erinnerungsart)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TatNr") Then .Add("TatNr", pEntity.TatNr)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecNrTaetigkeiten") Then .Add("RecNrTaetigkeiten", pEntity.RecNrTaetigkeiten)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Reparatur") Then .Add("Reparatur", pEntity.Reparatur)
            If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnruflisteGUID") Then .Add("AnruflisteGUID", pEntity.AnruflisteGUID)
        End With

        Return dicParams
    End Function

    ''' <summary>
    ''' Deletes by key alone, independent of PropertiesFilter; on failure the exception text goes to
    ''' prefstrErrMsg and nothing is rethrown.
    ''' </summary>
    Public Sub Delete(pintTatNr As Integer, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [TatNr] = @TatNr"

            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("TatNr", pintTatNr)

            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first matching row or Nothing, including when GetList failed and came back
    ''' empty.
    ''' </summary>
    Public Function GetByAnruflisteGUID(pstrAnruflisteGUID As String, ByRef prefstrErrMsg As String) As Entities.Erinnerung
        Dim objEntity As Entities.Erinnerung = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL = " where (" & TableAlias & ".[AnruflisteGUID] = @AnruflisteGUID"
            ' A null or empty GUID also matches rows whose column is NULL, e.g. "" yields " where
            ' (TatErinne.[AnruflisteGUID] = @AnruflisteGUID or TatErinne.[AnruflisteGUID] is
            ' null)".
            strAddSQL &= If(String.IsNullOrEmpty(pstrAnruflisteGUID), " or " & TableAlias & ".[AnruflisteGUID] is null)", ")")

            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("AnruflisteGUID", pstrAnruflisteGUID)

            Dim lstEntities = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lstEntities.Count > 0 Then
                objEntity = lstEntities.Item(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try

        Return objEntity
    End Function

    ''' <summary>
    ''' Both conditions must hold; the project number and the repair flag each widen to NULL when
    ''' given their empty or False value.
    ''' </summary>
    Public Function GetByProjektNr(pstrProjektNr As String, pbolReparatur As Boolean, ByRef prefstrErrMsg As String) As Entities.Erinnerung
        Dim objEntity As Entities.Erinnerung = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL = "where (" & TableAlias & ".[ProjektNr] = @ProjektNr"
            strAddSQL &= If(String.IsNullOrEmpty(pstrProjektNr), " or " & TableAlias & ".[ProjektNr] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[Reparatur] = @Reparatur"
            ' Passing False matches rows with Reparatur = 0 or NULL; passing True matches only
            ' rows with Reparatur = 1.
            strAddSQL &= If(Not pbolReparatur, " or " & TableAlias & ".[Reparatur] is null)", ")")

            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("ProjektNr", pstrProjektNr)
            dicParams.Add("Reparatur", pbolReparatur)

            ' GetList inserts a space between the select text and this clause, so the missing
            ' leading space here does no harm.
            Dim lstEntities = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lstEntities.Count > 0 Then
                objEntity = lstEntities.Item(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try

        Return objEntity
    End Function

    Public Function GetByRecNrTaetigkeiten(pintRecNrTaetigkeiten As Integer, ByRef prefstrErrMsg As String) As Entities.Erinnerung
        Dim objEntity As Entities.Erinnerung = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL = " where (" & TableAlias & ".[RecNrTaetigkeiten] = @RecNrTaetigkeiten"
            ' Zero is treated as "no activity record" and also matches NULL; any other value must
            ' match exactly.
            strAddSQL &= If(pintRecNrTaetigkeiten = 0, " or " & TableAlias & ".[RecNrTaetigkeiten] is null)", ")")

            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("RecNrTaetigkeiten", pintRecNrTaetigkeiten)

            Dim lstEntities = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lstEntities.Count > 0 Then
                objEntity = lstEntities.Item(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try

        Return objEntity
    End Function

    ''' <summary>
    ''' Strict equality only; no NULL widening is applied to the key.
    ''' </summary>
    Public Function GetByTatNr(pintTatNr As Integer, ByRef prefstrErrMsg As String) As Entities.Erinnerung
        Dim objEntity As Entities.Erinnerung = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL = "where " & TableAlias & ".[TatNr] = @TatNr"

            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("TatNr", pintTatNr)

            Dim lstEntities = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lstEntities.Count > 0 Then
                objEntity = lstEntities.Item(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try

        Return objEntity
    End Function

    Public Function GetByUniqueColumns(pstrProjektNr As String, pintErinnerungsart As Integer, pintRecNrTaetigkeiten As Integer, pbolReparatur As Boolean, pstrAnruflisteGUID As String, ByRef prefstrErrMsg As String) As Entities.Erinnerung
        Dim objEntity As Entities.Erinnerung = Nothing
        prefstrErrMsg = ""
        Try
            Dim strAddSQL = "where (" & TableAlias & ".[ProjektNr] = @ProjektNr"
            strAddSQL &= If(String.IsNullOrEmpty(pstrProjektNr), " or " & TableAlias & ".[ProjektNr] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[Erinnerungsart] = @Erinnerungsart"
            strAddSQL &= If(pintErinnerungsart = 0, " or " & TableAlias & ".[Erinnerungsart] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[RecNrTaetigkeiten] = @RecNrTaetigkeiten"
            strAddSQL &= If(pintRecNrTaetigkeiten = 0, " or " & TableAlias & ".[RecNrTaetigkeiten] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[Reparatur] = @Reparatur"
            strAddSQL &= If(Not pbolReparatur, " or " & TableAlias & ".[Reparatur] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[AnruflisteGUID] = @AnruflisteGUID"
            strAddSQL &= If(String.IsNullOrEmpty(pstrAnruflisteGUID), " or " & TableAlias & ".[AnruflisteGUID] is null)", ")")

            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("ProjektNr", pstrProjektNr)
            dicParams.Add("Erinnerungsart", pintErinnerungsart)
            dicParams.Add("RecNrTaetigkeiten", pintRecNrTaetigkeiten)
            dicParams.Add("Reparatur", pbolReparatur)
            dicParams.Add("AnruflisteGUID", pstrAnruflisteGUID)

            ' The select has no order by, so when several rows qualify the database decides which
            ' one comes first.
            Dim lstEntities = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lstEntities.Count > 0 Then
                objEntity = lstEntities.Item(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try

        Return objEntity
    End Function

    ''' <summary>
    ''' Central query path for every lookup; on an exception it returns the empty list and sets
    ''' prefstrErrMsg, which the calling lookups pass through their own ByRef argument.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.Erinnerung)
        Dim lstEntities As New List(Of Entities.Erinnerung)
        prefstrErrMsg = ""
        Try
            ' pstrAddSQL may be empty, giving the unfiltered select of all rows.
            Dim strSQL As String = Me.SQLSelectString & " " & pstrAddSQL

            ' OfType keeps only Erinnerung instances from the returned objects before they are
            ' copied into the list.
            lstEntities = DA.DBSelect(DBName, strSQL, pdicParams, New Classes.DataAccess.CreateEntityFromDataReaderDelegate(AddressOf CreateEntityFromDataReader), Nothing).OfType(Of Entities.Erinnerung).ToList
        Catch ex As Exception
            prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try

        Return lstEntities
    End Function

    ''' <summary>
    ''' Returns every row with the columns allowed by PropertiesFilter.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.Erinnerung)
        Return GetList("", Nothing, prefstrErrMsg)
    End Function

    ''' <summary>
    ''' Uses the cached insert text built for the current filter, so the filter must not change
    ''' between building parameters and executing.
    ''' </summary>
    Public Sub Insert(pEntity As Entities.Erinnerung, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = Me.SQLInsertString
            Dim dicParams = CreateParamsDictFromEntity(pEntity)
            ' The insert statement has no @TatNr placeholder, so the key parameter is removed even
            ' if the filter included it.
            dicParams.Remove("TatNr")

            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the filtered columns of pEntity onto the row whose TatNr equals pEntity.TatNr.
    ''' </summary>
    Public Sub Update(pEntity As Entities.Erinnerung, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = Me.SQLUpdateString
            ' Appended on every call, since the cached text carries no where clause.
            strSQL &= " where [TatNr] = @TatNr"

            Dim dicParams = CreateParamsDictFromEntity(pEntity)
            dicParams.Remove("TatNr")
            'primärschlüssel hinzufügen....
            Dim dicParamsPrimKey As New Dictionary(Of String, Object)
            ' Copies the column parameters first and adds TatNr last, so the key is present even
            ' when PropertiesFilter omits TatNr.
            dicParams.ToList.ForEach(Sub(kvp) dicParamsPrimKey.Add(kvp.Key, kvp.Value))
            dicParamsPrimKey.Add("TatNr", pEntity.TatNr)

            DA.DBNonQuery(DBName, strSQL, dicParamsPrimKey)
        Catch ex As Exception
            prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

End Class
End Namespace
