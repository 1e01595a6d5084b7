' Reads and writes supplier discount group rows of one table through a DataAccess object, building
' its SQL from a shared map of property names to column names. The insert, select and update
' statements are built lazily from that map and narrowed by PropertiesFilter. They are cached per
' instance and cleared whenever the filter changes. Reads go through GetList, which appends caller
' SQL to the cached select and turns each row into an entity by matching alias-prefixed column
' names. Writes pair the cached insert with a parameter dictionary built under the same filter,
' and every method with a message argument resets it to an empty string before filling it on
' failure.
Imports System.Data
Imports System.Text
Imports System.Collections.ObjectModel
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Namespace Common.VB.Data.Repositories
    ''' <summary>
    ''' Repository for supplier discount groups. Errors are returned through the ByRef message
    ''' argument, never thrown.
    ''' </summary>
    Public Class FirmenRabattRepository
        ''' <summary>
        ''' Set once by the constructor, and every statement builder and database call in this class
        ''' goes through it.
        ''' </summary>
        Private _DA As DataAccess

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property
        ''' <summary>
        ''' The key is the entity property, the SQL parameter name and the alias suffix. The value
        ''' is the column name. It is shared by all instances and built on first use.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                ' The map is built on the first read and then reused by every instance. Each key
                ' currently equals its value, so property names and column names coincide.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("LieferantNr", "LieferantNr")
                        .Add("Nummer", "Nummer")
                        .Add("Gruppe", "Gruppe")
                        .Add("Bezeichnung", "Bezeichnung")
                        .Add("Rabatt", "Rabatt")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property
        ''' <summary>
        ''' Passed to DataAccess with each call. Together with TableName, it is used to look up the
        ''' physical table name and to form TableAlias.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                Return "Firmen"
            End Get
        End Property
        ''' <summary>
        ''' When empty, every mapped property is used. Otherwise it must name at least one mapping
        ''' key, or the statement builders remove characters that are not a trailing ", ".
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObservableCollection(Of String)
        Public Sub New(pDA As DataAccess)
            _DA = pDA
            ' Removing first means a repeated subscription cannot make the cache be cleared twice
            ' per change.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub
        ''' <summary>
        ''' The next access rebuilds the cached statements from the new filter.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            ' An empty string makes each getter's IsNullOrEmpty check true, so the next read
            ' rebuilds that statement.
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub
        Private _SQLInsertString As String = ""
        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim sqlSB = New StringBuilder
                    Dim listPropertiesValid As New Dictionary(Of String, String)
                    For Each keyValuePair In DBColumnMapping
                        ' An empty filter keeps every mapped pair. Otherwise only the keys listed
                        ' in the filter survive, and they keep the map's order rather than the
                        ' filter's order.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(keyValuePair.Key) Then
                            listPropertiesValid.Add(keyValuePair.Key, keyValuePair.Value)
                        End If
                    Next
                    ' Keys and Values of one dictionary enumerate in matching order, so the nth
                    ' column lines up with the nth @parameter. With filter {Gruppe, Rabatt} this
                    ' gives "insert into <table> ([Gruppe], [Rabatt]) values (@Gruppe, @Rabatt)".
                    Dim listDBColumnNames = listPropertiesValid.Values.ToList()
                    Dim listPropertyNames = listPropertiesValid.Keys.ToList()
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
                        ' The aliases come out as e.g. "FirmenRabattGruppe". The reader mapping
                        ' depends on this exact prefix.
                        sqlSB.Append(TableAlias & ".[" & keyValuePair.Value & "] as [" & TableAlias & keyValuePair.Key & "], ")
                    Next
                    ' Drops the ", " left after the last column. For filter {Rabatt} the text
                    ' becomes "select FirmenRabatt.[Rabatt] as [FirmenRabattRabatt]" before the
                    ' from clause is added.
                    sqlSB.Remove(sqlSB.Length - 2, 2)
                    sqlSB.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = sqlSB.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property
        ''' <summary>
        ''' The statement has no where clause. Anything using it must append one itself.
        ''' </summary>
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
                    sqlSB.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each keyValuePair In listPropertiesValid
                        ' Each column is set from the parameter named after its property, for
                        ' example "[Rabatt]=@Rabatt, ". The Remove below trims the final
                        ' separator.
                        sqlSB.Append("[" & keyValuePair.Value & "]=@" & keyValuePair.Key & ", ")
                    Next
                    sqlSB.Remove(sqlSB.Length - 2, 2)
                    _SQLUpdateString = sqlSB.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property
        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Left("Firmen", 6) & Left("Rabatt", 6) gives "FirmenRabatt".
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property
        ''' <summary>
        ''' Also feeds TableAlias, so changing it changes every alias the reader looks for.
        ''' </summary>
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Rabatt"
            End Get
        End Property
        ''' <summary>
        ''' Nummer is read as Integer and Rabatt as Double. Columns missing from the result leave
        ''' the property at its default.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.FirmenRabatt
            ' Collects the result's column names on each call, so every property can be found by
            ' its aliased name. IndexOf returns -1 for an absent column, and the checks below skip
            ' those.
            Dim projectedProperties As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList()

            Dim i As Integer
            Dim entityToReturn As FirmenRabatt = New FirmenRabatt()
            With entityToReturn
                i = projectedProperties.IndexOf(TableAlias & "LieferantNr")
                If i >= 0 Then .LieferantNr = DataAccess.CStr(pDataReader(i))
                i = projectedProperties.IndexOf(TableAlias & "Nummer")
                If i >= 0 Then .Nummer = DataAccess.CInt(pDataReader(i))
                i = projectedProperties.IndexOf(TableAlias & "Gruppe")
                If i >= 0 Then .Gruppe = DataAccess.CStr(pDataReader(i))
                i = projectedProperties.IndexOf(TableAlias & "Bezeichnung")
                If i >= 0 Then .Bezeichnung = DataAccess.CStr(pDataReader(i))
                i = projectedProperties.IndexOf(TableAlias & "Rabatt")
                If i >= 0 Then .Rabatt = DataAccess.CDbl(pDataReader(i))
            End With
            Return entityToReturn
        End Function
        ''' <summary>
        ''' This uses the same filter as the cached statements, so parameters and placeholders match
        ''' one to one.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As Entities.FirmenRabatt) As Dictionary(Of String, Object)
            Dim dicParams = New Dictionary(Of String, Object)
            With dicParams
                ' Keys are written without the @ prefix and match the names that follow @ in the
                ' cached statements.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("LieferantNr") Then .Add("LieferantNr", pEntity.LieferantNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nummer") Then .Add("Nummer", pEntity.Nummer)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Gruppe") Then .Add("Gruppe", pEntity.Gruppe)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bezeichnung") Then .Add("Bezeichnung", pEntity.Bezeichnung)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Rabatt") Then .Add("Rabatt", pEntity.Rabatt)
            End With
            Return dicParams
        End Function

        ''' <summary>
        ''' pstrAddSQL follows after one space and must refer to columns through TableAlias. Errors
        ''' come back as an empty list plus the message.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of FirmenRabatt)
            Dim listToReturn As New List(Of FirmenRabatt)
            prefstrErrMsg = ""
            Try
                'Using projected properties
                Dim strSql As String
                ' With no extra SQL this only leaves a trailing space after the from clause.
                strSql = SQLSelectString & " " & pstrAddSQL
                ' CreateEntityFromDataReader is passed as the row converter, and OfType keeps only
                ' FirmenRabatt results as a typed list.
                listToReturn = DA.DBSelect(DBName, strSql, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Entities.FirmenRabatt).ToList()

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return listToReturn
        End Function
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.FirmenRabatt)
            ' Adds no where clause and no parameters, so the query is the plain cached select.
            Return GetList(String.Empty, Nothing, prefstrErrMsg)
        End Function
        Public Sub Insert(pEntity As Entities.FirmenRabatt, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSql As String
                ' The cached insert and the parameters below both follow PropertiesFilter, so each
                ' @name gets a value as long as the filter does not change between these two
                ' steps.
                strSql = SQLInsertString
                Dim dicParams As Dictionary(Of String, Object)
                dicParams = CreateParamsDictFromEntity(pEntity)
                DA.DBNonQuery(DBName, strSql, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Function GetByLieferantNrRabattgruppe(pstrLieferantNr As String, pstrRabattGruppe As String, ByRef prefstrErrMsg As String) As Entities.FirmenRabatt
            Dim foundEntity As FirmenRabatt = Nothing
            prefstrErrMsg = ""
            Try
                ' An empty or missing supplier number also matches rows whose LieferantNr is null.
                ' For example, "" gives "where (FirmenRabatt.[LieferantNr] = @LieferantNr or
                ' FirmenRabatt.[LieferantNr] is null)", while "100" gives only the equality in
                ' parentheses.
                Dim strAddSQL As String = "where (" & TableAlias & ".[LieferantNr] = @LieferantNr" & If(String.IsNullOrEmpty(pstrLieferantNr), " or " & TableAlias & ".[LieferantNr] is null)", ")")
                ' The Gruppe test follows the same pattern and is joined with AND, so both
                ' conditions must hold.
                strAddSQL &= "  AND (" & TableAlias & ".[Gruppe]=@Gruppe" & If(String.IsNullOrEmpty(pstrRabattGruppe), " or " & TableAlias & ".[Gruppe] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                ' Both parameters are passed whatever PropertiesFilter holds, because the where
                ' clause always names them.
                dicParams.Add("LieferantNr", pstrLieferantNr)
                dicParams.Add("Gruppe", pstrRabattGruppe)
                ' GetList catches its own database errors, sets the message and returns an empty
                ' list, so the result here stays Nothing in that case.
                Dim listToFilter As List(Of FirmenRabatt) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If listToFilter.Count > 0 Then
                    ' Only the first row is kept. The query has no order by, so with several
                    ' matches the database decides which row comes first.
                    foundEntity = listToFilter(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return foundEntity
        End Function
    End Class
End Namespace
