Imports System.Collections.ObjectModel
Imports System.Text
Imports System.Threading
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports System.Linq

Namespace Common.VB.Data.Repositories
    ''' <summary>
    ''' Builds its SQL from DBColumnMapping, narrowed by PropertiesFilter. The generated insert,
    ''' select and update strings are cached per instance until the filter changes.
    ''' </summary>
    Public Class RepBesuchsberichtRepository

#Region "Private Member"

        Private _DA As DataAccess

#End Region

#Region "Private Properties"

        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' Mapping zwischen Entityproperty (dictionary key) und Datenbankcolumn (dictionary value):
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
            Get
                ' Built once and shared by all instances. Keys are entity property names and are
                ' also used as SQL parameter names and column-alias suffixes. Values are table
                ' columns. A key changed here must also be changed in CreateEntityFromDataReader
                ' and CreateParamsDictFromEntity.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("RepNr", "RepNr")
                        .Add("Mitarbeiter", "Mitarbeiter")
                        .Add("TerminDatum", "TerminDatum")
                        .Add("TerminUhrzeit", "TerminUhrzeit")
                        .Add("Information", "Information")
                        .Add("Notizen", "Notizen")
                        .Add("Erfassungsdatum", "Erfassungsdatum")
                        .Add("BearbeitetAm", "BearbeitetAm")
                        .Add("BearbeitetVon", "BearbeitetVon")
                        .Add("RecordNr", "RecordNr")
                        .Add("NurUebernahme", "NurUebernahme")
                        .Add("AngelegtAm", "AngelegtAm")
                        .Add("AngelegtVon", "AngelegtVon")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        ''' <summary>
        ''' Name der Datenbank, in der die Informationen dieses Repositories abgelegt sind.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                Return "Repara"
            End Get
        End Property

        ''' <summary>
        ''' Objekt zur Erstellung einer Whitelist von Namen der Properties der echsten zurückgegebenen Entities.
        ''' Wenn die Liste leer ist kommen alle Properties in die Entity.
        ''' Wenn die Liste nicht leer ist, kommen nur die Properties in die Entity, die in dieser Liste stehen.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObservableCollection(Of String)

        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim strsql As New StringBuilder()
                    Dim FilteredMapping As New Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        ' An empty filter takes every mapped property. Filter names that are not
                        ' keys of the mapping are ignored.
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            FilteredMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    'DB Field RecordNr ist ein Autowert und soll daher nicht belegt werden. 
                    FilteredMapping.Remove("RecordNr")
                    Dim strColumns As List(Of String) = FilteredMapping.Values.ToList()
                    Dim strValues As List(Of String) = FilteredMapping.Keys.ToList()
                    strsql.Append("insert into " & DA.GetTableName(DBName, TableName))
                    strsql.Append(" (" & "[" & String.Join("], [", strColumns) & "]" & ")")
                    ' Parameter names are the mapping keys, for example "@RepNr".
                    ' CreateParamsDictFromEntity must supply exactly these keys.
                    strsql.Append(" values (" & "@" & String.Join(", @", strValues) & ")")
                    _SQLInsertString = strsql.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property
        Private _SQLInsertString As String = ""

        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim strsql As New StringBuilder()
                    Dim FilteredMapping As New Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            FilteredMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    strsql.Append("select ")
                    For Each kvp In FilteredMapping
                        ' Example: "RepBesuch.[Notizen] as [RepBesuchNotizen], ". The alias is
                        ' what CreateEntityFromDataReader looks for.
                        strsql.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Drops the ", " after the last column. This assumes at least one mapped
                    ' property passed the filter.
                    strsql.Remove(strsql.Length - 2, 2)
                    strsql.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    _SQLSelectString = strsql.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property
        Private _SQLSelectString As String = ""

        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim strsql As New StringBuilder()
                    Dim FilteredMapping As New Dictionary(Of String, String)
                    For Each kvp In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(kvp.Key) Then
                            FilteredMapping.Add(kvp.Key, kvp.Value)
                        End If
                    Next
                    'DB Feld RecordNr soll nicht editierbar sein und ist daher nicht in der Update-Liste. 
                    FilteredMapping.Remove("RecordNr")
                    strsql.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp In FilteredMapping
                        ' Example: "[Notizen]=@Notizen, ". The statement has no WHERE clause;
                        ' Update appends it.
                        strsql.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    strsql.Remove(strsql.Length - 2, 2)
                    _SQLUpdateString = strsql.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property
        Private _SQLUpdateString As String = ""

        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Left takes at most 6 characters of each name: "Repara" & "Besuch" gives
                ' "RepBesuch" as both the table alias in the SELECT and the prefix of every column
                ' alias. CreateEntityFromDataReader and every extra WHERE clause depend on this
                ' same value.
                Return Microsoft.VisualBasic.Left(DBName, 6) & Microsoft.VisualBasic.Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Besuchsbericht"
            End Get
        End Property

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Clearing the caches makes the next access rebuild the SQL from the current filter.
        ''' Without this, the statements would keep the columns of the old filter while the
        ''' parameters follow the new one.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            'Die bereits erzeugten SQL-Strings verwerfen:
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

