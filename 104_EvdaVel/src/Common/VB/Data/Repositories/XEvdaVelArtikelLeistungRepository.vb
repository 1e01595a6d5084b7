' Reads and writes rows of the ArtikelLeistungen table in the XEVDAVELGlobal database as
' XEvdaVelArtikelLeistung entities, all through one DataAccess instance. A shared map from entity
' property names to column names drives the generated insert, select and update SQL. Each
' statement is built on first use and cached per instance. PropertiesFilter narrows both the
' statements and the parameter sets to the listed properties, and any change to it clears the
' caches. Query methods append a where clause to the cached select and let
' CreateEntityFromDataReader turn each aliased row into an entity. The public read and write
' methods catch exceptions and return the message through a ByRef string, which stays empty on
' success.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Text
Imports Common.VB.Classes
Imports Common.VB.Data.Entities

Namespace Common.VB.Data.Repositories

    ''' <summary>
    ''' Each instance holds its own DataAccess, filter and SQL caches, while the column map,
    ''' database name, table name and alias are shared by all instances.
    ''' </summary>
    Public Class XEvdaVelArtikelLeistungRepository

#Region "Private Fields"
        ''' <summary>
        ''' Set once by the constructor and used by every operation, both to resolve the physical
        ''' table name and to run the statements.
        ''' </summary>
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
        ''' Keys are entity property names and serve as SQL parameter names and result-alias
        ''' suffixes; values are the column names. Here each key equals its column name.
        ''' </summary>
        Public Shared ReadOnly Property DBColumnMapping As Dictionary(Of String, String)
            Get
                ' Filled lazily on the first read, then reused by every instance for the life of
                ' the process.
                If IsNothing(_DBColumnMapping) = True Then
                    _DBColumnMapping = New Dictionary(Of String, String)
                    With _DBColumnMapping
                        .Add("RecordNr", "RecordNr")
                        .Add("FirmenNr", "FirmenNr")
                        .Add("PosArt", "PosArt")
                        .Add("Nr", "Nr")
                        .Add("Kurztext", "Kurztext")
                        .Add("Mengeneinheit", "Mengeneinheit")
                        .Add("ErstelltAm", "ErstelltAm")
                        .Add("ErstelltVon", "ErstelltVon")
                        .Add("Gruppe", "Gruppe")
                        .Add("LfdNr", "LfdNr")
                        .Add("Bezeichnung", "Bezeichnung")
                    End With
                End If
                Return _DBColumnMapping
            End Get
        End Property
        Private Shared _DBColumnMapping As Dictionary(Of String, String) = Nothing

        Public Shared ReadOnly Property DBName As String
            Get
                Return "XEVDAVELGlobal"
            End Get
        End Property

        ''' <summary>
        ''' When empty, all mapped properties are used. Otherwise only listed names that are also
        ''' map keys enter the generated SQL and the parameter dictionary. Any add, remove or clear
        ''' resets the cached statements.
        ''' </summary>
        Public ReadOnly Property PropertiesFilter As ObservableCollection(Of String) = New ObservableCollection(Of String)

        Private ReadOnly Property SQLInsertString As String
            Get
                If String.IsNullOrEmpty(_SQLInsertString) = True Then
                    Dim sbSQL As New StringBuilder
                    Dim dicColumns As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key) = True Then
                            dicColumns.Add(kvp.Key,  kvp.Value)
                        End If
                    Next
                    ' RecordNr is never written by an insert, and Insert drops its parameter to
                    ' match. Remove does nothing if the filter already left it out.
                    dicColumns.Remove("RecordNr")
                    ' Keys and values come from the same dictionary, so the nth column lines up
                    ' with the nth parameter name.
                    Dim lstValues As List(Of String) = dicColumns.Values.ToList
                    Dim lstKeys As List(Of String) = dicColumns.Keys.ToList

                    sbSQL.Append("insert into " & Me.DA.GetTableName(DBName, TableName))
                    sbSQL.Append(" ([" & String.Join("], [", lstValues) & "])")
                    sbSQL.Append(" values (@" & String.Join(", @", lstKeys) & ")")

                    _SQLInsertString = sbSQL.ToString
                End If

                Return _SQLInsertString
            End Get
        End Property
        Private _SQLInsertString As String = ""

        ''' <summary>
        ''' Every column is aliased as TableAlias plus its key, e.g. ArtikLeist.[Nr] as
        ''' [ArtikLeistNr], which is the name CreateEntityFromDataReader looks up. RecordNr is kept
        ''' here, so reads return the key when the filter allows it.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                If String.IsNullOrEmpty(_SQLSelectString) = True Then
                    Dim sbSQL As New StringBuilder
                    Dim dicColumns As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In Me.DBColumnMapping
                        If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key) = True Then
                            dicColumns.Add(kvp.Key,  kvp.Value)
                        End If
                    Next
                    sbSQL.Append("select ")
                    For Each kvp As KeyValuePair(Of String, String) In dicColumns
                        ' The alias appears twice: as the table qualifier and as the prefix of the
                        ' result column name.
                        sbSQL.Append(TableAlias & ".[" & kvp.Value & "] as [" & TableAlias & kvp.Key & "], ")
                    Next
                    ' Drops the ", " left after the last column.
                    sbSQL.Remove(sbSQL.Length - 2, 2)
                    ' The alias declared here is the one that the where clauses passed to GetList
                    ' refer to.
                    sbSQL.Append(" from " & Me.DA.GetTableName(DBName, TableName) & " as " & TableAlias)

                    _SQLSelectString = sbSQL.ToString
                End If

                Return _SQLSelectString
            End Get
        End Property
        Private _SQLSelectString As String = ""

        ''' <summary>
        ''' Produces only "update &lt;table&gt; set ..." without a where clause. Update appends the
        ''' RecordNr condition on each call, so the cached text stays reusable.
        ''' </summary>
        Private ReadOnly Property SQLUpdateString As String
            Get
                If String.IsNullOrEmpty(_SQLUpdateString) = True Then
                    Dim sbSQL As New StringBuilder
                    Dim dicColumns As New Dictionary(Of String, String)
                    For Each kvp As KeyValuePair(Of String, String) In DBColumnMapping
                        If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains(kvp.Key) = True Then
                            dicColumns.Add(kvp.Key,  kvp.Value)
                        End If
                    Next
                    ' RecordNr is excluded from the set list, so an update never changes the key;
                    ' Update binds it separately for the where clause.
                    dicColumns.Remove("RecordNr")

                    sbSQL.Append("update " & Me.DA.GetTableName(DBName, TableName) & " set ")
                    For Each kvp As KeyValuePair(Of String, String) In dicColumns
                        sbSQL.Append("[" & kvp.Value & "]=@" & kvp.Key & ", ")
                    Next
                    ' Drops the ", " left after the last assignment.
                    sbSQL.Remove(sbSQL.Length - 2, 2)

                    _SQLUpdateString = sbSQL.ToString
                End If

                Return _SQLUpdateString
            End Get
        End Property
        Private _SQLUpdateString As String = ""

        ''' <summary>
        ''' Serves as the SQL alias and as the prefix of result column names. The select builder,
        ''' the where clauses and CreateEntityFromDataReader all read it, so they stay consistent.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return "ArtikLeist"
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "ArtikelLeistungen"
            End Get
        End Property
#End Region


#Region "Constructor"
        Public Sub New(pDA As DataAccess)
            MyBase.New()
            _DA = pDA
            ' Removing before adding keeps at most one subscription of this handler. On a fresh
            ' collection the removal has nothing to detach.
            RemoveHandler Me.PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
            AddHandler Me.PropertiesFilter.CollectionChanged, AddressOf Evt_PropertiesFilter_CollectionChanged
        End Sub

        ''' <summary>
        ''' Clears the caches after any filter change; the getters treat an empty string as "not
        ''' built" and regenerate the SQL from the new filter on next access.
        ''' </summary>
        Private Sub Evt_PropertiesFilter_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs)
            _SQLInsertString = String.Empty
            _SQLSelectString = String.Empty
            _SQLUpdateString = String.Empty
        End Sub
#End Region


#Region "Public Methods"
        ''' <summary>
        ''' Called by DataAccess.DBSelect for each row. It reads the row's field names and fills
        ''' each property only if a column named TableAlias plus that property exists. Properties
        ''' whose columns the filter left out of the select keep their default values. Being Shared,
        ''' it ignores PropertiesFilter and relies only on the aliases.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As XEvdaVelArtikelLeistung
            ' Names are taken in order from 0 to FieldCount-1, so a name's index in this list is
            ' its ordinal in the reader. IndexOf requires an exact, case-sensitive match.
            Dim lstColumns As New List(Of String)(Enumerable.Range(0, pDataReader.FieldCount).Select(Function(pintIndex As Integer) pDataReader.GetName(pintIndex)).ToList)
            Dim intOrdinal As Integer

            Dim tmpEntity As New XEvdaVelArtikelLeistung
            With tmpEntity
                intOrdinal = lstColumns.IndexOf(TableAlias & "RecordNr")
                If intOrdinal >= 0 Then .RecordNr = DataAccess.CInt(pDataReader(intOrdinal))
                intOrdinal = lstColumns.IndexOf(TableAlias & "FirmenNr")
                If intOrdinal >= 0 Then .FirmenNr = DataAccess.CInt(pDataReader(intOrdinal))
                intOrdinal = lstColumns.IndexOf(TableAlias & "PosArt")
                If intOrdinal >= 0 Then .PosArt = DataAccess.CStr(pDataReader(intOrdinal))
                intOrdinal = lstColumns.IndexOf(TableAlias & "Nr")
                If intOrdinal >= 0 Then .Nr = DataAccess.CStr(pDataReader(intOrdinal))
                intOrdinal = lstColumns.IndexOf(TableAlias & "Kurztext")
                If intOrdinal >= 0 Then .Kurztext = DataAccess.CStr(pDataReader(intOrdinal))
                intOrdinal = lstColumns.IndexOf(TableAlias & "Mengeneinheit")
                If intOrdinal >= 0 Then .Mengeneinheit = DataAccess.CStr(pDataReader(intOrdinal))
                intOrdinal = lstColumns.IndexOf(TableAlias & "ErstelltAm")
                If intOrdinal >= 0 Then .ErstelltAm = DataAccess.CDate(pDataReader(intOrdinal))
                intOrdinal = lstColumns.IndexOf(TableAlias & "ErstelltVon")
                If intOrdinal >= 0 Then .ErstelltVon = DataAccess.CStr(pDataReader(intOrdinal))
                intOrdinal = lstColumns.IndexOf(TableAlias & "Gruppe")
                If intOrdinal >= 0 Then .Gruppe = DataAccess.CStr(pDataReader(intOrdinal))
                intOrdinal = lstColumns.IndexOf(TableAlias & "LfdNr")
                If intOrdinal >= 0 Then .LfdNr = DataAccess.CInt(pDataReader(intOrdinal))
                intOrdinal = lstColumns.IndexOf(TableAlias & "Bezeichnung")
                If intOrdinal >= 0 Then .Bezeichnung = DataAccess.CStr(pDataReader(intOrdinal))
            End With
            Return tmpEntity
        End Function

        Private Function CreateParamsDictFromEntity(pEntity As XEvdaVelArtikelLeistung) As Dictionary(Of String, Object)
            Dim dicParams As New Dictionary(Of String, Object)
            With dicParams
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("RecordNr") = True Then .Add("RecordNr", pEntity.RecordNr)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("FirmenNr") = True Then .Add("FirmenNr", pEntity.FirmenNr)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("PosArt") = True Then .Add("PosArt", pEntity.PosArt)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Nr") = True Then .Add("Nr", pEntity.Nr)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Kurztext") = True Then .Add("Kurztext", pEntity.Kurztext)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Mengeneinheit") = True Then .Add("Mengeneinheit", pEntity.Mengeneinheit)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ErstelltAm") = True Then .Add("ErstelltAm", pEntity.ErstelltAm)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("ErstelltVon") = True Then .Add("ErstelltVon", pEntity.ErstelltVon)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Gruppe") = True Then .Add("Gruppe", pEntity.Gruppe)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("LfdNr") = True Then .Add("LfdNr", pEntity.LfdNr)
                If Me.PropertiesFilter.Count = 0 OrElse Me.PropertiesFilter.Contains("Bezeichnung") = True Then .Add("Bezeichnung", pEntity.Bezeichnung)
            End With

            Return dicParams
        End Function

        ''' <summary>
        ''' Uses neither the filter nor the cached SQL, so it always deletes by key. Errors are
        ''' returned in prefstrErrMsg rather than thrown.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)

                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first matching row, or Nothing when no row matches or the query fails. In
        ''' the failure case GetList has already set prefstrErrMsg.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As XEvdaVelArtikelLeistung
            Dim tmpEntity As XEvdaVelArtikelLeistung = Nothing
            prefstrErrMsg = ""

            Try
                Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)

                Dim lstEntities As List(Of XEvdaVelArtikelLeistung) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lstEntities.Count > 0 Then tmpEntity = lstEntities(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return tmpEntity
        End Function
        Public Function GetByUniqueColumns(pintFirmenNr As Integer, pstrPosArt As String, pstrNr As String, ByRef prefstrErrMsg As String) As XEvdaVelArtikelLeistung
            Dim tmpEntity As XEvdaVelArtikelLeistung = Nothing
            prefstrErrMsg = ""

            Try
                Dim strAddSQL As String = "where (" & TableAlias & ".[FirmenNr] = @FirmenNr" _
                                        & If(pintFirmenNr = 0, " or " & TableAlias & ".[FirmenNr] is null)", ")")
                strAddSQL &= " and (" & TableAlias & ".[PosArt] = @PosArt" _
                                    & If(String.IsNullOrEmpty(pstrPosArt) = True, " or " & TableAlias & ".[PosArt] is null)", ")")
                strAddSQL &= " and (" & TableAlias & ".[Nr] = @Nr" _
                                    & If(String.IsNullOrEmpty(pstrNr) = True, " or " & TableAlias & ".[Nr] is null)", ")")
                ' Values are always bound, even when the NULL alternative is added, so every @name
                ' in the clause has a parameter.
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("FirmenNr", pintFirmenNr)
                dicParams.Add("PosArt", pstrPosArt)
                dicParams.Add("Nr", pstrNr)

                Dim lstEntities As List(Of XEvdaVelArtikelLeistung) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lstEntities.Count > 0 Then tmpEntity = lstEntities(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return tmpEntity
        End Function

        ''' <summary>
        ''' Joins the cached select and pstrAddSQL with a space; an empty pstrAddSQL selects all
        ''' rows. On failure it returns an empty list rather than Nothing, so callers can safely
        ''' test Count.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of XEvdaVelArtikelLeistung)
            Dim lstEntities As New List(Of XEvdaVelArtikelLeistung)
            prefstrErrMsg = ""

            Try
                Dim strSQL As String = Me.SQLSelectString & " " & pstrAddSQL
                ' OfType keeps only results of the entity type from what DBSelect returns, and
                ' ToList materializes them into a new list.
                lstEntities = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of XEvdaVelArtikelLeistung).ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try

            Return lstEntities
        End Function

        ''' <summary>
        ''' Loads every row, with no where clause and no parameters.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of XEvdaVelArtikelLeistung)
            Dim lstEntities As List(Of XEvdaVelArtikelLeistung) = GetList("", Nothing, prefstrErrMsg)
            Return lstEntities
        End Function

        ''' <summary>
        ''' Applies the same NULL widening as GetByUniqueColumns: FirmenNr 0 or an empty PosArt also
        ''' matches NULL in that column.
        ''' </summary>
        Public Function GetListByFirmenNrPosArt(pintFirmenNr As Integer, pstrPosArt As String, ByRef prefstrErrMsg As String) As List(Of XEvdaVelArtikelLeistung)
            prefstrErrMsg = ""

            Try
                Dim strAddSQL As String = "where (" & TableAlias & ".[FirmenNr] = @FirmenNr" _
                                        & If(pintFirmenNr = 0, " or " & TableAlias & ".[FirmenNr] is null)", ")")
                strAddSQL &= " and (" & TableAlias & ".[PosArt] = @PosArt" _
                                        & If(String.IsNullOrEmpty(pstrPosArt) = True, " or " & TableAlias & ".[PosArt] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("FirmenNr", pintFirmenNr)
                dicParams.Add("PosArt", pstrPosArt)

                ' GetList catches its own query errors and sets the message. This catch only
                ' covers building the clause and parameters.
                Return GetList(strAddSQL, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of XEvdaVelArtikelLeistung)
            End Try
        End Function
        ''' <summary>
        ''' Extends GetListByFirmenNrPosArt with a Gruppe criterion, which also matches NULL when
        ''' pstrGruppe is empty.
        ''' </summary>
        Public Function GetListByFirmenNrPosArtGruppe(pintFirmenNr As Integer, pstrPosArt As String, pstrGruppe As String, ByRef prefstrErrMsg As String) As List(Of XEvdaVelArtikelLeistung)
            prefstrErrMsg = ""

            Try
                Dim strAddSQL As String = "where (" & TableAlias & ".[FirmenNr] = @FirmenNr" _
                                        & If(pintFirmenNr = 0, " or " & TableAlias & ".[FirmenNr] is null)", ")")
                strAddSQL &= " and (" & TableAlias & ".[PosArt] = @PosArt" _
                                        & If(String.IsNullOrEmpty(pstrPosArt) = True, " or " & TableAlias & ".[PosArt] is null)", ")")
                strAddSQL &= " and (" & TableAlias & ".[Gruppe] = @Gruppe" _
                                        & If(String.IsNullOrEmpty(pstrGruppe) = True, " or " & TableAlias & ".[Gruppe] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("FirmenNr", pintFirmenNr)
                dicParams.Add("PosArt", pstrPosArt)
                dicParams.Add("Gruppe", pstrGruppe)

                Return GetList(strAddSQL, dicParams, prefstrErrMsg)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
                Return New List(Of XEvdaVelArtikelLeistung)
            End Try
        End Function

        ''' <summary>
        ''' The new row's RecordNr is not read back, so pEntity.RecordNr is unchanged after the
        ''' call.
        ''' </summary>
        Public Sub Insert(pEntity As XEvdaVelArtikelLeistung, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = Me.SQLInsertString
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' The insert statement has no @RecordNr, so the parameter is dropped to match its
                ' placeholders.
                dicParams.Remove("RecordNr")

                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
        Public Sub Update(pEntity As XEvdaVelArtikelLeistung, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = Me.SQLUpdateString
                ' The where clause is appended to a local copy, so the cached set list is not
                ' changed.
                strSQL &= " where [RecordNr] = @RecordNr"
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                dicParams.Remove("RecordNr")
                ' The filtered values are copied into a new dictionary, and RecordNr is then added
                ' from the entity. This way the where clause always has its key, even when the
                ' filter excludes RecordNr.
                Dim dicUpdateParams As New Dictionary(Of String, Object)
                dicParams.ToList.ForEach(Sub(kvp) dicUpdateParams.Add(kvp.Key,kvp.Value))
                dicUpdateParams.Add("RecordNr", pEntity.RecordNr)

                DA.DBNonQuery(DBName, strSQL, dicUpdateParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            End Try
        End Sub
#End Region


    End Class

End Namespace
