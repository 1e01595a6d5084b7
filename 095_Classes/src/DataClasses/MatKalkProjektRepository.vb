' Reads and writes rows of the MatKalkProjekt table through a DataAccess object, mapping entity
' properties to database columns via DBColumnMapping. The select, insert and update statements are
' built on first use from that mapping, limited by PropertiesFilter, and cached until the filter
' changes. Reads go through the private GetList, which appends a where clause to the cached select
' and hands CreateEntityFromDataReader to DA.DBSelect as the row callback. Writes use
' CreateParamsDictFromEntity, whose parameter names match the mapping keys used in the SQL.
' Exceptions are caught and returned as text through a ByRef message argument; an empty message
' means success.
Imports Common.VB.Classes

Namespace DataClasses
    Public Class MatKalkProjektRepository
        ''' <summary>
        ''' Set once in the constructor and used for table-name resolution and every database call.
        ''' </summary>
        Private _DA As DataAccess
        ''' <summary>
        ''' Data Access Object
        ''' </summary>
        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Dictionary, das für DB-Spaltennamen (Values) die Mapping-Informationen zur Entity-Property (Keys) enthält.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                ' Built on first access and then shared by all instances. Keys are entity property
                ' names and double as SQL parameter names; values are column names. Here every key
                ' equals its column.
                If IsNothing(_DBColumnMapping) Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    Dim dicMapping As Dictionary(Of String, String) = _DBColumnMapping
                    dicMapping.Add("Nummer", "Nummer")
                    dicMapping.Add("Bezeichnung", "Bezeichnung")
                    dicMapping.Add("Gemeinkosten", "Gemeinkosten")
                    dicMapping.Add("Gewinn", "Gewinn")
                    dicMapping.Add("DefaultMatgruppe", "DefaultMatgruppe")
                    dicMapping.Add("PrjNr", "PrjNr")
                    dicMapping.Add("FixeMGK", "FixeMGK")
                End If
                Return _DBColumnMapping
            End Get
        End Property
        ''' <summary>
        ''' Shared, so one mapping serves every repository instance.
        ''' </summary>
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        ''' <summary>
        ''' Name der betroffenen Datenbank, aus welcher die Klasse sich speist.
        ''' </summary>
        Public Shared ReadOnly Property DBName As String
            Get
                ' Passed to DA.GetTableName and to each DBSelect/DBNonQuery call; its first six
                ' characters also form the front of TableAlias.
                Return "Projek"
            End Get
        End Property

        ''' <summary>
        ''' Liste der Property-Namen, die beim Lesen der Daten mit berücksichtigt werden soll. 
        ''' Leer für alle Properties.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As New ObjectModel.ObservableCollection(Of String)
        ''' <summary>
        ''' Any change to the filter empties all three cached statements. The getters treat an empty
        ''' string as "not built yet", so the next access rebuilds the statement with the new
        ''' filter.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
            _SQLInsertString = ""
            _SQLSelectString = ""
            _SQLUpdateString = ""
        End Sub

        ''' <summary>
        ''' Generiert beim ersten Zugriff den Insert-SQL-String und merkt sich das Ergebnis (-> Schreibt diese Funktion nicht selbst. Verwendet diese Funktion).
        ''' </summary>
        Private ReadOnly Property SQLInsertString As String
            Get
                ' Only mapping entries whose key is in the filter are kept, or all of them when
                ' the filter is empty. Filter entries that match no key are ignored. Column names
                ' and parameter names come from the same dictionary, so the two lists line up.
                ' Example: filter {"Nummer", "PrjNr"} gives "insert into <table> ([Nummer],
                ' [PrjNr]) values (@Nummer, @PrjNr)".
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim sb As New Text.StringBuilder

                    Dim dicDBColumnMapping As New Dictionary(Of String, String)
                    For Each DBColumnMappingItem In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(DBColumnMappingItem.Key) Then
                            dicDBColumnMapping.Add(DBColumnMappingItem.Key, DBColumnMappingItem.Value)
                        End If
                    Next
                    Dim lstValues = dicDBColumnMapping.Values.ToList
                    Dim lstKeys = dicDBColumnMapping.Keys.ToList
                    ' The physical table name is resolved by DA from DBName and TableName.
                    sb.Append("insert into " & DA.GetTableName(DBName, TableName))
                    sb.Append(" ([" & String.Join("], [", lstValues) & "])")
                    sb.Append(" values (@" & String.Join(", @", lstKeys) & ")")

                    _SQLInsertString = sb.ToString
                End If
                Return _SQLInsertString
            End Get
        End Property
        Private _SQLInsertString As String = ""

        ''' <summary>
        ''' Generiert beim ersten Zugriff den Select-SQL-String inkl. Join für Übersetzung der IDs von Fremdschlüsseln ins Klartext und merkt sich das Ergebnis (-> Schreibt diese Funktion nicht selbst. Verwendet diese Funktion).
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                ' Applies the same filter rule as the insert statement. The where clause is not
                ' part of the cached text; GetList appends it per call.
                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim sb As New Text.StringBuilder

                    Dim dicDBColumnMapping As New Dictionary(Of String, String)
                    For Each DBColumnMappingItem In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(DBColumnMappingItem.Key) Then
                            dicDBColumnMapping.Add(DBColumnMappingItem.Key, DBColumnMappingItem.Value)
                        End If
                    Next

                    sb.Append("select ")
                    For Each DBColumnMappingItem In dicDBColumnMapping
                        ' Each column is aliased as TableAlias plus property key, e.g.
                        ' "ProjekMatKal.[Nummer] as [ProjekMatKalNummer]".
                        ' CreateEntityFromDataReader looks up exactly these alias names, so the
                        ' two must stay in step.
                        sb.Append(TableAlias & ".[" & DBColumnMappingItem.Value & "] as [" & TableAlias & DBColumnMappingItem.Key & "], ")
                    Next
                    ' Drops the trailing ", " left after the last column.
                    sb.Remove(sb.Length - 2, 2)

                    sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    _SQLSelectString = sb.ToString
                End If
                Return _SQLSelectString
            End Get
        End Property
        Private _SQLSelectString As String = ""

        ''' <summary>
        ''' Generiert beim ersten Zugriff den Update-SQL-String und merkt sich das Ergebnis (-> Schreibt diese Funktion nicht selbst. Verwendet diese Funktion).
        ''' </summary>
        Private ReadOnly Property SQLUpdateString As String
            Get
                ' Builds only the set list. Update appends the where clause on each call, so the
                ' cached text stays independent of the row being changed.
                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim sb As New Text.StringBuilder

                    Dim dicDBColumnMapping As New Dictionary(Of String, String)
                    For Each DBColumnMappingItem In DBColumnMapping
                        If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(DBColumnMappingItem.Key) Then
                            dicDBColumnMapping.Add(DBColumnMappingItem.Key, DBColumnMappingItem.Value)
                        End If
                    Next

                    sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    For Each DBColumnMappingItem In dicDBColumnMapping
                        ' When the filter allows them, the key columns Nummer and PrjNr are also
                        ' in the set list and get assigned the same values they are matched on.
                        sb.Append("[" & DBColumnMappingItem.Value & "]=@" & DBColumnMappingItem.Key & ", ")
                    Next
                    sb.Remove(sb.Length - 2, 2)

                    _SQLUpdateString = sb.ToString
                End If

                Return _SQLUpdateString
            End Get
        End Property
        Private _SQLUpdateString As String = ""

        ''' <summary>
        ''' Table Alias (-> Schreibt diese Funktion nicht selbst. Verwendet diese Funktion).
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Left returns at most six characters of each name: "Projek" & "MatKal" gives
                ' "ProjekMatKal". This qualifies the columns in the select and prefixes the reader
                ' column aliases.
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        ''' <summary>
        ''' Name der zu verwendenden Tabelle in der Datenbank.
        ''' </summary>
        Public Shared ReadOnly Property TableName As String
            Get
                Return "MatKalkProjekt"
            End Get
        End Property