#End Region

#Region "Construction and Destruction"

        Public Sub New(ByVal pDA As DataAccess)
            _DA = pDA
            'Tritt ein, wenn ein Element zur Whitelist hinzugefügt oder daraus entfernt wird:
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub


#End Region

#Region "Friend Methods"
        ''' <summary>
        ''' Erzeugt mit Hilfe der übergebenen DataReader-Instanz eine Entity-Instanz.
        ''' </summary>
        ''' <param name="pDataReader">DataReader-Instanz, die als Datenquelle zur Erzeugung der Entity-Instanz dienen soll.</param>
        ''' <returns>Die erzeugte Entity-Instanz</returns>
        Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As RepBesuchsbericht
            ' Builds the column names in reader order so each property can be found by its alias
            ' name, for example "RepNr" read from column "RepNr" under the alias "RepNr" prefixed
            ' with TableAlias. Columns without the TableAlias prefix are never matched. With no
            ' matching columns, the entity keeps its default values.
            Dim ColList As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(Function(zero, index) pDataReader.GetName(index)).ToList()
            Dim ColIndex As Integer
            Dim RetVal As New RepBesuchsbericht
            With RetVal
                ColIndex = ColList.IndexOf(TableAlias & "RepNr")
                If ColIndex >= 0 Then .PrjRepNr = DataAccess.CStr(pDataReader.Item(ColIndex))
                ColIndex = ColList.IndexOf(TableAlias & "Mitarbeiter")
                If ColIndex >= 0 Then .Mitarbeiter = DataAccess.CStr(pDataReader.Item(ColIndex))
                ColIndex = ColList.IndexOf(TableAlias & "TerminDatum")
                If ColIndex >= 0 Then .TerminDatum = DataAccess.CDate(pDataReader.Item(ColIndex))
                ColIndex = ColList.IndexOf(TableAlias & "TerminUhrzeit")
                If ColIndex >= 0 Then .TerminUhrzeit = DataAccess.CDate(pDataReader.Item(ColIndex))
                ColIndex = ColList.IndexOf(TableAlias & "Information")
                If ColIndex >= 0 Then .Information = DataAccess.CStr(pDataReader.Item(ColIndex))
                ColIndex = ColList.IndexOf(TableAlias & "Notizen")
                If ColIndex >= 0 Then .Notizen = DataAccess.CStr(pDataReader.Item(ColIndex))
                ColIndex = ColList.IndexOf(TableAlias & "Erfassungsdatum")
                If ColIndex >= 0 Then .Erfassungsdatum = DataAccess.CDate(pDataReader.Item(ColIndex))
                ColIndex = ColList.IndexOf(TableAlias & "BearbeitetAm")
                If ColIndex >= 0 Then .BearbeitetAm = DataAccess.CDate(pDataReader.Item(ColIndex))
                ColIndex = ColList.IndexOf(TableAlias & "BearbeitetVon")
                If ColIndex >= 0 Then .BearbeitetVon = DataAccess.CStr(pDataReader.Item(ColIndex))
                ColIndex = ColList.IndexOf(TableAlias & "RecordNr")
                If ColIndex >= 0 Then .RecordNr = DataAccess.CInt(pDataReader.Item(ColIndex))
                ColIndex = ColList.IndexOf(TableAlias & "NurUebernahme")
                If ColIndex >= 0 Then .NurUebernahme = DataAccess.CBool(pDataReader.Item(ColIndex))
                ColIndex = ColList.IndexOf(TableAlias & "AngelegtAm")
                If ColIndex >= 0 Then .AngelegtAm = DataAccess.CDate(pDataReader.Item(ColIndex))
                ColIndex = ColList.IndexOf(TableAlias & "AngelegtVon")
                If ColIndex >= 0 Then .AngelegtVon = DataAccess.CStr(pDataReader.Item(ColIndex))
            End With
            Return RetVal
        End Function
#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Keys must equal the mapping keys so they line up with the @-parameters of the cached
        ''' SQL. RecordNr is included when the filter allows it; Insert and Update remove it.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(ByVal pEntity As RepBesuchsbericht) As Dictionary(Of String, Object)
            Dim RetVal As New Dictionary(Of String, Object)
            With RetVal
                ' The entity property PrjRepNr is stored under the key and column RepNr.
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RepNr") Then .Add("RepNr", pEntity.PrjRepNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Mitarbeiter") Then .Add("Mitarbeiter", pEntity.Mitarbeiter)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TerminDatum") Then .Add("TerminDatum", pEntity.TerminDatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("TerminUhrzeit") Then .Add("TerminUhrzeit", pEntity.TerminUhrzeit)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Information") Then .Add("Information", pEntity.Information)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Notizen") Then .Add("Notizen", pEntity.Notizen)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Erfassungsdatum") Then .Add("Erfassungsdatum", pEntity.Erfassungsdatum)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetAm") Then .Add("BearbeitetAm", pEntity.BearbeitetAm)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("BearbeitetVon") Then .Add("BearbeitetVon", pEntity.BearbeitetVon)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("RecordNr") Then .Add("RecordNr", pEntity.RecordNr)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("NurUebernahme") Then .Add("NurUebernahme", pEntity.NurUebernahme)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtAm") Then .Add("AngelegtAm", pEntity.AngelegtAm)
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("AngelegtVon") Then .Add("AngelegtVon", pEntity.AngelegtVon)
            End With
            Return RetVal
        End Function

        ''' <summary>
        ''' Basismethode zum Lesen von Besuchsbericht-Informationen aus der Datenbank.
        ''' </summary>
        ''' <param name="pstrAddSQL">Zusätzlicher SQL-String zur Einschränkung des Lesebereichs</param>
        ''' <param name="pdicParams">Dictionary mit Key-Value-Paaren mit Parameternamen-Parameterwert-Kombinationen</param>
        ''' <param name="prefstrErrMsg">Referenz zum Übernahmeparameter für die Behandlung einer eventuellen Fehlermeldung.</param>
        ''' <returns>Liste der gefunden RepBesuchsbericht-Informationen</returns>
        Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of RepBesuchsbericht)
            Dim RetVal As New List(Of RepBesuchsbericht)
            prefstrErrMsg = ""
            Try
                ' Any extra SQL must refer to the table through TableAlias, because the FROM
                ' clause renames it.
                Dim Sql2Execute As String = SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only RepBesuchsbericht items, so Nothing entries are dropped too.
                RetVal = DA.DBSelect(DBName, Sql2Execute, pdicParams, AddressOf CreateEntityFromDataReader, CancellationToken.None).OfType(Of RepBesuchsbericht).ToList
            Catch ex As Exception
                ' On failure the list stays empty and only the message tells the caller that
                ' reading failed, not that nothing was found.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return RetVal
        End Function

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Löscht den Satz mit der übergebenen RecordNr aus der Besuchsbericht-Tabelle.
        ''' </summary>
        ''' <param name="pintRecordNr">RecordNr des zu löschenden Datensatzes.</param>
        ''' <param name="prefstrErrMsg">Referenz zum Übernahmeparameter für die Behandlung einer eventuellen Fehlermeldung.</param>
        Public Sub Delete(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' The delete statement has no alias, so the column is named without TableAlias. A
                ' RecordNr with no matching row deletes nothing and sets no message.
                Dim Sql2Execute As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                Dim ParamDictionary As New Dictionary(Of String, Object)
                ParamDictionary.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, Sql2Execute, ParamDictionary)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Liest den Besuchsbericht mit der übergebenen RecordNr.
        ''' </summary>
        ''' <param name="pintRecordNr">RecordNr des gesuchten Datensatzes.</param>
        ''' <param name="prefstrErrMsg">Referenz zum Übernahmeparameter für die Behandlung einer eventuellen Fehlermeldung.</param>
        ''' <returns>Der gefundene Besuchsbericht oder Nothing</returns>
        Public Function GetByRecordNr(ByVal pintRecordNr As Integer, ByRef prefstrErrMsg As String) As RepBesuchsbericht
            Dim RetVal As RepBesuchsbericht = Nothing
            prefstrErrMsg = ""
            Try
                Dim AddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim ParamDictionary As New Dictionary(Of String, Object)
                ParamDictionary.Add("RecordNr", pintRecordNr)
                ' GetList writes any read error into prefstrErrMsg and returns an empty list, so
                ' Nothing is returned in that case as well.
                Dim FoundList As List(Of RepBesuchsbericht) = GetList(AddSQL, ParamDictionary, prefstrErrMsg)
                ' Only the first row is used. The select has no ORDER BY, so with several matches
                ' which one comes first is not fixed.
                If FoundList.Count > 0 Then
                    RetVal = FoundList(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Liest den Besuchsbericht zur übergebenen RepNr.
        ''' </summary>
        ''' <param name="pstrRepNr">RepNr des gesuchten Datensatzes.</param>
        ''' <param name="prefstrErrMsg">Referenz zum Übernahmeparameter für die Behandlung einer eventuellen Fehlermeldung.</param>
        ''' <returns>Der gefundene Besuchsbericht oder Nothing</returns>
        Public Function GetByRepNr(ByVal pstrRepNr As String, ByRef prefstrErrMsg As String) As RepBesuchsbericht
            Dim RetVal As RepBesuchsbericht = Nothing
            prefstrErrMsg = ""
            Try
                ' "= @RepNr" never matches NULL in SQL. So when the number is empty or Nothing,
                ' rows whose RepNr is null are matched as well.
                Dim AddSQL As String = "where (" & TableAlias & ".[RepNr] = @RepNr" & If(String.IsNullOrEmpty(pstrRepNr), " or " & TableAlias & ".[RepNr] is null)", ")")
                Dim ParamDictionary As New Dictionary(Of String, Object)
                ParamDictionary.Add("RepNr", pstrRepNr)
                ' Several reports may share a RepNr, or several may have none; only the first is
                ' returned.
                Dim FoundList As List(Of RepBesuchsbericht) = GetList(AddSQL, ParamDictionary, prefstrErrMsg)
                If FoundList.Count > 0 Then
                    RetVal = FoundList(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Liest alle Besuchsberichte.
        ''' </summary>
        ''' <param name="prefstrErrMsg">Referenz zum Übernahmeparameter für die Behandlung einer eventuellen Fehlermeldung.</param>
        ''' <returns>Liste aller RepBesuchsbericht-Informationen</returns>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of RepBesuchsbericht)
            ' An empty extra clause and no parameters read every row, limited to the filtered
            ' columns.
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        ''' <summary>
        ''' Erzeugt einen neuen Satz in der Besuchsbericht-Tabelle. Falls das Feld "RecordNr"
        ''' innerhalb der Liste der Eigenschaften enthalten ist, wird der Wert ignoriert. 
        ''' Das Feld "RecordNr" ist als Autowert initialisiert, der von der Datenbank selbst erzeugt wird.
        ''' </summary>
        ''' <param name="pEntity">RepBesuchsbericht-Entität, deren Werte den neuen Datensatz in der Datenbank beschreiben sollen.</param>
        ''' <param name="prefstrErrMsg">Referenz zum Übernahmeparameter für die Behandlung einer eventuellen Fehlermeldung.</param>
        Public Sub Insert(ByVal pEntity As RepBesuchsbericht, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim Sql2Execute As String = SQLInsertString
                Dim ParamDictionary As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is filled by the database, and the insert column list leaves it out.
                ParamDictionary.Remove("RecordNr")
                DA.DBNonQuery(DBName, Sql2Execute, ParamDictionary)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Aktualisiert einen Satz in der Besuchsbericht-Tabelle. Es werden nur die Felder
        ''' aktuelisiert, die in der Liste der PropertiesFilter enthalten sind.
        ''' </summary>
        ''' <param name="pEntity">RepBesuchsbericht-Entität, deren Werte zur Aktualisierung des Datensatzes in der Datenbank benutzt werden sollen.</param>
        ''' <param name="prefstrErrMsg">Referenz zum Übernahmeparameter für die Behandlung einer eventuellen Fehlermeldung.</param>
        Public Sub Update(ByVal pEntity As RepBesuchsbericht, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim Sql2Execute As String = SQLUpdateString
                ' The SET list never contains RecordNr, so the WHERE clause is the only place it
                ' is used. The update statement has no table alias, so the column is named bare
                ' here.
                Sql2Execute = Sql2Execute & " where [RecordNr] = @RecordNr"
                Dim ParamDictionary As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ParamDictionary.Remove("RecordNr")

                ' RecordNr was removed above and is added back from the entity in every case,
                ' whatever the filter says, because the WHERE clause always needs it. Removing it
                ' first also keeps this Add from failing with a duplicate key when the filter
                ' names RecordNr.
                Dim AllParameters As New Dictionary(Of String, Object)
                ParamDictionary.ToList.ForEach(Sub(kvp) AllParameters.Add(kvp.Key, kvp.Value))
                AllParameters.Add("RecordNr", pEntity.RecordNr)
                DA.DBNonQuery(DBName, Sql2Execute, AllParameters)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

#End Region

    End Class
End Namespace
