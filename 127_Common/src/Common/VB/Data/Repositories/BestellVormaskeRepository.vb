' Maps BestellVormaske entities to rows of the Vormaske table in the Bestell database and back,
' using one column map to generate insert, select and update SQL. The generated strings are cached
' per instance and cleared whenever PropertiesFilter changes; an empty filter means every mapped
' column takes part. Reads run the select string plus an optional where clause through
' DataAccess.DBSelect, which calls CreateEntityFromDataReader for each row and matches columns by
' their aliased names. Writes turn the entity into a parameter dictionary keyed by property name,
' matching the @-placeholders in the SQL. Each public method catches exceptions and reports them
' through a ByRef message string, which is empty on success.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories
Public Class BestellVormaskeRepository

    ''' <summary>
    ''' Set only by the constructor; every statement and every table-name lookup goes through this
    ''' instance.
    ''' </summary>
    Private _DA As DataAccess
    ''' <summary>
    ''' Property names that restrict which columns are read and written. Empty means all columns.
    ''' The filter is per instance, so two repositories can use different filters.
    ''' </summary>
    Private _PropertiesFilter As New ObjectModel.ObservableCollection(Of String)

    Private ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Shared map from entity property name (key) to database column name (value). Keys become
    ''' parameter names and alias suffixes; values appear as bracketed column names in the SQL.
    ''' </summary>
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

    ''' <summary>
    ''' Built on first access. Adding a column needs an entry here and matching code in
    ''' CreateEntityFromDataReader and CreateParamsDictFromEntity, since those two list every
    ''' property by hand.
    ''' </summary>
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
        Get
            If IsNothing(_DBColumnMapping) Then
                _DBColumnMapping = New Dictionary(Of String, String)

                With _DBColumnMapping
                    .Add("RecordNr", "RecordNr")
                    .Add("BestellNr", "BestellNr")
                    .Add("Bezeichnung", "Bezeichnung")
                    .Add("Besteller", "Besteller")
                    .Add("PrjLagNr", "PrjLagNr")
                    .Add("Anfrage", "Anfrage")
                    .Add("AnfrageAnschreibenSuchbegriff", "AnfrageAnschreibenSuchbegriff")
                    .Add("AnfrageAnschreiben", "AnfrageAnschreiben")
                    .Add("AnfrageSchlusstextSuchbegriff", "AnfrageSchlusstextSuchbegriff")
                    .Add("AnfrageSchlusstext", "AnfrageSchlusstext")
                    .Add("BestellungAnschreibenSuchbegriff", "BestellungAnschreibenSuchbegriff")
                    .Add("BestellungAnschreiben", "BestellungAnschreiben")
                    .Add("BestellungSchlusstextSuchbegriff", "BestellungSchlusstextSuchbegriff")
                    .Add("BestellungSchlusstext", "BestellungSchlusstext")
                    .Add("Liefertermin", "Liefertermin")
                    .Add("ErfDatum", "ErfDatum")
                    .Add("ErfName", "ErfName")
                    .Add("BearbDatum", "BearbDatum")
                    .Add("BearbName", "BearbName")
                    .Add("Suchbegriff", "Suchbegriff")
                    .Add("Lieferanschrift", "Lieferanschrift")
                    .Add("StandardLieferant", "StandardLieferant")
                End With
            End If

            Return _DBColumnMapping
        End Get
    End Property

    ''' <summary>
    ''' Passed to every DataAccess call as the database name, and also supplies the first half of
    ''' TableAlias.
    ''' </summary>
    Public Shared ReadOnly Property DBName As String
        Get
            Return "Bestell"
        End Get
    End Property

    Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String)
        Get
            Return _PropertiesFilter
        End Get
    End Property

    ''' <summary>
    ''' Cached insert statement; an empty string means it is rebuilt on the next read of
    ''' SQLInsertString.
    ''' </summary>
    Private _SQLInsertString As String = ""

    Private ReadOnly Property SQLInsertString() As String
        Get
            If String.IsNullOrEmpty(_SQLInsertString) Then
                Dim strSQL As New Text.StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)

                For Each objColumn In DBColumnMapping
                    ' Keeps a mapped column when the filter is empty or names its property key.
                    If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(objColumn.Key) Then
                        dicColumns.Add(objColumn.Key, objColumn.Value)
                    End If
                Next
                ' The key column is never inserted. Remove returns False on a missing key, so a
                ' filter without RecordNr is harmless. Insert drops the same key from its
                ' parameters, so the placeholders and parameters stay aligned.
                dicColumns.Remove("RecordNr")

                Dim lstColumnNames = dicColumns.Values.ToList
                Dim lstColumnProps = dicColumns.Keys.ToList

                ' With an empty filter this yields "insert into <table> ([BestellNr],
                ' [Bezeichnung], ...) values (@BestellNr, @Bezeichnung, ...)". The column list
                ' uses the map values and the placeholders use the keys.
                strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                strSQL.Append(" ([" & String.Join("], [", lstColumnNames) & "])")
                strSQL.Append(" values (@" & String.Join(", @", lstColumnProps) & ")")

                _SQLInsertString = strSQL.ToString
            End If

            Return _SQLInsertString
        End Get
    End Property


    ''' <summary>
    ''' Cached select statement, cleared together with the insert and update caches.
    ''' </summary>
    Private _SQLSelectString As String = ""

    Private ReadOnly Property SQLSelectString() As String
        Get
            If String.IsNullOrEmpty(_SQLSelectString) Then
                Dim strSQL As New Text.StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)

                For Each objColumn In DBColumnMapping
                    ' Unlike insert and update, RecordNr stays in the select, so entities read
                    ' back carry their key whenever the filter allows it.
                    If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(objColumn.Key) Then
                        dicColumns.Add(objColumn.Key, objColumn.Value)
                    End If
                Next

                strSQL.Append("select ")
                For Each objColumn In dicColumns
                    ' Each column is aliased as TableAlias plus key. For example, RecordNr becomes
                    ' "BestelVormas.[RecordNr] as [BestelVormasRecordNr]", which is exactly the
                    ' name CreateEntityFromDataReader looks up.
                    strSQL.Append(TableAlias & ".[" & objColumn.Value & "] as [" & TableAlias & objColumn.Key & "], ")
                Next
                ' Drops the ", " left after the last column.
                strSQL.Remove(strSQL.Length - 2, 2)
                ' The table gets the alias used in the column list, so any clause that GetList
                ' appends must refer to columns as TableAlias.[Column].
                strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                _SQLSelectString = strSQL.ToString
            End If

            Return _SQLSelectString
        End Get
    End Property

    ''' <summary>
    ''' Cached update statement without a where clause; Update appends the key condition to a local
    ''' copy.
    ''' </summary>
    Private _SQLUpdateString As String = ""

    Private ReadOnly Property SQLUpdateString() As String
        Get
            If String.IsNullOrEmpty(_SQLUpdateString) Then
                Dim strSQL As New Text.StringBuilder
                Dim dicColumns As New Dictionary(Of String, String)

                For Each objColumn In DBColumnMapping
                    If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(objColumn.Key) Then
                        dicColumns.Add(objColumn.Key, objColumn.Value)
                    End If
                Next
                ' The key is excluded from the set list so it is never overwritten. Update
                ' supplies it only for the where clause.
                dicColumns.Remove("RecordNr")

                strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                For Each objColumn In dicColumns
                    ' Produces pairs such as "[BestellNr]=@BestellNr, ". The trailing separator is
                    ' removed after the loop.
                    strSQL.Append("[" & objColumn.Value & "]=@" & objColumn.Key & ", ")
                Next
                strSQL.Remove(strSQL.Length - 2, 2)

                _SQLUpdateString = strSQL.ToString
            End If

            Return _SQLUpdateString
        End Get
    End Property

    ''' <summary>
    ''' Left returns the whole string when it is shorter than the count. Here it gives "Bestel"
    ''' &amp; "Vormas" = "BestelVormas", used both in generated SQL and in reader column lookups.
    ''' </summary>
    Friend Shared ReadOnly Property TableAlias() As String
        Get
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    Public Shared ReadOnly Property TableName As String
        Get
            Return "Vormaske"
        End Get
    End Property


    ''' <summary>
    ''' Any Add, Remove, Replace or Clear on the filter empties all three caches, so the next
    ''' statement is built with the new column set.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub

    Public Sub New(pDA As DataAccess)
        _DA = pDA

        ' Removing a handler that is not attached does nothing, so this pair leaves exactly one
        ' subscription.
        RemoveHandler Me.PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        AddHandler Me.PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

    ''' <summary>
    ''' Shared so it can be handed to DBSelect as a delegate; it is called once per row. Properties
    ''' whose aliased column is absent, for example because a filter left them out of the select,
    ''' keep the entity's default values.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As BestellVormaske
        ' Column names are collected once per row. List.IndexOf uses default string equality, so
        ' names must match the alias exactly, including case.
        Dim lstColumns = (From i In Enumerable.Range(0, pDataReader.FieldCount) Select pDataReader.GetName(i)).ToList
        Dim objEntity As New BestellVormaske
        Dim intIndex As Integer

        With objEntity
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "RecordNr")
            If intIndex >= 0 Then .RecordNr = DataAccess.CInt(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "BestellNr")
            If intIndex >= 0 Then .BestellNr = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "Bezeichnung")
            If intIndex >= 0 Then .Bezeichnung = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "Besteller")
            If intIndex >= 0 Then .Besteller = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "PrjLagNr")
            If intIndex >= 0 Then .PrjLagNr = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "Anfrage")
            If intIndex >= 0 Then .Anfrage = DataAccess.CBool(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "AnfrageAnschreibenSuchbegriff")
            If intIndex >= 0 Then .AnfrageAnschreibenSuchbegriff = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "AnfrageAnschreiben")
            If intIndex >= 0 Then .AnfrageAnschreiben = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "AnfrageSchlusstextSuchbegriff")
            If intIndex >= 0 Then .AnfrageSchlusstextSuchbegriff = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "AnfrageSchlusstext")
            If intIndex >= 0 Then .AnfrageSchlusstext = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "BestellungAnschreibenSuchbegriff")
            If intIndex >= 0 Then .BestellungAnschreibenSuchbegriff = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "BestellungAnschreiben")
            If intIndex >= 0 Then .BestellungAnschreiben = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "BestellungSchlusstextSuchbegriff")
            If intIndex >= 0 Then .BestellungSchlusstextSuchbegriff = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "BestellungSchlusstext")
            If intIndex >= 0 Then .BestellungSchlusstext = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "Liefertermin")
            If intIndex >= 0 Then .Liefertermin = DataAccess.CDate(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "ErfDatum")
            If intIndex >= 0 Then .ErfDatum = DataAccess.CDate(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "ErfName")
            If intIndex >= 0 Then .ErfName = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "BearbDatum")
            If intIndex >= 0 Then .BearbDatum = DataAccess.CDate(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "BearbName")
            If intIndex >= 0 Then .BearbName = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "Suchbegriff")
            If intIndex >= 0 Then .Suchbegriff = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "Lieferanschrift")
            If intIndex >= 0 Then .Lieferanschrift = DataAccess.CStr(pDataReader.Item(intIndex))
            intIndex = lstColumns.IndexOf(BestellVormaskeRepository.TableAlias & "StandardLieferant")
            If intIndex >= 0 Then .StandardLieferant = DataAccess.CStr(pDataReader.Item(intIndex))
        End With

        Return objEntity
    End Function

    ''' <summary>
    ''' Keys equal the property names, matching the @-placeholders built from DBColumnMapping keys.
    ''' Only properties allowed by the filter are included, so the dictionary matches the cached
    ''' statements built under the same filter.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(pEntity As BestellVormaske) As Dictionary(Of String, Object)
        Dim dicParams As New Dictionary(Of String, Object)

        With dicParams
            ' RecordNr is added here under the filter like any other property. Insert removes it,
            ' and Update removes it and then adds it back unconditionally.
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RecordNr") Then
                .Add("RecordNr", pEntity.RecordNr)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BestellNr") Then
                .Add("BestellNr", pEntity.BestellNr)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Bezeichnung") Then
                .Add("Bezeichnung", pEntity.Bezeichnung)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Besteller") Then
                .Add("Besteller", pEntity.Besteller)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("PrjLagNr") Then
                .Add("PrjLagNr", pEntity.PrjLagNr)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Anfrage") Then
                .Add("Anfrage", pEntity.Anfrage)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AnfrageAnschreibenSuchbegriff") Then
                .Add("AnfrageAnschreibenSuchbegriff", pEntity.AnfrageAnschreibenSuchbegriff)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AnfrageAnschreiben") Then
                .Add("AnfrageAnschreiben", pEntity.AnfrageAnschreiben)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AnfrageSchlusstextSuchbegriff") Then
                .Add("AnfrageSchlusstextSuchbegriff", pEntity.AnfrageSchlusstextSuchbegriff)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("AnfrageSchlusstext") Then
                .Add("AnfrageSchlusstext", pEntity.AnfrageSchlusstext)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BestellungAnschreibenSuchbegriff") Then
                .Add("BestellungAnschreibenSuchbegriff", pEntity.BestellungAnschreibenSuchbegriff)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BestellungAnschreiben") Then
                .Add("BestellungAnschreiben", pEntity.BestellungAnschreiben)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BestellungSchlusstextSuchbegriff") Then
                .Add("BestellungSchlusstextSuchbegriff", pEntity.BestellungSchlusstextSuchbegriff)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BestellungSchlusstext") Then
                .Add("BestellungSchlusstext", pEntity.BestellungSchlusstext)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Liefertermin") Then
                .Add("Liefertermin", pEntity.Liefertermin)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ErfDatum") Then
                .Add("ErfDatum", pEntity.ErfDatum)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ErfName") Then
                .Add("ErfName", pEntity.ErfName)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BearbDatum") Then
                .Add("BearbDatum", pEntity.BearbDatum)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("BearbName") Then
                .Add("BearbName", pEntity.BearbName)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Suchbegriff") Then
                .Add("Suchbegriff", pEntity.Suchbegriff)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Lieferanschrift") Then
                .Add("Lieferanschrift", pEntity.Lieferanschrift)
            End If
            If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("StandardLieferant") Then
                .Add("StandardLieferant", pEntity.StandardLieferant)
            End If
        End With

        Return dicParams
    End Function

    ''' <summary>
    ''' Ignores PropertiesFilter and uses the unaliased table name. It deletes by key only and
    ''' reports no error if no row matched.
    ''' </summary>
    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""

        Try
            Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("RecordNr", pintRecordNr)

            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            ' Exceptions are converted into the message; the caller must check prefstrErrMsg to
            ' detect failure.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the first matching entity, or Nothing when no row matches or an error occurs. In the
    ''' error case prefstrErrMsg holds the text.
    ''' </summary>
    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As BestellVormaske
        Dim objItem As BestellVormaske = Nothing
        prefstrErrMsg = ""

        Try
            ' Uses the alias because the select string declares the table as TableAlias.
            Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("RecordNr", pintRecordNr)
            ' GetList catches its own errors and returns an empty list, so a failure here leaves
            ' objItem as Nothing with the message already set.
            Dim lstItems As List(Of BestellVormaske) = GetList(strAddSQL, dicParams, prefstrErrMsg)

            If lstItems.Count > 0 Then
                objItem = lstItems(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try

        Return objItem
    End Function

    ''' <summary>
    ''' pstrAddSQL is appended after a single space and may be empty. pdicParams must supply every
    ''' @-name that the clause uses.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of BestellVormaske)
        Dim lstItems As New List(Of BestellVormaske)
        prefstrErrMsg = ""

        Try
            Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
            ' DBSelect receives CreateEntityFromDataReader as the row mapper, so column naming
            ' depends on the alias scheme in SQLSelectString.
            Dim results = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader)

            ' OfType keeps only BestellVormaske instances and skips Nothing entries in the
            ' results.
            lstItems = results.OfType(Of BestellVormaske).ToList
        Catch ex As Exception
            ' On failure lstItems stays the empty list created above, never Nothing.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try

        Return lstItems
    End Function

    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of BestellVormaske)
        ' Lists every row, with no where clause and no parameters.
        Return GetList("", Nothing, prefstrErrMsg)
    End Function

    Public Sub Insert(pEntity As BestellVormaske, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""

        Try
            ' The insert text is built on first use with the filter in force at that time.
            Dim strSQL As String = SQLInsertString
            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' Removes the key so the parameters match the insert placeholders, which also exclude
            ' RecordNr.
            dicParams.Remove("RecordNr")

            DA.DBNonQuery(DBName, strSQL, dicParams)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    Public Sub Update(pEntity As BestellVormaske, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""

        Try
            Dim strSQL As String = SQLUpdateString
            ' Concatenating into the local variable leaves the cached update text without a where
            ' clause.
            strSQL &= " where [RecordNr] = @RecordNr"

            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            ' Removed first so that the Add below cannot throw a duplicate-key exception when the
            ' filter includes RecordNr.
            dicParams.Remove("RecordNr")

            Dim dicParamsKeys As New Dictionary(Of String, Object)
            dicParams.ToList.ForEach(Sub(kvp) dicParamsKeys.Add(kvp.Key, kvp.Value))
            ' The key is always supplied, whatever the filter, because the where clause needs
            ' @RecordNr even when RecordNr is filtered out of the set list.
            dicParamsKeys.Add("RecordNr", pEntity.RecordNr)

            ' If no row has this RecordNr, nothing is updated and no error message is set.
            DA.DBNonQuery(DBName, strSQL, dicParamsKeys)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub
End Class
End Namespace
