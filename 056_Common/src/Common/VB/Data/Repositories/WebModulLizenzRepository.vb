' Maps rows of the ModulLizenzen table to WebModulLizenz entities and back through a DataAccess
' object opened on a SQL Server connection string. A shared column map supplies the column names.
' Insert, select and update texts are built from that map on first use, narrowed by
' PropertiesFilter, and cached until the filter changes. Reads go through the private GetList,
' which adds a where clause to the cached select and passes CreateEntityFromDataReader to
' DBSelect. Writes build a parameter dictionary from the entity using the same filter. The public
' database methods catch exceptions and report them in a ByRef message string, which is empty on
' success.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Data
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Classes.DataAccess
Imports Common.VB.Data.Entities
Imports System.Linq

Namespace Common.VB.Data.Repositories
    Public Class WebModulLizenzRepository
        ''' <summary>
        ''' Created once in the constructor and used for every query this instance runs.
        ''' </summary>
        Private _DA As DataAccess

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                ' Built on first read and then shared by all instances, because the field is
                ' Shared.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("ID_ModulLizenz", "ID_ModulLizenz")
                        .Add("KundeGUID", "KundeGUID")
                        .Add("ModulNr", "ModulNr")
                        .Add("ModulName", "ModulName")
                        .Add("AnzahlLizenzen", "AnzahlLizenzen")
                        .Add("TestVersionAblaufDatum", "TestVersionAblaufDatum")
                        .Add("IstHauptModul", "IstHauptModul")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property
        ''' <summary>
        ''' An empty filter means every mapped property is used. A non-empty filter limits SQL texts
        ''' and parameters to the listed keys. Any change clears the cached SQL texts through the
        ''' handler attached in the constructor.
        ''' </summary>
        Private _PropertiesFilter As New ObservableCollection(Of String)

        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        Private _SQLInsertString As String = ""

        Private ReadOnly Property SQLInsertString As String
            Get
                ' An empty string means the text has not been built yet, or that a filter change
                ' cleared it.
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim SB As New StringBuilder
                    Dim dicProps As New Dictionary(Of String, String)
                    For Each KVP In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(KVP.Key) Then
                            dicProps.Add(KVP.Key, KVP.Value)
                        End If
                    Next
                    ' ID_ModulLizenz is never written by an insert. Insert also removes it from
                    ' its parameters, so the columns and the parameters stay in step.
                    dicProps.Remove("ID_ModulLizenz")
                    ' Keys and Values of one dictionary enumerate in the same order, so column i
                    ' pairs with parameter i. With no filter this gives "insert into ModulLizenzen
                    ' ([KundeGUID], [ModulNr], …) values (@KundeGUID, @ModulNr, …)".
                    Dim lstColumns As List(Of String) = dicProps.Values.ToList
                    Dim lstParams As List(Of String) = dicProps.Keys.ToList
                    SB.Append("insert into " & TableName)
                    SB.Append(" ([" & String.Join("], [", lstColumns) & "])")
                    SB.Append(" values (@" & String.Join(", @", lstParams) & ")")
                    _SQLInsertString = SB.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        Private _SQLSelectString As String = ""

        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim SB As New StringBuilder
                    Dim dicProps As New Dictionary(Of String, String)
                    For Each KVP In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(KVP.Key) Then
                            dicProps.Add(KVP.Key, KVP.Value)
                        End If
                    Next
                    SB.Append("select ")
                    For Each KVP As KeyValuePair(Of String, String) In dicProps
                        ' Each column is renamed to alias plus key, for example
                        ' WebModulLizenzen.[ModulNr] as [WebModulLizenzenModulNr].
                        ' CreateEntityFromDataReader looks the values up under these prefixed
                        ' names.
                        SB.Append(TableAlias & ".[" & KVP.Value & "] as [" & TableAlias & KVP.Key & "], ")
                    Next
                    ' Removes the trailing ", " left by the last column.
                    SB.Remove(SB.Length - 2, 2)
                    ' No where clause is added here. GetList appends the caller's condition after
                    ' this text.
                    SB.Append(" from " & TableName & " as " & TableAlias)
                    _SQLSelectString = SB.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private _SQLUpdateString As String = ""

        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim SB As New StringBuilder
                    Dim dicProps As New Dictionary(Of String, String)
                    For Each KVP In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(KVP.Key) Then
                            dicProps.Add(KVP.Key, KVP.Value)
                        End If
                    Next
                    ' The key is left out of the set list. Update adds it only in its where
                    ' clause.
                    dicProps.Remove("ID_ModulLizenz")
                    SB.Append("update " & TableName & " set ")
                    For Each KVP As KeyValuePair(Of String, String) In dicProps
                        SB.Append("[" & KVP.Value & "]=@" & KVP.Key & ", ")
                    Next
                    ' The result has no where clause, for example "update ModulLizenzen set
                    ' [KundeGUID]=@KundeGUID, …". Update appends the key condition each time it
                    ' runs.
                    SB.Remove(SB.Length - 2, 2)
                    _SQLUpdateString = SB.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Serves as the SQL alias in every select and as the prefix of each result column name.
        ''' Changing it changes both sides consistently, because both read this property.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return "WebModulLizenzen"
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "ModulLizenzen"
            End Get
        End Property

        ''' <summary>
        ''' Clears all three cached texts, so the next access rebuilds them with the current filter.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        Public Sub New(pstrConnectionString As String)
            _DA = New DataAccess
            With _DA
                .DBType = EnumDBType.SQL
                .ConnectionString = pstrConnectionString
            End With
            ' Removing the handler before adding it ensures it is attached only once. On a new
            ' instance the removal has no effect.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Shared, so it can be passed to DBSelect as a delegate. A property is set only when its
        ''' prefixed column is in the result. Columns left out by the filter keep the entity's
        ''' default values.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As WebModulLizenz
            ' The list of column names is rebuilt for every row. IndexOf matches names exactly,
            ' including letter case.
            Dim CurrentColumnNames = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList
            Dim intIndex As Integer
            Dim E As New WebModulLizenz
            With E
                'Pflichtfelder
                intIndex = CurrentColumnNames.IndexOf(TableAlias & "ID_ModulLizenz")
                If intIndex >= 0 Then
                    .ID_ModulLizenz = DataAccess.CInt(pDataReader.Item(intIndex))
                End If
                'Optionale Felder
                intIndex = CurrentColumnNames.IndexOf(TableAlias & "KundeGUID")
                If intIndex >= 0 Then
                    .KundeGUID = DataAccess.CStr(pDataReader.Item(intIndex))
                End If
                intIndex = CurrentColumnNames.IndexOf(TableAlias & "ModulNr")
                If intIndex >= 0 Then
                    .ModulNr = DataAccess.CInt(pDataReader.Item(intIndex))
                End If
                intIndex = CurrentColumnNames.IndexOf(TableAlias & "ModulName")
                If intIndex >= 0 Then
                    .ModulName = DataAccess.CStr(pDataReader.Item(intIndex))
                End If
                intIndex = CurrentColumnNames.IndexOf(TableAlias & "AnzahlLizenzen")
                If intIndex >= 0 Then
                    .AnzahlLizenzen = DataAccess.CInt(pDataReader.Item(intIndex))
                End If
                intIndex = CurrentColumnNames.IndexOf(TableAlias & "TestVersionAblaufDatum")
                If intIndex >= 0 Then
                    .TestVersionAblaufDatum = DataAccess.CDate(pDataReader.Item(intIndex))
                End If
                intIndex = CurrentColumnNames.IndexOf(TableAlias & "IstHauptModul")
                If intIndex >= 0 Then
                    .IstHauptModul = DataAccess.CBool(pDataReader.Item(intIndex))
                End If
            End With
            Return E
        End Function

        Private Function CreateParamsDictFromEntity(pEntity As WebModulLizenz) As Dictionary(Of String, Object)
            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                ' The key is added here when the filter allows it. Insert and Update both remove
                ' it again.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ID_ModulLizenz") Then
                    .Add("ID_ModulLizenz", pEntity.ID_ModulLizenz)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("KundeGUID") Then
                    .Add("KundeGUID", pEntity.KundeGUID)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ModulNr") Then
                    .Add("ModulNr", pEntity.ModulNr)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("ModulName") Then
                    .Add("ModulName", pEntity.ModulName)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AnzahlLizenzen") Then
                    .Add("AnzahlLizenzen", pEntity.AnzahlLizenzen)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TestVersionAblaufDatum") Then
                    .Add("TestVersionAblaufDatum", pEntity.TestVersionAblaufDatum)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("IstHauptModul") Then
                    .Add("IstHauptModul", pEntity.IstHauptModul)
                End If
            End With
            Return dicParams
        End Function

        ''' <summary>
        ''' Deletes at most the one row with this key. An empty message does not tell whether a row
        ''' existed.
        ''' </summary>
        Public Sub Delete(pintID_ModulLizenz As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "delete from " & TableName & " where [ID_ModulLizenz] = @ID_ModulLizenz"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("ID_ModulLizenz", pintID_ModulLizenz)
                ' The empty first argument is passed to DBNonQuery unchanged by every method in
                ' this class.
                DA.DBNonQuery(String.Empty, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Sub DeleteByKundeGUID(pstrKundeGUID As String, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' A plain equality test never matches NULL in SQL, so an empty or Nothing GUID
                ' also matches NULL rows. For "" the text becomes "… where ([KundeGUID] =
                ' @KundeGUID or [KundeGUID] is null)".
                Dim strSQL As String = "delete from " & TableName & " where ([KundeGUID] = @KundeGUID" & If(String.IsNullOrEmpty(pstrKundeGUID), " or [KundeGUID] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("KundeGUID", pstrKundeGUID)
                DA.DBNonQuery(String.Empty, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing when no row matches or when an error occurs. Only the message tells the
        ''' two cases apart.
        ''' </summary>
        Public Function GetByID_ModulLizenz(pintID_ModulLizenz As Integer, ByRef prefstrErrMsg As String) As WebModulLizenz
            Dim E As WebModulLizenz = Nothing
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String = "where " & TableAlias & ".[ID_ModulLizenz] = @ID_ModulLizenz"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("ID_ModulLizenz", pintID_ModulLizenz)
                ' GetList catches its own errors and sets prefstrErrMsg. A failed query therefore
                ' arrives here as an empty list with a message.
                Dim lstEntities As List(Of WebModulLizenz) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lstEntities.Count > 0 Then
                    E = lstEntities(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return E
        End Function

        Public Function GetByKundeGUIDModulNr(pstrKundeGUID As String, pintModulNr As Integer, ByRef prefstrErrMsg As String) As WebModulLizenz
            Dim E As WebModulLizenz = Nothing
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String
                ' Uses the same NULL rule as DeleteByKundeGUID, written with the table alias
                ' because the select uses one.
                strAddSQL = "where (" & TableAlias & ".[KundeGUID] = @KundeGUID" & If(String.IsNullOrEmpty(pstrKundeGUID), " or " & TableAlias & ".[KundeGUID] is null)", ")")
                ' ModulNr 0 counts as unset and also matches NULL. For example, ("", 0) matches
                ' rows whose GUID is empty or NULL and whose ModulNr is 0 or NULL.
                strAddSQL &= " and (" & TableAlias & ".[ModulNr] = @ModulNr" & If(pintModulNr = 0, " or " & TableAlias & ".[ModulNr] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("KundeGUID", pstrKundeGUID)
                dicParams.Add("ModulNr", pintModulNr)
                Dim lstEntities As List(Of WebModulLizenz) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                ' The select has no order by, so if several rows match, which one comes first is
                ' not defined.
                If lstEntities.Count > 0 Then
                    E = lstEntities(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return E
        End Function

        ''' <summary>
        ''' pstrAddSQL follows the select after a single space, so callers must pass a complete
        ''' clause starting with "where", or "" for all rows.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of WebModulLizenz)
            Dim lst As New List(Of WebModulLizenz)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only the WebModulLizenz items returned by DBSelect.
                lst = DA.DBSelect(String.Empty, strSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of WebModulLizenz).ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lst
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of WebModulLizenz)
            ' Passes no condition and no parameter dictionary, so every row of the table is read.
            Dim lst As List(Of WebModulLizenz) = GetList("", Nothing, prefstrErrMsg)
            Return lst
        End Function

        Public Function GetListByKundeGUID(pstrKundeGUID As String, ByRef prefstrErrMsg As String) As List(Of WebModulLizenz)
            Dim lst As New List(Of WebModulLizenz)
            prefstrErrMsg = ""
            Try
                ' Applies the same NULL rule as GetByKundeGUIDModulNr, without the ModulNr
                ' condition.
                Dim strAddSQL As String = "where (" & TableAlias & ".[KundeGUID] = @KundeGUID" & If(String.IsNullOrEmpty(pstrKundeGUID), " or " & TableAlias & ".[KundeGUID] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("KundeGUID", pstrKundeGUID)
                lst = GetList(strAddSQL, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lst
        End Function

        Public Sub Insert(pEntity As WebModulLizenz, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' The text is built from the filter in force at this moment. The same filter must
                ' apply when the parameters are built below.
                Dim strSQL As String = SQLInsertString
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' Keeps the parameters in line with the insert text, which never names
                ' ID_ModulLizenz.
                dicParams.Remove("ID_ModulLizenz")
                DA.DBNonQuery(String.Empty, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        Public Sub Update(pEntity As WebModulLizenz, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLUpdateString
                ' The key condition is added per call, so the cached update text stays reusable.
                strSQL &= " where [ID_ModulLizenz] = @ID_ModulLizenz"
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' Removed first, so the Add below cannot fail on a duplicate key.
                dicParams.Remove("ID_ModulLizenz")
                Dim dicCriteria As New Dictionary(Of String, Object)
                dicParams.ToList.ForEach(Sub(kvp) dicCriteria.Add(kvp.Key, kvp.Value))
                ' Added last and taken straight from the entity, so the where clause has its value
                ' even when the filter leaves ID_ModulLizenz out.
                dicCriteria.Add("ID_ModulLizenz", pEntity.ID_ModulLizenz)
                DA.DBNonQuery(String.Empty, strSQL, dicCriteria)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
    End Class
End Namespace
