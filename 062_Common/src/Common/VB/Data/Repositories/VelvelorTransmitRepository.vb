' Reads and writes rows of the Transmit table in the Velvelor database through a DataAccess
' object, and maps each row to a VelvelorTransmit entity. The insert, select and update SQL are
' built on first use from DBColumnMapping. When PropertiesFilter has entries, only those names are
' used, and the SQL is cached in three fields until the filter changes. The select gives every
' column an alias made of TableAlias plus the property name, and CreateEntityFromDataReader finds
' values by those aliases. Kunde is encrypted when parameters are built and decrypted after
' reading in GetList, which GetByRecordNr and Get also use. Public methods report failures in a
' ByRef message string.
Namespace Common.VB.Data.Repositories
    Public Class VelvelorTransmitRepository

        ''' <summary>
        ''' Key passed to Coding.Encrypt in CreateParamsDictFromEntity and to Coding.Decrypt in
        ''' GetList, so Kunde values written under it are read back with the same constant.
        ''' </summary>
        Friend Const CODING_KEY_DB = "CODING_KEY_PLACEHOLDER"

#Region "Fields"

        Private _DA As Classes.DataAccess
        ''' <summary>
        ''' An empty filter means all mapped properties are used; any entries limit the SQL and the
        ''' parameters to those property names, and any change to it clears the cached SQL.
        ''' </summary>
        Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
        ''' <summary>
        ''' Cache fields: an empty string means the SQL has not yet been built for the current
        ''' filter.
        ''' </summary>
        Private _SQLInsertString As String = ""
        Private _SQLSelectString As String = ""
        Private _SQLUpdateString As String = ""

#End Region

#Region "Properties"

        Private ReadOnly Property DA As Classes.DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Built on first access and shared by all instances. Keys are property names used as
        ''' parameter names and alias suffixes; values are database column names, which here are
        ''' identical to the keys.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("RecordNr", "RecordNr")
                        .Add("Kunde", "Kunde")
                        .Add("GUID", "GUID")
                        .Add("WebDatum", "WebDatum")
                        .Add("LfdNr", "LfdNr")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "Velvelor"
            End Get
        End Property

        Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    'wenn noch nicht ermittelt, dann aufbauen...
                    Dim strbSQL As New Text.StringBuilder()
                    ' Only mapped properties that pass the filter are kept, so filter entries that
                    ' are not in the mapping are ignored.
                    Dim diclUsedColumns As New Dictionary(Of String, String)
                    For Each pair In DBColumnMapping
                        If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(pair.Key) Then diclUsedColumns.Add(pair.Key, pair.Value)
                    Next
                    'autoincrement index wird kein Insert-Parameter
                    diclUsedColumns.Remove("RecordNr")
                    ' Both lists come from the same dictionary, so the n-th column lines up with
                    ' the n-th parameter.
                    Dim lstColumnNames As List(Of String) = diclUsedColumns.Values.ToList
                    Dim lstPropertyNames As List(Of String) = diclUsedColumns.Keys.ToList
                    strbSQL.Append("insert into " & Me.DA.GetTableName(Me.DBName, TableName))
                    strbSQL.Append(" ([" & String.Join("], [", lstColumnNames) & "])")
                    ' With an empty filter this gives "insert into <table> ([Kunde], [GUID],
                    ' [WebDatum], [LfdNr]) values (@Kunde, @GUID, @WebDatum, @LfdNr)", and Insert
                    ' supplies parameters under the same names.
                    strbSQL.Append(" values (@" & String.Join(", @", lstPropertyNames) & ")")
                    ' Cached until Evt_PropertiesFilter_CollectionChanged clears it.
                    _SQLInsertString = strbSQL.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    'wenn noch nicht ermittelt, dann aufbauen...
                    Dim strbSQL As New Text.StringBuilder()
                    Dim diclUsedColumns As New Dictionary(Of String, String)
                    For Each pair In DBColumnMapping
                        If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(pair.Key) Then diclUsedColumns.Add(pair.Key, pair.Value)
                    Next
                    strbSQL.Append("select ")
                    For Each pair In diclUsedColumns
                        ' Each column is aliased as TableAlias plus the key, for example
                        ' [VelvelorTransmKunde]. CreateEntityFromDataReader looks columns up by that
                        ' same alias, so both must change together.
                        strbSQL.Append(Me.TableAlias & ".[" & pair.Value & "] as [" & Me.TableAlias & pair.Key & "], ")
                    Next
                    ' Strips the trailing ", " left by the last column in the loop.
                    strbSQL.Remove(strbSQL.Length - 2, 2)
                    ' The alias given after "as" must equal the prefix used in the column list,
                    ' because GetByRecordNr's where clause refers to columns by that alias.
                    strbSQL.Append(" from " & Me.DA.GetTableName(Me.DBName, Me.TableName) & " as " & Me.TableAlias)
                    _SQLSelectString = strbSQL.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    'wenn noch nicht ermittelt, dann aufbauen...
                    Dim strbSQL As New Text.StringBuilder()
                    Dim diclUsedColumns As New Dictionary(Of String, String)
                    For Each pair In DBColumnMapping
                        If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(pair.Key) Then diclUsedColumns.Add(pair.Key, pair.Value)
                    Next
                    'autoincrement index wird kein Update-Parameter
                    diclUsedColumns.Remove("RecordNr")
                    ' The where clause is not part of the cached text; Update appends it, so the
                    ' string holds only the set list.
                    strbSQL.Append("update " & Me.DA.GetTableName(Me.DBName, TableName) & " set ")
                    For Each pair In diclUsedColumns
                        ' With filter {"Kunde"} this gives "update <table> set [Kunde]=@Kunde";
                        ' RecordNr was removed above, so the key is never overwritten.
                        strbSQL.Append("[" & pair.Value & "]=@" & pair.Key & ", ")
                    Next
                    ' Strips the trailing ", " after the last assignment.
                    strbSQL.Remove(strbSQL.Length - 2, 2)
                    _SQLUpdateString = strbSQL.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' "Velvelor" is cut to 6 characters and "Transmit" to "Transm", giving "VelvelorTransm".
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                'Liefert eine Zeichenkette aus vorn bis zu 6 Stellen DBName und hinten bis zu 6 Stellen TableName.
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Transmit"
            End Get
        End Property

