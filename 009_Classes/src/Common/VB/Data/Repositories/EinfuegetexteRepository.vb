' Reads and writes rows of the Einfügetexte table in the SArtik database through a DataAccess
' instance and maps them to Einfuegetexte entities. The insert, select and update SQL is built on
' first use from the shared column mapping, narrowed by PropertiesFilter, and cached until the
' filter changes. Select columns are aliased as the table alias followed by the property name, and
' CreateEntityFromDataReader finds values by those aliases. Each public operation catches
' exceptions and reports them through a ByRef error message, which is reset to empty at the start,
' instead of throwing.
Imports System.Data
Imports System.Text
Imports System.Collections.ObjectModel
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Namespace Common.VB.Data.Repositories
    Public Class EinfuegetexteRepository
        ''' <summary>
        ''' Set only by the constructor. It resolves the physical table name and runs every
        ''' statement this repository issues.
        ''' </summary>
        Private _DA As DataAccess

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property
        ''' <summary>
        ''' Keys are entity property names, used as SQL parameter names and alias suffixes. Values
        ''' are database column names. The dictionary is built on first read and shared by all
        ''' instances.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("TextNr", "TextNr")
                        .Add("Text", "Text")
                        .Add("DatanormSatzArt", "DatanormSatzArt")
                        .Add("ActionInDB", "ActionInDB")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property
        Public Shared ReadOnly Property DBName As String
            Get
                Return "SArtik"
            End Get
        End Property
        ''' <summary>
        ''' An empty filter means every mapped property takes part. Otherwise only the listed
        ''' property names go into the SQL strings and parameter dictionaries.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObservableCollection(Of String)
        Public Sub New(pDA As DataAccess)
            _DA = pDA
            ' Removing the handler before adding it keeps it from being attached twice.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub
        ''' <summary>
        ''' The cached strings embed the filter that was active when they were built, so clearing
        ''' them makes the next getter rebuild for the current filter.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub
        ''' <summary>
        ''' An empty value means the statement has not been built yet. Setting it back to empty
        ''' forces a rebuild.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim sqlSB = New StringBuilder
                    Dim listPropertiesValid As New Dictionary(Of String, String)
                    For Each keyValuePair In DBColumnMapping
                        ' The filter test repeats in the other SQL getters and in
                        ' CreateParamsDictFromEntity, so columns, placeholders and parameters stay
                        ' in step.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(keyValuePair.Key) Then
                            listPropertiesValid.Add(keyValuePair.Key, keyValuePair.Value)
                        End If
                    Next
                    Dim listDBColumnNames = listPropertiesValid.Values.ToList()
                    Dim listPropertyNames = listPropertiesValid.Keys.ToList()
                    ' With an empty filter this yields "insert into <table> ([TextNr], [Text],
                    ' [DatanormSatzArt], [ActionInDB]) values (@TextNr, @Text, @DatanormSatzArt,
                    ' @ActionInDB)", where the table name comes from DA.GetTableName.
                    sqlSB.Append("insert into " & DA.GetTableName(DBName, TableName))
                    sqlSB.Append(" ([" & String.Join("], [", listDBColumnNames) & "])")
                    sqlSB.Append(" values (@" & String.Join(", @", listPropertyNames) & ")")
                    _SQLInsertString = sqlSB.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property
        Private _SQLSelectString As String = ""
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim sqlSB = New StringBuilder

                    Dim listPropertiesValid As New Dictionary(Of String, String)
                    For Each keyValuePair In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(keyValuePair.Key) Then
                            listPropertiesValid.Add(keyValuePair.Key, keyValuePair.Value)
                        End If
                    Next

                    sqlSB.Append("select ")
                    For Each keyValuePair In listPropertiesValid
                        ' Each column is read through the alias and renamed to alias plus property
                        ' name. For TextNr that gives "SArtikEinfüg.[TextNr] as
                        ' [SArtikEinfügTextNr]", the name CreateEntityFromDataReader looks for.
                        sqlSB.Append(TableAlias & ".[" & keyValuePair.Value & "] as [" & TableAlias & keyValuePair.Key & "], ")
                    Next
                    ' Drops the trailing ", " left by the last column.
                    sqlSB.Remove(sqlSB.Length - 2, 2)
                    ' The table gets the same alias used in the column list, so a where clause
                    ' passed to GetList must qualify columns with TableAlias.
                    sqlSB.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = sqlSB.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property
        Private _SQLUpdateString As String = ""
        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim sqlSB = New StringBuilder
                    Dim listPropertiesValid As New Dictionary(Of String, String)
                    For Each keyValuePair In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(keyValuePair.Key) Then
                            listPropertiesValid.Add(keyValuePair.Key, keyValuePair.Value)
                        End If
                    Next
                    ' Builds only the set part, with no where clause. Update appends the row
                    ' condition on every call, so the cached string stays reusable.
                    sqlSB.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each keyValuePair In listPropertiesValid
                        sqlSB.Append("[" & keyValuePair.Value & "]=@" & keyValuePair.Key & ", ")
                    Next
                    sqlSB.Remove(sqlSB.Length - 2, 2)
                    _SQLUpdateString = sqlSB.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property
        ''' <summary>
        ''' Takes the first six characters of each name: "SArtik" plus "Einfüg" gives
        ''' "SArtikEinfüg".
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Einfügetexte"
            End Get
        End Property
        ''' <summary>
        ''' Shared so it can be passed as a delegate to DBSelect. It reads the result's column names
        ''' once, then looks up each property by its aliased name. Properties whose column was not
        ''' selected keep the default value of a new entity.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.Einfuegetexte
            Dim projectedProperties As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList()

            Dim i As Integer
            Dim entityToReturn As Einfuegetexte = New Einfuegetexte()
            With entityToReturn
                i = projectedProperties.IndexOf(TableAlias & "TextNr")
                If i >= 0 Then .TextNr = DataAccess.CStr(pDataReader(i))
                i = projectedProperties.IndexOf(TableAlias & "Text")
                If i >= 0 Then .Text = DataAccess.CStr(pDataReader(i))
                i = projectedProperties.IndexOf(TableAlias & "DatanormSatzArt")
                If i >= 0 Then .DatanormSatzArt = DataAccess.CStr(pDataReader(i))
                i = projectedProperties.IndexOf(TableAlias & "ActionInDB")
                If i >= 0 Then .ActionInDB = DataAccess.CStr(pDataReader(i))
            End With
            Return entityToReturn
        End Function
        ''' <summary>
        ''' Builds the parameter set with the same filter test as the cached SQL. Every placeholder
        ''' in the insert or update string therefore has a value, keyed by property name without the
        ''' "@".
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As Entities.Einfuegetexte) As Dictionary(Of String, Object)
            Dim dicParams = New Dictionary(Of String, Object)
            With dicParams
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TextNr") Then .Add("TextNr", pEntity.TextNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Text") Then .Add("Text", pEntity.Text)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DatanormSatzArt") Then .Add("DatanormSatzArt", pEntity.DatanormSatzArt)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ActionInDB") Then .Add("ActionInDB", pEntity.ActionInDB)
            End With
            Return dicParams
        End Function
        Public Sub Delete(pstrTextNr As String, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' A null or empty number also deletes rows whose TextNr is NULL. With "" the
                ' condition is "([TextNr] = @TextNr or [TextNr] is null)".
                Dim strAddSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where ([TextNr] = @TextNr" & If(String.IsNullOrEmpty(pstrTextNr), " or [TextNr] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("TextNr", pstrTextNr)
                DA.DBNonQuery(DBName, strAddSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
        Public Sub DeleteAll(ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' Has no where clause, so every row in the table is removed. The parameter
                ' dictionary stays empty.
                Dim strAddSQL As String = "delete from " & DA.GetTableName(DBName, TableName)
                Dim dicParams As New Dictionary(Of String, Object)
                DA.DBNonQuery(DBName, strAddSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
        Public Function GetByTextNr(pstrTextNr As String, ByRef prefstrErrMsg As String) As Entities.Einfuegetexte
            Dim foundEntity As Einfuegetexte = Nothing
            prefstrErrMsg = ""
            Try
                ' Uses the alias-qualified column because the select string aliases the table. As
                ' in Delete, a null or empty number also matches NULL rows.
                Dim strAddSQL As String = "where (" & TableAlias & ".[TextNr] = @TextNr" & If(String.IsNullOrEmpty(pstrTextNr), " or " & TableAlias & ".[TextNr] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("TextNr", pstrTextNr)
                ' GetList catches its own exceptions and writes them into prefstrErrMsg. A failed
                ' query therefore returns an empty list, and this method returns Nothing with the
                ' message set.
                Dim listToFilter As List(Of Einfuegetexte) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If listToFilter.Count > 0 Then
                    ' Only the first matching row is returned. Any further rows are ignored.
                    foundEntity = listToFilter(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return foundEntity
        End Function
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Einfuegetexte)
            Dim listToReturn As New List(Of Einfuegetexte)
            prefstrErrMsg = ""
            Try
                'Using projected properties
                Dim strSql As String
                ' pstrAddSQL is appended after a space. Passing an empty string selects every row.
                strSql = SQLSelectString & " " & pstrAddSQL
                ' DBSelect calls CreateEntityFromDataReader for each row. OfType keeps only
                ' Einfuegetexte items from its result.
                listToReturn = DA.DBSelect(DBName, strSql, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Entities.Einfuegetexte).ToList()

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return listToReturn
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.Einfuegetexte)
            ' Passes no extra clause and no parameters, so the whole table is read.
            Return GetList(String.Empty, Nothing, prefstrErrMsg)
        End Function
        Public Sub Insert(pEntity As Entities.Einfuegetexte, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSql As String
                ' Reuses the cached insert string. The parameters come from the same filter, so
                ' they match its placeholders.
                strSql = SQLInsertString
                Dim dicParams As Dictionary(Of String, Object)
                dicParams = CreateParamsDictFromEntity(pEntity)
                DA.DBNonQuery(DBName, strSql, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
        Public Sub Update(pEntity As Entities.Einfuegetexte, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSql As String
                Dim strAddSQL As String
                strSql = SQLUpdateString
                ' Rows are matched on the entity's own TextNr, the same value bound to @TextNr in
                ' the set part when TextNr is set. A null or empty number also matches NULL rows.
                strAddSQL = " where ([TextNr] = @TextNr" & If(String.IsNullOrEmpty(pEntity.TextNr), " or [TextNr] is null)", ")")
                strSql = strSql & strAddSQL
                Dim dicParams As Dictionary(Of String, Object)
                dicParams = CreateParamsDictFromEntity(pEntity)
                ' When the filter leaves TextNr out of the set part, @TextNr is still needed by
                ' the where clause, so it is added here from the entity.
                If Not dicParams.ContainsKey("TextNr") Then dicParams.Add("TextNr", pEntity.TextNr)
                DA.DBNonQuery(DBName, strSql, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
    End Class
End Namespace
