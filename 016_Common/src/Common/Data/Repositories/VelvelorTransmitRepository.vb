Option Strict On

Imports Common.Classes
Imports Common.Data.Entities
Imports System.Text

Namespace Common.Data.Repositories
    ''' <summary>
    ''' Holds one cached statement of each kind per instance, built from the shared column mapping
    ''' and this instance's PropertiesFilter. An empty filter means all mapped columns. Filter
    ''' entries are matched against the mapping keys, which are entity property names.
    ''' </summary>
    Public Class VelvelorTransmitRepository
#Region "Constants"
        ''' <summary>
        ''' Der Schlüssel zum Verschlüsseln in der Datenbank.
        ''' </summary>
        Friend Const CODING_KEY_DB As String = "@@@CODEXXEDOC@@@"
#End Region

#Region "Fields"
        ''' <summary>
        ''' Hält die Instanz der <see cref="Common.Classes.DataAccess">Data Access Klasse</see>.
        ''' </summary>
        Private _DA As Common.Classes.DataAccess

        ''' <summary>
        ''' Hält das Mapping der Datenbankspalten auf die Entitiy Eigescahften.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        ''' <summary>
        ''' Hält die Liste der zu lesenden Datenbankfelder.
        ''' </summary>
        Private _PropertiesFilter As ObjectModel.ObservableCollection(Of String) = New ObjectModel.ObservableCollection(Of String)

        ''' <summary>
        ''' Hält die Insert Statement.
        ''' </summary>
        Private _SQLInsertString As String = ""

        ''' <summary>
        ''' Hält die Select Statement.
        ''' </summary>
        Private _SQLSelectString As String = ""

        ''' <summary>
        ''' Hält die Update Statement.
        ''' </summary>
        Private _SQLUpdateString As String = ""
#End Region

#Region "Properties"
        ''' <summary>
        ''' Datenbankschnittstele zur Abwicklung von Datenbankoperationen.
        ''' </summary>
        Private ReadOnly Property DA As Common.Classes.DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Mapped die Feldnamen im der Datenbank auf die Entitiescahften.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping() As Dictionary(Of String, String)
            Get
                ' Keys are entity property names and values are database column names; here they
                ' are identical. A key drives parameter names and select aliases, while a value
                ' drives the column name in SQL.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String) From
                                               {
                                                 {"RecordNr", "RecordNr"},
                                                 {"Kunde", "Kunde"},
                                                 {"GUID", "GUID"},
                                                 {"WebDatum", "WebDatum"},
                                                 {"LfdNr", "LfdNr"}
                                               }
                End If
                Return _DBColumnMapping
            End Get
        End Property

        ''' <summary>
        ''' Der Name der Datenbank.
        ''' </summary>
        Public Shared ReadOnly Property DBName() As String
            Get
                Return "Velvelor"
            End Get
        End Property

        ''' <summary>
        ''' Liste der Eigenschaftsnamen wie in der Entitätsklasse, in welche für Datenbankoperationen
        ''' gelesen/geschrieben werden sollen.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
            Get
                Return _PropertiesFilter
            End Get
        End Property

        ''' <summary>
        ''' Liefert die Insert Statement.
        ''' </summary>
        Private ReadOnly Property SQLInsertString As String
            Get
                ' The statement is built once and reused until the filter changes. Changing the
                ' filter clears this cache through Evt_PropertiesFilter_CollectionChanged.
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    'Wenn die Zeichenkette zur Erstellung der Abfragen nicht vorhanden ist,
                    '   dann werden die Abfragen komplett zusammengestellt
                    Dim zstrbAppend As New StringBuilder
                    Dim zdic As New Dictionary(Of String, String)
                    For Each kvpColMap As KeyValuePair(Of String, String) In DBColumnMapping
                        'Wenn die gefilterte Liste der Feldeigenschaften keine Feldeigenschaften enthält,
                        '   oder der Filter die aktuelle DB Feldeigenschaft enthält, dann die DB Feldeigenschaft
                        '   zur der Kollektion hinzufügen
                        If PropertiesFilter.Count = 0 OrElse _
                             PropertiesFilter.Contains(kvpColMap.Key) Then
                            zdic.Add(kvpColMap.Key, kvpColMap.Value)
                        End If
                    Next
                    ' RecordNr is never written by an insert, even if the filter names it. Insert
                    ' removes the matching parameter as well.
                    zdic.Remove("RecordNr")
                    ' Values and Keys come from the same dictionary, so column names and parameter
                    ' names line up by position in the insert statement.
                    Dim zlstColumns As List(Of String) = zdic.Values.ToList
                    Dim zlstProperties As List(Of String) = zdic.Keys.ToList
                    'Insert Abfrage zusammenstellen
                    zstrbAppend.Append("insert into " & DA.GetTableName(DBName, TableName))
                    ' Column names from the mapping values are bracketed. Parameter names come
                    ' from the keys, which are the entity property names.
                    zstrbAppend.Append(" ([" & String.Join("], [", zlstColumns) & "])")
                    zstrbAppend.Append(" values (@" & String.Join(", @", zlstProperties) & ")")
                    _SQLInsertString = zstrbAppend.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Liefert die Select Statement.
        ''' </summary>
        Private ReadOnly Property SQLSelectString() As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    'Wenn die Zeichenkette zur Erstellung der Abfragen nicht vorhanden ist,
                    '   dann werden die Abfragen komplett zusammengestellt
                    Dim zstrbAppend As New StringBuilder
                    Dim zdic As New Dictionary(Of String, String)
                    For Each kvpColMap As KeyValuePair(Of String, String) In DBColumnMapping
                        'Wenn die gefilterte Liste der Feldeigenschaften keine Feldeigenschaften enthält,
                        '   oder der Filter die aktuelle DB Feldeigenschaft enthält, dann die DB Feldeigenschaft
                        '   zur der Kollektion hinzufügen
                        If PropertiesFilter.Count = 0 OrElse _
                             PropertiesFilter.Contains(kvpColMap.Key) Then
                            zdic.Add(kvpColMap.Key, kvpColMap.Value)
                        End If
                    Next
                    'Select Abfrage zusammenstellen
                    zstrbAppend.Append("select ")
                    For Each kvpColMap As KeyValuePair(Of String, String) In zdic
                        ' Each column alias is TableAlias plus the property name, for example
                        ' [VelvelorTransmKunde]. CreateEntityFromDataReader looks fields up by
                        ' exactly this name, so the two must stay in step.
                        zstrbAppend.Append(TableAlias & ".[" & kvpColMap.Value & "] as [" & TableAlias & kvpColMap.Key & "], ")
                    Next
                    ' Strips the trailing ", " left by the loop.
                    zstrbAppend.Remove(zstrbAppend.Length - 2, 2)
                    zstrbAppend.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _SQLSelectString = zstrbAppend.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property

        ''' <summary>
        ''' Liefert die Update Statement.
        ''' </summary>
        Private ReadOnly Property SQLUpdateString() As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    'Wenn die Zeichenkette zur Erstellung der Abfragen nicht vorhanden ist,
                    '   dann werden die Abfragen komplett zusammengestellt
                    Dim zstrbAppend As New StringBuilder
                    Dim zdic As New Dictionary(Of String, String)
                    For Each kvpColMap As KeyValuePair(Of String, String) In DBColumnMapping
                        'Wenn die gefilterte Liste der Feldeigenschaften keine Feldeigenschaften enthält,
                        '   oder der Filter die aktuelle DB Feldeigenschaft enthält, dann die DB Feldeigenschaft
                        '   zur der Kollektion hinzufügen
                        If PropertiesFilter.Count = 0 OrElse _
                             PropertiesFilter.Contains(kvpColMap.Key) Then
                            zdic.Add(kvpColMap.Key, kvpColMap.Value)
                        End If
                    Next
                    ' RecordNr is only used in the where clause that Update appends, never in the
                    ' set list.
                    zdic.Remove("RecordNr")
                    'Update Abfrage zusammenstellen
                    zstrbAppend.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvpColMap As KeyValuePair(Of String, String) In zdic
                        zstrbAppend.Append("[" & kvpColMap.Value & "]=@" & kvpColMap.Key & ", ")
                    Next
                    ' Strips the trailing ", " after the last set clause. The where clause is
                    ' appended by Update.
                    zstrbAppend.Remove(zstrbAppend.Length - 2, 2)
                    _SQLUpdateString = zstrbAppend.ToString
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' Der Tabellen-Alias für die generierten SQL Select Statement.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias() As String
            Get
                ' Gives "Velvelor" & "Transm" = "VelvelorTransm". It is used both as the SQL table
                ' alias and as the prefix of every selected column name.
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        ''' <summary>
        ''' Der Name der Tabelle.
        ''' </summary>
        Public Shared ReadOnly Property TableName() As String
            Get
                Return "Transmit"
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Wenn die Feldeigenschaften-Liste geändert wird, wird der Cache der Insert, Update und 
        ''' Select Statement geleert, um so die Statement neu zu erstellen.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(ByVal sender As Object, ByVal e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            ' Any change to the filter, including Clear, forces all three statements to be rebuilt
            ' on next use. Otherwise they would keep the old column list.
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub

        ''' <summary>
        ''' Initialisiert eine neue Instanz von <see cref="VelvelorTransmitRepository">VelvelorTransmitRepository</see>.
        ''' </summary>
        Public Sub New(ByVal pDA As Common.Classes.DataAccess)
            _DA = pDA
            ' Removing the handler first keeps at most one subscription to the filter's change
            ' event.
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Erzeugt eine Entität und befüllt die Eigenschaften dieser Entität mit den Feldinhalten eines Datarecords.
        ''' </summary>
        ''' <param name="pDataReader">Der Datarecord aus dem die Eigenschaften der Entität befüllt werden sollten.</param>
        ''' <returns>Entität befüllt mit den Inhalten des Datarecords.</returns>
        Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As VelvelorTransmit
            ' Builds the reader's field names by index. The zero-filled integer array only
            ' supplies FieldCount positions for Select.
            Dim zlstDataRecordFields As List(Of String) = (New Integer(pDataReader.FieldCount - 1) {}).Select(
                Function(zintZero As Integer, zintIndex As Integer) pDataReader.GetName(zintIndex)).ToList
            Dim zint As Integer
            Dim zentity As New VelvelorTransmit
            With zentity
                'RecordNr
                zint = zlstDataRecordFields.IndexOf(TableAlias & "RecordNr")
                If zint >= 0 Then
                    .RecordNr = DataAccess.CInt(pDataReader(zint))
                End If
                'Kunde
                zint = zlstDataRecordFields.IndexOf(TableAlias & "Kunde")
                If zint >= 0 Then
                    .Kunde = DataAccess.CStr(pDataReader(zint))
                End If
                'GUID
                zint = zlstDataRecordFields.IndexOf(TableAlias & "GUID")
                If zint >= 0 Then
                    .GUID = DataAccess.CStr(pDataReader(zint))
                End If
                'WebDatum
                zint = zlstDataRecordFields.IndexOf(TableAlias & "WebDatum")
                If zint >= 0 Then
                    ' WebDatum is read as an integer, not as a date type.
                    .WebDatum = DataAccess.CInt(pDataReader(zint))
                End If
                'LfdNr
                zint = zlstDataRecordFields.IndexOf(TableAlias & "LfdNr")
                If zint >= 0 Then
                    .LfdNr = DataAccess.CInt(pDataReader(zint))
                End If
            End With
            Return zentity
        End Function

        ''' <summary>
        ''' Befüllt die Parameterliste aus der übergebenen Entität.
        ''' </summary>
        ''' <param name="pEntity">Die Entität aus der die Parameterliste befüllt werden soll.</param>
        ''' <returns>Die mit den Eigenschaftswerten der Entität befüllte Parameterliste.</returns>
        Private Function CreateParamsDictFromEntity(ByVal pEntity As VelvelorTransmit) As Dictionary(Of String, Object)
            Dim zdicParameters As New Dictionary(Of String, Object)
            With zdicParameters
                'RecordNr
                If PropertiesFilter.Count = 0 OrElse _
                   PropertiesFilter.Contains("RecordNr") Then
                    .Add("RecordNr", pEntity.RecordNr)
                End If
                'Kunde
                If PropertiesFilter.Count = 0 OrElse _
                   PropertiesFilter.Contains("Kunde") Then
                    ' Only the parameter holds the encrypted text; the caller's entity keeps the
                    ' plain value. Kunde is encrypted only when the filter lets it through.
                    .Add("Kunde", Cryptography.Coding.Encrypt(pEntity.Kunde, CODING_KEY_DB))
                End If
                'GUID
                If PropertiesFilter.Count = 0 OrElse _
                   PropertiesFilter.Contains("GUID") Then
                    .Add("GUID", pEntity.GUID)
                End If
                'WebDatum
                If PropertiesFilter.Count = 0 OrElse _
                   PropertiesFilter.Contains("WebDatum") Then
                    .Add("WebDatum", pEntity.WebDatum)
                End If
                'LfdNr
                If PropertiesFilter.Count = 0 OrElse _
                   PropertiesFilter.Contains("LfdNr") Then
                    .Add("LfdNr", pEntity.LfdNr)
                End If
            End With
            Return zdicParameters
        End Function

        ''' <summary>
        ''' Löscht einen Datensatz dessen Primärschlüssel der Parameterrecordnr entspricht.
        ''' </summary>
        ''' <param name="pintRecordNr">Die RecordNr für den Datensatz, welcher gelöscht werden soll.</param>
        ''' <param name="prefstrErrMsg">Der Parameter, wo die Fehlermeldung aufgefangen werden kann.</param>
        Public Sub Delete(ByVal pintRecordNr As Integer,
                          ByRef prefstrErrMsg As String)
            'Initialisierung des Error-Parameters
            prefstrErrMsg = ""
            Try
                'Die SQL-Anweisung zum Löschen der Transmit-Daten
                Dim zstrSQL As String = "delete from " & DA.GetTableName(DBName, TableName) &
                    " where [RecordNr] = @RecordNr"
                'Erstellen aller Parameter (1)
                Dim zdicParameters As New Dictionary(Of String, Object)
                ' Delete ignores PropertiesFilter and always matches on RecordNr only.
                With zdicParameters
                    .Add("RecordNr", pintRecordNr)
                End With
                'Absetzen der SQL-Anweisung (Neben dem SQL-String wird auch die Parameterliste übergeben)
                DA.DBNonQuery(DBName, zstrSQL, zdicParameters)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Liefert den Datensatz zu der Transmit-RecordNr als Entität.
        ''' </summary>
        ''' <param name="pintRecordNr">Der Primärschlüssel des Datensatzes.</param>
        ''' <param name="prefstrErrMsg">Der Parameter, wo die Fehlermeldung aufgefangen werden kann.</param>
        ''' <returns>Einen VelvelorTransmitobjekt als Entität.</returns>
        Public Function GetByRecordNr(ByVal pintRecordNr As Integer,
                                 ByRef prefstrErrMsg As String) As VelvelorTransmit

            Dim zentity As VelvelorTransmit = Nothing
            'Initialisierung des Error-Parameters
            prefstrErrMsg = ""
            Try
                ' The where clause uses the alias and real column name, so it works even when the
                ' filter leaves RecordNr out of the select list.
                Dim zstrAdditionalSQLString As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                'Erstellen aller Parameter
                Dim zdicParameters As New Dictionary(Of String, Object)
                zdicParameters.Add("RecordNr", pintRecordNr)

                'Abrufen der Transmit-Datensätze
                Dim zlstEnties As List(Of VelvelorTransmit) = GetList _
                                                             (zstrAdditionalSQLString, zdicParameters, prefstrErrMsg)
                ' GetList catches its own exceptions, sets prefstrErrMsg and returns an empty
                ' list. In that case this returns Nothing with the message set, rather than
                ' reaching the Catch below.
                If zlstEnties.Count > 0 Then
                    zentity = zlstEnties(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return zentity
        End Function

        ''' <summary>
        ''' Liefert eine Liste von Transmit-Daten als Entitäten.
        ''' </summary>
        ''' <param name="pstrAddSQL">Der Parameter, wo eventuelle Anweisungen zu 
        ''' Where-, Who- und Order By-Anweisungen übergeben werden können.
        ''' </param>
        ''' <param name="pdicParams">Der Parameter, wo eventuell benötigte Parameter für die eventuell
        ''' übergebenen Anweisungen übergeben werden können.
        ''' </param>
        ''' <param name="prefstrErrMsg">Der Parameter, wo die Fehlermeldung aufgefangen werden kann.</param>
        ''' <returns>Eine Liste von Transmit-Daten als Entitäten.</returns>
        Private Function GetList(ByVal pstrAddSQL As String,
                                ByVal pdicParams As Dictionary(Of String, Object),
                                ByRef prefstrErrMsg As String) As List(Of VelvelorTransmit)
            Dim zlst As New List(Of VelvelorTransmit)
            'Initialisierung des Error-Parameters
            prefstrErrMsg = ""
            Try
                'Zusammenbauen der Abfrage
                Dim zstrSQL As String = SQLSelectString & " " & pstrAddSQL
                ' Rows for which the reader callback did not produce a VelvelorTransmit are dropped.
                Dim zlstEntities As List(Of VelvelorTransmit) = (From zobj As Object In _
                                                                  DA.DBSelect(DBName, zstrSQL, pdicParams, AddressOf CreateEntityFromDataReader) _
                                                                  Where TypeOf zobj Is VelvelorTransmit _
                                                                  Select DirectCast(zobj, VelvelorTransmit)).ToList
                'Entschlüsseln der Entität
                For Each zentity As VelvelorTransmit In zlstEntities
                    ' Kunde comes out of CreateEntityFromDataReader still encrypted. It is
                    ' decrypted only here, with the same key Insert and Update use, so entities
                    ' built straight from a reader elsewhere hold the stored text.
                    zentity.Kunde = Common.Classes.Cryptography.Coding.Decrypt(zentity.Kunde, CODING_KEY_DB)
                Next
                ' The list is assigned only after every Kunde is decrypted. If any step throws,
                ' the caller gets an empty list, never a partly decrypted one.
                zlst = zlstEntities
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return zlst
        End Function

        ''' <summary>
        ''' Liefert die Liste aller Datensätzne als Entitäten.
        ''' </summary>
        ''' <param name="prefstrErrMsg">Der Parameter, wo die Fehlermeldung aufgefangen werden kann.</param>
        ''' <returns>Liste von Entitäten.</returns>
        Public Function GetList(
                               ByRef prefstrErrMsg As String) As List(Of VelvelorTransmit)
            Dim zlst As List(Of VelvelorTransmit)
            ' An empty additional clause and no parameters select every row, limited to the
            ' filtered columns.
            zlst = GetList("", Nothing, prefstrErrMsg)
            Return zlst
        End Function

        ''' <summary>
        ''' Speichert die Daten der VelvelorTransmit Entität in der Datenbank.
        ''' </summary>
        ''' <param name="pEntity">Die Entität, welche persistiert werden soll.</param>
        ''' <param name="prefstrErrMsg">Der Parameter, wo die Fehlermeldung aufgefangen werden kann.</param>
        Public Sub Insert(ByVal pEntity As VelvelorTransmit,
                          ByRef prefstrErrMsg As String)

            'Initialisierung des Error-Parameters
            prefstrErrMsg = ""
            Try
                'Die SQL-Anweisung zum Einfügen der VelvelorTransmit
                Dim zstrSQL As String = SQLInsertString
                'Erstellen aller Parameter
                Dim zdicParameters As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' Matches the insert statement, which has no RecordNr column or parameter.
                zdicParameters.Remove("RecordNr")
                'Absetzen der SQL-Anweisung (Neben dem SQL-String wird auch die Parameterliste übergeben)
                DA.DBNonQuery(DBName, zstrSQL, zdicParameters)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Aktualisieren die Daten in der Datenbank der VelvelorTransmit Entität.
        ''' </summary>
        ''' <param name="pEntity">Die Entität, welche aktualisiert werden soll.</param>
        ''' <param name="prefstrErrMsg">Der Parameter, wo die Fehlermeldung aufgefangen werden kann.</param>
        Public Sub Update(ByVal pEntity As VelvelorTransmit,
                          ByRef prefstrErrMsg As String)

            'Initialisierung des Error-Parameters
            prefstrErrMsg = ""
            Try
                'Die SQL-Anweisung zum Update der VelvelorTransmit
                Dim zstrSQL As String = SQLUpdateString
                ' Every update targets one row by RecordNr. The set list covers only the filtered
                ' columns, so unfiltered columns keep their stored values.
                zstrSQL &= " where [RecordNr] = @RecordNr"
                'Erstellen aller Parameter
                Dim zdicParameters As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                zdicParameters.Remove("RecordNr")
                ' The parameters are copied into a new dictionary so that RecordNr is added after
                ' the set parameters.
                Dim zdicParameters2 As New Dictionary(Of String, Object)
                zdicParameters.ToList.ForEach(Sub(kvp As KeyValuePair(Of String, Object)) _
                                                  zdicParameters2.Add(kvp.Key, kvp.Value))
                ' RecordNr is added back from the entity without checking the filter, because the
                ' appended where clause always needs @RecordNr. It also goes in after every set
                ' parameter. CreateParamsDictFromEntity adds RecordNr only when the filter names
                ' it, hence the remove and re-add.
                zdicParameters2.Add("RecordNr", pEntity.RecordNr)
                'Absetzen der SQL-Anweisung (Neben dem SQL-String wird auch die Parameterliste übergeben)
                DA.DBNonQuery(DBName, zstrSQL, zdicParameters2)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Liefert die erste Transmit Entität.
        ''' </summary>
        ''' <param name="prefstrErrMsg">Der Parameter, wo die Fehlermeldung aufgefangen werden kann.</param>
        ''' <returns>Das erste VelvelorTransmitobjekt.</returns>
        Public Function [Get](ByRef prefstrErrMsg As String) As VelvelorTransmit
            ' Stays Nothing when the table is empty or GetList failed. In both cases GetList
            ' leaves a message in prefstrErrMsg only on failure.
            [Get] = Nothing
            'Initialisierung des Error-Parameters
            prefstrErrMsg = ""
            Try
                'Abrufen der VelvelorTransmit-Datensätze
                Dim zlstEnties As List(Of VelvelorTransmit) = GetList _
                                                             ("", Nothing, prefstrErrMsg)
                ' Returns the first row in whatever order the database delivers it, since no order
                ' by clause is given.
                If zlstEnties.Count > 0 Then
                    [Get] = zlstEnties(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Function
    End Class
End Namespace