#End Region

#Region "Event Handler"

        ''' <summary>
        ''' Clears all three cached SQL strings, so the next access rebuilds them against the new
        ''' filter contents.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

#End Region

#Region "Methods"

        Sub New(pDA As Classes.DataAccess)
            _DA = pDA
            ' Removing before adding keeps exactly one subscription for this instance's
            ' collection.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Shared, so DataAccess can call it once per row; it depends only on TableAlias and not on
        ''' the instance's filter.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.VelvelorTransmit
            ' Collects the result's column names so each property can be looked up by its
            ' position.
            Dim columns As List(Of String) = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(i) pDataReader.GetName(i)).ToList
            Dim entity As New Entities.VelvelorTransmit
            With entity
                Dim ordinal As Integer
                ' With TableAlias "VelvelTransm" the lookup is for "VelvelTransmRecordNr". IndexOf
                ' returns -1 when the column was left out of the select by the filter, and the
                ' property then keeps its default.
                ordinal = columns.IndexOf(TableAlias & "RecordNr")
                If Not ordinal < 0 Then .RecordNr = Classes.DataAccess.CInt(pDataReader.Item(ordinal))
                ordinal = columns.IndexOf(TableAlias & "Kunde")
                If Not ordinal < 0 Then .Kunde = Classes.DataAccess.CStr(pDataReader.Item(ordinal))
                ordinal = columns.IndexOf(TableAlias & "GUID")
                If Not ordinal < 0 Then .GUID = Classes.DataAccess.CStr(pDataReader.Item(ordinal))
                ordinal = columns.IndexOf(TableAlias & "WebDatum")
                If Not ordinal < 0 Then .WebDatum = Classes.DataAccess.CInt(pDataReader.Item(ordinal))
                ordinal = columns.IndexOf(TableAlias & "LfdNr")
                If Not ordinal < 0 Then .LfdNr = Classes.DataAccess.CInt(pDataReader.Item(ordinal))
            End With
            Return entity
        End Function

        ''' <summary>
        ''' Adds one entry per property that passes the filter; each key matches a parameter name in
        ''' the generated insert or update SQL.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As Entities.VelvelorTransmit) As Dictionary(Of String, Object)
            Dim diclResult As New Dictionary(Of String, Object)
            With diclResult
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Kunde") Then
                    ' Only the encrypted form of Kunde is sent to the database; GetList reverses
                    ' this with Decrypt.
                    .Add("Kunde", Common.VB.Classes.Cryptography.Coding.Encrypt(pEntity.Kunde, CODING_KEY_DB))
                End If
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("GUID") Then .Add("GUID", pEntity.GUID)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("WebDatum") Then .Add("WebDatum", pEntity.WebDatum)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("LfdNr") Then .Add("LfdNr", pEntity.LfdNr)
            End With
            Return diclResult
        End Function

        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' Ignores PropertiesFilter and the table alias; it always deletes by key.
                Dim strSQL As String = "delete from " & Me.DA.GetTableName(Me.DBName, TableName) & " where [RecordNr] = @RecordNr"
                Dim diclParams As New Dictionary(Of String, Object)
                diclParams.Add("RecordNr", pintRecordNr)
                Me.DA.DBNonQuery(Me.DBName, strSQL, diclParams)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, enumErrorLog.No)
            End Try
        End Sub

        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Entities.VelvelorTransmit
            Dim enItem As Entities.VelvelorTransmit = Nothing
            prefstrErrMsg = ""
            Try
                ' Refers to the column through TableAlias, because GetList puts this text after
                ' the select's "from <table> as <alias>".
                Dim strAddSQL As String = "where " & Me.TableAlias & ".[RecordNr] = @RecordNr"
                Dim diclParams As New Dictionary(Of String, Object)
                diclParams.Add("RecordNr", pintRecordNr)
                ' GetList sets prefstrErrMsg itself and returns an empty list on failure, so the
                ' result is Nothing and the message is kept.
                Dim lstEntities As List(Of Entities.VelvelorTransmit) = Me.GetList(strAddSQL, diclParams, prefstrErrMsg)
                If lstEntities.Count > 0 Then enItem = lstEntities.Item(0)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, enumErrorLog.No)
            End Try
            Return enItem
        End Function

        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.VelvelorTransmit)
            Dim lstEntities As New List(Of Entities.VelvelorTransmit)
            prefstrErrMsg = ""
            Try
                ' pstrAddSQL is added as raw text after the from clause, and values must go
                ' through pdicParams.
                Dim strSQL As String = Me.SQLSelectString & " " & pstrAddSQL
                ' DBSelect builds each entity with CreateEntityFromDataReader; OfType keeps only
                ' the VelvelorTransmit items from the returned object list.
                Dim lstResult As List(Of Entities.VelvelorTransmit) = DirectCast(Me.DA.DBSelect(Me.DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader), List(Of Object)).OfType(Of Entities.VelvelorTransmit).ToList
                ' Decrypts only when Kunde was part of the select, which matches the filter test
                ' used when the select was built.
                If Me.PropertiesFilter.Count = 0 Or Me.PropertiesFilter.Contains("Kunde") Then
                    For Each entity In lstResult
                        entity.Kunde = Common.VB.Classes.Cryptography.Coding.Decrypt(entity.Kunde, CODING_KEY_DB)
                    Next
                End If
                lstEntities = lstResult
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, enumErrorLog.No)
            End Try
            Return lstEntities
        End Function

        ''' <summary>
        ''' Returns every row in the table; on failure it returns an empty list and sets the
        ''' message.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.VelvelorTransmit)
            Return Me.GetList("", Nothing, prefstrErrMsg)
        End Function

        Public Sub Insert(pEntity As Entities.VelvelorTransmit, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLInsertString
                ' Builds parameters from the same filter as SQLInsertString, so the names match
                ' the placeholders.
                Dim diclParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                'Parameter RecordNr entfernen, da Feldtyp INTEGER AUTOINCREMENT
                diclParams.Remove("RecordNr")
                ' RecordNr is not sent and is left for the database to assign.
                Me.DA.DBNonQuery(Me.DBName, strSQL, diclParams)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, enumErrorLog.No)
            End Try
        End Sub

        Public Sub Update(pEntity As Entities.VelvelorTransmit, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' The where clause keeps RecordNr as @RecordNr, so that parameter must be present
                ' even when the filter leaves out RecordNr.
                Dim strSQL As String = SQLUpdateString & " where [RecordNr] = @RecordNr"
                Dim diclParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                Dim pars As New Dictionary(Of String, Object)
                'Parameter RecordNr entfernen, da Feldtyp INTEGER AUTOINCREMENT
                diclParams.Remove("RecordNr")
                ' Copies the filtered values, then adds RecordNr last from the entity, so the key
                ' is always bound for the where clause.
                diclParams.ToList.ForEach(Sub(kvp) pars.Add(kvp.Key, kvp.Value))
                pars.Add("RecordNr", pEntity.RecordNr)
                Me.DA.DBNonQuery(Me.DBName, strSQL, pars)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, enumErrorLog.No)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first row the database delivers, because the select has no where or order
        ''' clause, or Nothing when the table is empty or the read fails.
        ''' </summary>
        Public Function [Get](ByRef prefstrErrMsg As String) As Entities.VelvelorTransmit
            Dim enItem As Entities.VelvelorTransmit = Nothing
            prefstrErrMsg = ""
            Try
                ' GetList catches its own errors and writes them into prefstrErrMsg; this Catch
                ' only handles failures outside that call.
                Dim lstEntities As List(Of Entities.VelvelorTransmit) = Me.GetList("", Nothing, prefstrErrMsg)
                If lstEntities.Count > 0 Then enItem = lstEntities.Item(0)
            Catch ex As Exception
                prefstrErrMsg = Classes.ErrorHelper.GetErrMsg(ex, enumErrorLog.Yes)
            End Try
            Return enItem
        End Function

#End Region

    End Class
End Namespace
