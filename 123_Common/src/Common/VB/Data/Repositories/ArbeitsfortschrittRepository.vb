' Reads and writes Arbeitsfortschritt entities in one table of the "Projek" database, through a
' DataAccess instance given to the constructor. DBColumnMapping pairs each entity property with
' its column. The insert, select and update statements are built from it on first use and then
' cached. PropertiesFilter narrows those statements and the parameter dictionary to the listed
' properties, and any change to the filter clears the cached statements. Read methods add a where
' clause to the cached select and map rows back by column alias in CreateEntityFromDataReader.
' Every public method reports failure through a ByRef message string instead of throwing.
Imports Common.VB.Classes
Imports Common
Imports Common.VB.Data.Entities
Imports System.Text

Namespace Common.VB.Data.Repositories
Public Class ArbeitsfortschrittRepository

#Region "Private Memeber"

    ''' <summary>
    ''' Connection helper set by the constructor. Every method uses it to look up the table name and
    ''' to run its statement.
    ''' </summary>
    Private _DA As DataAccess
    Private ReadOnly Property DA() As DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Maps each persisted property name to its column name and is shared by all instances. The key
    ''' is also the SQL parameter name and the suffix of the select alias. A new column therefore
    ''' needs an entry here, a branch in CreateEntityFromDataReader and a branch in
    ''' CreateParamsDictFromEntity.
    ''' </summary>
    Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
        Get
            ' The dictionary is filled on the first read and reused after that.
            If (IsNothing(_DBColumnMapping)) Then _
                _DBColumnMapping = New Dictionary(Of String, String) From
                           {
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.RecordNr), "RecordNr"},
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.ErstelltAm), "ErstelltAm"},
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.BearbeitetAm), "BearbeitetAm"},
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.ErstelltVon), "ErstelltVon"},
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.BearbeitetVon), "BearbeitetVon"},
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.Tagesdatum), "Tagesdatum"},
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.Reihenfolge), "Reihenfolge"},
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.Prozent), "Prozent"},
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.PrjNr), "PrjNr"},
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.Variante), "Variante"},
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.PosSchluessel), "PosSchluessel"},
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.AnzahlMitarbeiter), "AnzahlMitarbeiter"},
                               {NameOf(VB.Data.Entities.Arbeitsfortschritt.Stunden), "Stunden"}
                           }
            Return _DBColumnMapping
        End Get
    End Property
    Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

    ''' <summary>
    ''' Database key passed to DataAccess for table name lookup and for every query. It also forms
    ''' the first half of TableAlias.
    ''' </summary>
    Public Shared ReadOnly Property DBName() As String
        Get
            Return "Projek"
        End Get
    End Property

    ''' <summary>
    ''' Property names that limit which columns the statements and parameter dictionaries include;
    ''' an empty collection means every mapped column. A name not found in DBColumnMapping matches
    ''' nothing. Each change raises CollectionChanged, whose handler discards the cached SQL so the
    ''' next call rebuilds it from the current filter.
    ''' </summary>
    Public ReadOnly Property PropertiesFilter As ObjectModel.ObservableCollection(Of String) = New ObjectModel.ObservableCollection(Of String)

    Private ReadOnly Property SQLInsertString() As String
        Get
            If (String.IsNullOrEmpty(_SQLInsertString)) Then

                Dim sb As StringBuilder = New StringBuilder

                Dim dicColMapping As New Dictionary(Of String, String)
                For Each colMapping In DBColumnMapping
                    ' Uses the same filter rule as CreateParamsDictFromEntity, so each placeholder
                    ' gets a matching parameter.
                    If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(colMapping.Key)) Then _
                        dicColMapping.Add(colMapping.Key, colMapping.Value)
                Next
                ' Remove does nothing when the filter has already left RecordNr out.
                dicColMapping.Remove(NameOf(VB.Data.Entities.Arbeitsfortschritt.RecordNr))   'Auto increment - insert verboten

                Dim ValueList = dicColMapping.Values.ToList
                Dim KeyList = dicColMapping.Keys.ToList

                sb.Append("insert into " & DA.GetTableName(DBName, TableName))
                sb.Append(" ([" & String.Join("], [", ValueList) & "])")
                sb.Append(" values (@" & String.Join(", @", KeyList) & ")")

                _SQLInsertString = sb.ToString

            End If
            Return _SQLInsertString
        End Get
    End Property
    Private _SQLInsertString As String = ""

    ''' <summary>
    ''' Each column is aliased as TableAlias plus the property name. For example, Prozent comes back
    ''' as [ProjekArbeitProzent], which is the name CreateEntityFromDataReader looks for. The
    ''' statement has no where clause; GetList appends one, and that clause must refer to the table
    ''' by the same alias.
    ''' </summary>
    Private ReadOnly Property SQLSelectString() As String
        Get
            If (String.IsNullOrEmpty(_SQLSelectString)) Then

                Dim sb As StringBuilder = New StringBuilder

                Dim dicColMapping As New Dictionary(Of String, String)
                For Each colMapping In DBColumnMapping
                    If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(colMapping.Key)) Then _
                        dicColMapping.Add(colMapping.Key, colMapping.Value)
                Next

                sb.Append("select ")
                For Each colMapping In dicColMapping
                    sb.Append(TableAlias & ".[" & colMapping.Value & "] as [" & TableAlias & colMapping.Key & "], ")
                Next
                ' Removes the trailing ", " left after the last column.
                sb.Remove(sb.Length - 2, 2)
                sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                _SQLSelectString = sb.ToString

            End If
            Return _SQLSelectString
        End Get
    End Property
    Private _SQLSelectString As String = ""

    Private ReadOnly Property SQLUpdateString() As String
        Get
            If (String.IsNullOrEmpty(_SQLUpdateString)) Then

                Dim sb As StringBuilder = New StringBuilder
                Dim dicColMapping As New Dictionary(Of String, String)
                For Each colMapping In DBColumnMapping
                    If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(colMapping.Key)) Then _
                        dicColMapping.Add(colMapping.Key, colMapping.Value)
                Next
                dicColMapping.Remove(NameOf(VB.Data.Entities.Arbeitsfortschritt.RecordNr)) 'Primary - Update verboten

                sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                For Each colMapping In dicColMapping
                    sb.Append("[" & colMapping.Value & "]=@" & colMapping.Key & ", ")
                Next
                ' Removes the final ", " after the last assignment.
                sb.Remove(sb.Length - 2, 2)

                _SQLUpdateString = sb.ToString

            End If
            Return _SQLUpdateString
        End Get
    End Property
    Private _SQLUpdateString As String = ""

    ''' <summary>
    ''' Takes the first six characters of each name, "Projek" and "Arbeit", giving "ProjekArbeit".
    ''' It is shared so that the shared reader mapping builds the same aliases that the instance
    ''' select produced.
    ''' </summary>
    Friend Shared ReadOnly Property TableAlias() As String
        Get
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    Public Shared ReadOnly Property TableName() As String
        Get
            Return "Arbeitsfortschritt"
        End Get
    End Property

    ''' <summary>
    ''' Clears all three caches together. Each getter treats an empty string as not built and
    ''' regenerates the statement from the current filter.
    ''' </summary>
    Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs)
        _SQLInsertString = String.Empty
        _SQLSelectString = String.Empty
        _SQLUpdateString = String.Empty
    End Sub

#End Region 'Private Member

    Public Sub New(pDA As DataAccess)
        _DA = pDA
        ' Removing the handler before adding it ensures it is attached only once to this
        ' instance's filter.
        RemoveHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        AddHandler PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
    End Sub

    ''' <summary>
    ''' Collects the result's column names, then looks up each property by its alias. A property
    ''' whose alias is missing, for example because the filter left it out of the select, keeps the
    ''' value of a newly constructed entity. Each value is converted through the DataAccess helper
    ''' for its type.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As VB.Data.Entities.Arbeitsfortschritt
        Dim lstColumns As List(Of String) =
            Enumerable.Range(0, pDataReader.FieldCount).Select(AddressOf pDataReader.GetName).ToList

        Dim index As Integer
        Dim entity As New VB.Data.Entities.Arbeitsfortschritt

        With entity
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.RecordNr))
            If (index >= 0) Then .RecordNr = DataAccess.CInt(pDataReader(index))
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.ErstelltAm))
            If (index >= 0) Then .ErstelltAm = DataAccess.CDate(pDataReader(index))
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.BearbeitetAm))
            If (index >= 0) Then .BearbeitetAm = DataAccess.CDate(pDataReader(index))
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.ErstelltVon))
            If (index >= 0) Then .ErstelltVon = DataAccess.CStr(pDataReader(index))
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.BearbeitetVon))
            If (index >= 0) Then .BearbeitetVon = DataAccess.CStr(pDataReader(index))
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.Tagesdatum))
            If (index >= 0) Then .Tagesdatum = DataAccess.CDate(pDataReader(index))
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.Reihenfolge))
            If (index >= 0) Then .Reihenfolge = DataAccess.CInt(pDataReader(index))
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.Prozent))
            If (index >= 0) Then .Prozent = DataAccess.CDbl(pDataReader(index))
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.PrjNr))
            If (index >= 0) Then .PrjNr = DataAccess.CStr(pDataReader(index))
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.Variante))
            If (index >= 0) Then .Variante = DataAccess.CInt(pDataReader(index))
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.PosSchluessel))
            If (index >= 0) Then .PosSchluessel = DataAccess.CStr(pDataReader(index))
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.AnzahlMitarbeiter))
            If (index >= 0) Then .AnzahlMitarbeiter = DataAccess.CInt(pDataReader(index))
            index = lstColumns.IndexOf(TableAlias & NameOf(VB.Data.Entities.Arbeitsfortschritt.Stunden))
            If (index >= 0) Then .Stunden = DataAccess.CInt(pDataReader(index))
        End With

        Return entity
    End Function

    ''' <summary>
    ''' Builds parameter values keyed by property name, matching the @ names in the cached
    ''' statements. It uses the same filter rule as the SQL builders, so parameters and placeholders
    ''' correspond one to one. RecordNr is included whenever the filter allows it; Insert and Update
    ''' remove it themselves.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(pEntity As VB.Data.Entities.Arbeitsfortschritt) As Dictionary(Of String, Object)
        Dim dicParams As New Dictionary(Of String, Object)
        With dicParams
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.RecordNr))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.RecordNr), pEntity.RecordNr)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.ErstelltAm))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.ErstelltAm), pEntity.ErstelltAm)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.BearbeitetAm))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.BearbeitetAm), pEntity.BearbeitetAm)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.ErstelltVon))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.ErstelltVon), pEntity.ErstelltVon)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.BearbeitetVon))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.BearbeitetVon), pEntity.BearbeitetVon)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.Tagesdatum))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.Tagesdatum), pEntity.Tagesdatum)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.Reihenfolge))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.Reihenfolge), pEntity.Reihenfolge)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.Prozent))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.Prozent), pEntity.Prozent)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.PrjNr))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.PrjNr), pEntity.PrjNr)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.Variante))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.Variante), pEntity.Variante)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.PosSchluessel))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.PosSchluessel), pEntity.PosSchluessel)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.AnzahlMitarbeiter))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.AnzahlMitarbeiter), pEntity.AnzahlMitarbeiter)
            If (PropertiesFilter.Count = 0 OrElse PropertiesFilter.Contains(NameOf(VB.Data.Entities.Arbeitsfortschritt.Stunden))) Then _
                .Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.Stunden), pEntity.Stunden)
        End With
        Return dicParams
    End Function

    ''' <summary>
    ''' Deletes by key, ignoring both the filter and the cached SQL. No alias is used because this
    ''' statement has no aliased from clause. An exception becomes prefstrErrMsg, so the caller must
    ''' check that string.
    ''' </summary>
    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try

            Dim sSQL = "delete from " & DA.GetTableName(DBName, TableName) &
                       " where [RecordNr] = @RecordNr"

            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.RecordNr), pintRecordNr)
            DA.DBNonQuery(DBName, sSQL, dicParams)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing both when no row matches and when the query fails; only prefstrErrMsg tells
    ''' the two cases apart.
    ''' </summary>
    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As VB.Data.Entities.Arbeitsfortschritt
        Dim lReturn As VB.Data.Entities.Arbeitsfortschritt = Nothing
        prefstrErrMsg = ""
        Try
            ' The alias is required because the cached select names the table as TableAlias.
            Dim sAddSQL = "where " & TableAlias & ".[RecordNr] = @RecordNr"
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.RecordNr), pintRecordNr)
            Dim lListe As List(Of VB.Data.Entities.Arbeitsfortschritt) = GetList(sAddSQL, dicParams, prefstrErrMsg)
            If (lListe.Count > 0) Then _
                lReturn = lListe(0)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return lReturn
    End Function

    Public Function GetByUniqueColumns(pdatTagesdatum As Date?, pintReihenfolge As Integer, pstrPrjNr As String, pintVariante As Integer, pstrPosSchluessel As String, ByRef prefstrErrMsg As String) As VB.Data.Entities.Arbeitsfortschritt
        Dim lReturn As VB.Data.Entities.Arbeitsfortschritt = Nothing
        prefstrErrMsg = ""
        Try
            Dim sAddSQL As String = "where (" & TableAlias & ".[Tagesdatum] = @Tagesdatum" & If(IsNothing(pdatTagesdatum), " or " & TableAlias & ".[Tagesdatum] is null)", ")")
            sAddSQL &= " and (" & TableAlias & ".[Reihenfolge] = @Reihenfolge" & If(pintReihenfolge = 0, " or " & TableAlias & ".[Reihenfolge] is null)", ")")
            sAddSQL &= " and (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
            sAddSQL &= " and (" & TableAlias & ".[Variante] = @Variante" & If(pintVariante = 0, " or " & TableAlias & ".[Variante] is null)", ")")
            sAddSQL &= " and (" & TableAlias & ".[PosSchluessel] = @PosSchluessel" & If(String.IsNullOrEmpty(pstrPosSchluessel), " or " & TableAlias & ".[PosSchluessel] is null)", ")")
            Dim dicParams As New Dictionary(Of String, Object)
            ' The parameter is added even when the date is Nothing. How DataAccess binds that
            ' value decides whether the equality part can match.
            dicParams.Add("Tagesdatum", pdatTagesdatum)
            dicParams.Add("Reihenfolge", pintReihenfolge)
            dicParams.Add("PrjNr", pstrPrjNr)
            dicParams.Add("Variante", pintVariante)
            dicParams.Add("PosSchluessel", pstrPosSchluessel)
            Dim lListe As List(Of VB.Data.Entities.Arbeitsfortschritt) = GetList(sAddSQL, dicParams, prefstrErrMsg)
            If (lListe.Count > 0) Then _
                lReturn = lListe(0)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return lReturn
    End Function

    ''' <summary>
    ''' Core read path: the cached select plus the caller's where clause, run through DA.DBSelect
    ''' with CreateEntityFromDataReader as the row mapper. pdicParams may be Nothing when the clause
    ''' has no placeholders. OfType keeps only Arbeitsfortschritt results. On error, the empty list
    ''' created at the start is returned and prefstrErrMsg is set.
    ''' </summary>
    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of VB.Data.Entities.Arbeitsfortschritt)
        Dim lReturn As List(Of VB.Data.Entities.Arbeitsfortschritt) =
            New List(Of VB.Data.Entities.Arbeitsfortschritt)
        prefstrErrMsg = ""
        Try

            ' The space separates the select from the clause. An empty clause leaves a harmless
            ' trailing blank.
            Dim sSQL As String = SQLSelectString & " " & pstrAddSQL

            lReturn =
                DA.DBSelect(DBName, sSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of VB.Data.Entities.Arbeitsfortschritt)().ToList()

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
        Return lReturn
    End Function

    ''' <summary>
    ''' Returns every row, reading only the columns the filter allows.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of VB.Data.Entities.Arbeitsfortschritt)
        Dim lReturn = GetList("", Nothing, prefstrErrMsg)
        Return lReturn
    End Function

    ''' <summary>
    ''' Uses the same NULL-tolerant matching as GetByUniqueColumns, but on the three position
    ''' columns only. It returns all matching rows rather than the first.
    ''' </summary>
    Public Function GetListByPosColumns(pstrPrjNr As String, pintVariante As Integer, pstrPosSchluessel As String, ByRef prefstrErrMsg As String) As List(Of VB.Data.Entities.Arbeitsfortschritt)
        prefstrErrMsg = ""
        Try
            Dim sAddSQL = "where (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
            sAddSQL &= " and (" & TableAlias & ".[Variante] = @Variante" & If(pintVariante = 0, " or " & TableAlias & ".[Variante] is null)", ")")
            sAddSQL &= " and (" & TableAlias & ".[PosSchluessel] = @PosSchluessel" & If(String.IsNullOrEmpty(pstrPosSchluessel), " or " & TableAlias & ".[PosSchluessel] is null)", ")")
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("PrjNr", pstrPrjNr)
            dicParams.Add("Variante", pintVariante)
            dicParams.Add("PosSchluessel", pstrPosSchluessel)

            ' GetList sets prefstrErrMsg itself and returns an empty list on a query failure. The
            ' Catch here covers only errors raised while building the clause.
            Return GetList(sAddSQL, dicParams, prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of VB.Data.Entities.Arbeitsfortschritt)
        End Try
    End Function

    ''' <summary>
    ''' An empty or Nothing pstrPrjNr also matches rows whose PrjNr is NULL. The leading space
    ''' before "where" duplicates GetList's separator and does no harm.
    ''' </summary>
    Public Function GetListByPrjNr(pstrPrjNr As String, ByRef prefstrErrMsg As String) As List(Of VB.Data.Entities.Arbeitsfortschritt)
        prefstrErrMsg = ""
        Try
            Dim sAddSQL = " where (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("PrjNr", pstrPrjNr)

            Return GetList(sAddSQL, dicParams, prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of VB.Data.Entities.Arbeitsfortschritt)
        End Try
    End Function

    ''' <summary>
    ''' Combines the project filter with the Variante filter; a Variante of zero also matches NULL.
    ''' </summary>
    Public Function GetListByPrjNrVariante(pstrPrjNr As String, pintVariante As Integer, ByRef prefstrErrMsg As String) As List(Of VB.Data.Entities.Arbeitsfortschritt)
        prefstrErrMsg = ""
        Try
            Dim sAddSQL = " where (" & TableAlias & ".[PrjNr] = @PrjNr" & If(String.IsNullOrEmpty(pstrPrjNr), " or " & TableAlias & ".[PrjNr] is null)", ")")
            sAddSQL &= " and (" & TableAlias & ".[Variante] = @Variante" & If(pintVariante = 0, " or " & TableAlias & ".[Variante] is null)", ")")
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("PrjNr", pstrPrjNr)
            dicParams.Add("Variante", pintVariante)
            Return GetList(sAddSQL, dicParams, prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of VB.Data.Entities.Arbeitsfortschritt)
        End Try
    End Function

#Region "Write methods"
    ''' <summary>
    ''' Uses the cached insert SQL, so the parameter set must carry exactly its placeholders. Both
    ''' come from the same filter and both drop RecordNr. Failures land in prefstrErrMsg. The
    ''' entity's RecordNr is not filled in from the database here.
    ''' </summary>
    Public Sub Insert(pEntity As VB.Data.Entities.Arbeitsfortschritt, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try

            Dim sSQL As String = SQLInsertString

            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            dicParams.Remove(NameOf(VB.Data.Entities.Arbeitsfortschritt.RecordNr))   'AutoInc - darf nicht im Insert erscheinen

            DA.DBNonQuery(DBName, sSQL, dicParams)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    Public Sub Update(pEntity As VB.Data.Entities.Arbeitsfortschritt, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try

            Dim sSQL As String = SQLUpdateString
            sSQL &= " where [RecordNr] = @RecordNr"

            Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            dicParams.Remove(NameOf(VB.Data.Entities.Arbeitsfortschritt.RecordNr))   'Primärspalte - von Update ausklammern
            Dim dicParams2 As New Dictionary(Of String, Object)
            dicParams.ToList.ForEach(Sub(kvp) dicParams2.Add(kvp.Key, kvp.Value))
            dicParams2.Add(NameOf(VB.Data.Entities.Arbeitsfortschritt.RecordNr), pEntity.RecordNr)

            DA.DBNonQuery(DBName, sSQL, dicParams2)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub
#End Region 'Write methods

End Class
End Namespace