#Region "Constructors"
        ''' <summary>
        ''' Removing the handler before adding it keeps exactly one subscription. On a fresh
        ''' instance, RemoveHandler has nothing to remove and does nothing.
        ''' </summary>
        Public Sub New(pDA As DataAccess)
            _DA = pDA

            ' Event-Handler zuweisen
            RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

#End Region

#Region "Methods"
        ''' <summary>
        ''' Shared so it can be passed to DA.DBSelect as the per-row factory. Column positions are
        ''' found by alias name instead of ordinal. A column missing from the reader, e.g. excluded
        ''' by PropertiesFilter, leaves that property at its default.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As MatKalkProjekt
            ' Reads all column names once, so each property lookup is a list search rather than a
            ' reader call.
            Dim ColumnNames = Enumerable.Range(0, pDataReader.FieldCount).Select(Function(index) pDataReader.GetName(index)).ToList
            Dim iIndex As Integer

            Dim MatKalkProjekt As New MatKalkProjekt
            With MatKalkProjekt
                iIndex = ColumnNames.IndexOf(MatKalkProjektRepository.TableAlias & "Nummer")
                If iIndex >= 0 Then
                    .Nummer = DataAccess.CInt(pDataReader(iIndex))
                End If

                iIndex = ColumnNames.IndexOf(MatKalkProjektRepository.TableAlias & "Bezeichnung")
                If iIndex >= 0 Then
                    .Bezeichnung = DataAccess.CStr(pDataReader(iIndex))
                End If

                iIndex = ColumnNames.IndexOf(MatKalkProjektRepository.TableAlias & "Gemeinkosten")
                If iIndex >= 0 Then
                    .Gemeinkosten = DataAccess.CDbl(pDataReader(iIndex))
                End If

                iIndex = ColumnNames.IndexOf(MatKalkProjektRepository.TableAlias & "Gewinn")
                If iIndex >= 0 Then
                    .Gewinn = DataAccess.CDbl(pDataReader(iIndex))
                End If

                iIndex = ColumnNames.IndexOf(MatKalkProjektRepository.TableAlias & "DefaultMatgruppe")
                If iIndex >= 0 Then
                    .DefaultMatgruppe = DataAccess.CBool(pDataReader(iIndex))
                End If

                iIndex = ColumnNames.IndexOf(MatKalkProjektRepository.TableAlias & "PrjNr")
                If iIndex >= 0 Then
                    .PrjNr = DataAccess.CStr(pDataReader(iIndex))
                End If

                iIndex = ColumnNames.IndexOf(MatKalkProjektRepository.TableAlias & "FixeMGK")
                If iIndex >= 0 Then
                    .FixeMGK = DataAccess.CDbl(pDataReader(iIndex))
                End If

            End With

            Return MatKalkProjekt
        End Function

        ''' <summary>
        ''' Erzeugt aus einer Entity ein Dictionary mit Hilfe der Mappings.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As MatKalkProjekt) As Dictionary(Of String, Object)
            ' Adds only the properties the filter allows, so the parameter set matches the
            ' placeholders in SQLInsertString and SQLUpdateString, which use the same filter.
            Dim dicParams As New Dictionary(Of String, Object)

            With dicParams
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Nummer") Then
                    .Add("Nummer", pEntity.Nummer)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Bezeichnung") Then
                    .Add("Bezeichnung", pEntity.Bezeichnung)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Gemeinkosten") Then
                    .Add("Gemeinkosten", pEntity.Gemeinkosten)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("Gewinn") Then
                    .Add("Gewinn", pEntity.Gewinn)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("DefaultMatgruppe") Then
                    .Add("DefaultMatgruppe", pEntity.DefaultMatgruppe)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("PrjNr") Then
                    .Add("PrjNr", pEntity.PrjNr)
                End If
                If PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains("FixeMGK") Then
                    .Add("FixeMGK", pEntity.FixeMGK)
                End If
            End With

            Return dicParams
        End Function

        Public Sub Delete(pintNummer As Integer, pstrPrjNr As String, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                'SQLSELECT LÖSCHEN
                Dim strSQLDeleteString As String = "delete from " & DA.GetTableName(DBName, TableName) & " where ([Nummer] = @Nummer" & If(pintNummer = 0, " or [Nummer] is null)", ")")
                strSQLDeleteString &= " and ([PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or [PrjNr] is null)", ")")

                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("Nummer", pintNummer)
                dicParams.Add("PrjNr", pstrPrjNr)
                DA.DBNonQuery(DBName, strSQLDeleteString, dicParams)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Uses the same key rules as Delete, but qualifies the columns with TableAlias because the
        ''' select statement aliases the table. Returns the first matching row, or Nothing when
        ''' there is no match or an error occurs.
        ''' </summary>
        Public Function GetByNummerPrjNr(pintNummer As Integer, pstrPrjNr As String, ByRef prefstrErrMsg As String) As MatKalkProjekt
            Dim MatKalkProjekt As MatKalkProjekt = Nothing
            prefstrErrMsg = ""
            Try
                Dim strAddSQL = "where (" & TableAlias & ".[Nummer] = @Nummer" & If(pintNummer = 0, " or " & TableAlias & ".[Nummer] is null)", ")")
                strAddSQL &= " and (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")

                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("Nummer", pintNummer)
                dicParams.Add("PrjNr", pstrPrjNr)
                ' Errors from GetList arrive through prefstrErrMsg without throwing, so an empty
                ' result may mean either no match or a failure; the message tells them apart.
                Dim lstMatKalkProjekt = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lstMatKalkProjekt.Count > 0 Then
                    MatKalkProjekt = lstMatKalkProjekt(0)
                End If
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return MatKalkProjekt
        End Function

        ''' <summary>
        ''' Joins the cached select and the caller's clause with a space. An empty clause returns
        ''' the whole table. pdicParams may be Nothing, as in the public overload. On an error, the
        ''' list stays empty and the message is set.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of MatKalkProjekt)
            Dim lstMatKalkProjekt As New List(Of MatKalkProjekt)

            prefstrErrMsg = ""
            Try
                Dim strSQLSelectString = SQLSelectString & " " & pstrAddSQL
                ' DBSelect calls CreateEntityFromDataReader for each row; OfType keeps only
                ' MatKalkProjekt items to give a typed list.
                lstMatKalkProjekt = DA.DBSelect(DBName, strSQLSelectString, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of MatKalkProjekt).ToList

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
            Return lstMatKalkProjekt
        End Function

        ''' <summary>
        ''' No where clause and no parameters, so every row is read, limited only to the filtered
        ''' columns.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of MatKalkProjekt)
            Dim lstMatKalkProjekt = GetList("", Nothing, prefstrErrMsg)
            Return lstMatKalkProjekt
        End Function

        ''' <summary>
        ''' Returns rows flagged DefaultMatgruppe for any of the given project numbers. An empty
        ''' list returns an empty result without querying the database.
        ''' </summary>
        Public Function GetListDefaultMatgruppenByPrjNrList(pstrPrjNrList As List(Of String), ByRef prefstrErrMsg As String) As List(Of MatKalkProjekt)
            prefstrErrMsg = ""
            Try
                If pstrPrjNrList IsNot Nothing AndAlso pstrPrjNrList.Count = 0 Then
                    Return New List(Of MatKalkProjekt)
                End If

                Dim dicParams As New Dictionary(Of String, Object)

                Dim strAddSQL = "where " & TableAlias & ".[DefaultMatgruppe] = @DefaultMatgruppe and ("
                dicParams.Add("DefaultMatgruppe", True)
                Dim i As Integer = 0
                For Each strPrjNr In pstrPrjNrList
                    i = i + 1
                    ' Each project number gets its own numbered parameter. Example: {"A", "B"}
                    ' produces "... and (ProjekMatKal.[PrjNr] = @PrjNr1 or ProjekMatKal.[PrjNr] =
                    ' @PrjNr2)".
                    strAddSQL &= TableAlias & ".[PrjNr] = @PrjNr" & i.ToString & " or "
                    dicParams.Add("PrjNr" & i.ToString, strPrjNr)
                Next
                ' Cuts the trailing " or " (four characters) and closes the parenthesis opened
                ' after the DefaultMatgruppe test.
                strAddSQL = strAddSQL.Substring(0, strAddSQL.Length - 4) & ")"

                Dim lstMatKalkProjekt As List(Of MatKalkProjekt) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                Return lstMatKalkProjekt
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
                Return New List(Of MatKalkProjekt)
            End Try
        End Function

        ''' <summary>
        ''' Uses the cached insert text and filter-based parameters, so only the allowed columns are
        ''' written. Columns left out of the statement get whatever the database supplies for them.
        ''' </summary>
        Public Sub Insert(pEntity As MatKalkProjekt,
                          ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQLInsertString As String = Me.SQLInsertString
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                DA.DBNonQuery(DBName, strSQLInsertString, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Updates the filtered columns of the row matched by the entity's Nummer and PrjNr, with
        ''' the same 0/empty-to-NULL matching as Delete.
        ''' </summary>
        Public Sub Update(pEntity As MatKalkProjekt, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQLUpdateString As String = Me.SQLUpdateString
                strSQLUpdateString &= " where ([Nummer] = @Nummer" & If(pEntity.Nummer = 0, " or [Nummer] is null)", ")")
                strSQLUpdateString &= " and ([PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pEntity.PrjNr), " or [PrjNr] is null)", ")")
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' Assigning by indexer guarantees both key parameters exist even when the filter
                ' excludes them. It also overwrites an existing entry where Add would fail with a
                ' duplicate key.
                dicParams("Nummer") = pEntity.Nummer
                dicParams("PrjNr") = pEntity.PrjNr
                DA.DBNonQuery(DBName, strSQLUpdateString, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
#End Region

    End Class
End Namespace
