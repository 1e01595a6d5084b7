' Reads and writes ArchivKategorie records in the ArchivKategorien table of the Velvelor database
' through DataAccess. All SQL is built from the DBColumns list. The select string gives each
' column an alias with the TableAlias prefix, which CreateEntityFromDataReader reads back, and the
' insert and update strings use one parameter per column, filled by CreateParamsDictFromEntity.
' KategorieNr acts as the key for Update, Delete and GetByKategorieNr, and an empty key also
' matches rows whose KategorieNr is null. Public methods report errors as text in the ByRef
' message instead of throwing.
Option Strict On
Option Explicit On
Option Infer Off

Imports Classes.Entities
Imports Common.VB.Classes

Namespace Classes.Repositories
Public Class ArchivKategorieRepository


    Public Shared ReadOnly Property DBName As String
        Get
            Return "Velvelor"
        End Get
    End Property

    Public Shared ReadOnly Property TableName As String
        Get
            Return "ArchivKategorien"
        End Get
    End Property

    Friend Shared ReadOnly Property TableAlias As String
        Get
            ' Joins the first six characters of each name, here "VelvelorArchiv". It is both the
            ' table alias and the prefix of every column alias, so the select string and
            ' CreateEntityFromDataReader must use the same value.
            Return Strings.Left(DBName, 6) & Strings.Left(TableName, 6)
        End Get
    End Property

    ''' <summary>
    ''' The list is built once and shared by all instances. Its names drive the select, insert and
    ''' update strings, so a new column must also be added to CreateParamsDictFromEntity and
    ''' CreateEntityFromDataReader.
    ''' </summary>
    Public Shared ReadOnly Property DBColumns As List(Of String)
        Get
            Static _list As List(Of String) = Nothing
            If IsNothing(_list) Then
                _list = New List(Of String)
                With _list
                    .Add("Bezeichnung")
                    .Add("IconPath")
                    .Add("Reihenfolge")
                    .Add("Typ")
                    .Add("KategorieNr")
                    .Add("Ausblenden")
                    .Add("Dateiordner")
                    .Add("SortierungBarcodeDrucken")
                End With
            End If
            Return _list
        End Get
    End Property

    Private _DA As DataAccess
    Private ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    Public Sub New(pDA As DataAccess)
        _DA = pDA
    End Sub

    ''' <summary>
    ''' The keys must equal the parameter names that the insert and update strings derive from
    ''' DBColumns. Update also relies on the KategorieNr entry for its where clause.
    ''' </summary>
    Private Function CreateParamsDictFromEntity(pEntity As ArchivKategorie) As Dictionary(Of String, Object)
        Dim _dicParams As New Dictionary(Of String, Object)
        _dicParams.Add("Bezeichnung", pEntity.Bezeichnung)
        _dicParams.Add("IconPath", pEntity.IconPath)
        _dicParams.Add("Reihenfolge", pEntity.Reihenfolge)
        _dicParams.Add("Typ", pEntity.Typ)
        _dicParams.Add("KategorieNr", pEntity.KategorieNr)
        _dicParams.Add("Ausblenden", pEntity.Ausblenden)
        _dicParams.Add("Dateiordner", pEntity.Dateiordner)
        _dicParams.Add("SortierungBarcodeDrucken", pEntity.SortierungBarcodeDrucken)

        Return _dicParams
    End Function

    ''' <summary>
    ''' Reads columns by the alias-prefixed names from SQLSelectString, so it works only on readers
    ''' produced by that select.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As ArchivKategorie
        Dim _item As New ArchivKategorie
        _item.Bezeichnung = DataAccess.CStr(pDataReader(TableAlias & "Bezeichnung"))
        _item.IconPath = DataAccess.CStr(pDataReader(TableAlias & "IconPath"))
        _item.Reihenfolge = DataAccess.CInt(pDataReader(TableAlias & "Reihenfolge"))
        _item.Typ = DataAccess.CStr(pDataReader(TableAlias & "Typ"))
        _item.KategorieNr = DataAccess.CStr(pDataReader(TableAlias & "KategorieNr"))
        _item.Ausblenden = DataAccess.CBool(pDataReader(TableAlias & "Ausblenden"))
        _item.Dateiordner = DataAccess.CStr(pDataReader(TableAlias & "Dateiordner"))
        _item.SortierungBarcodeDrucken = DataAccess.CInt(pDataReader(TableAlias & "SortierungBarcodeDrucken"))
        Return _item
    End Function

    Private ReadOnly Property SQLSelectString As String
        Get
            ' The string is cached per repository instance in a Static local. The table name from
            ' DataAccess is fetched on the first call and not looked up again.
            Static _sql As String = ""
            If String.IsNullOrEmpty(_sql) Then
                Dim sb As New System.Text.StringBuilder
                sb.Append("select ")
                DBColumns.ForEach(Sub(strCol As String)
                                      ' Each column becomes, for example, VelvelorArchiv.[Typ] as
                                      ' [VelvelorArchivTyp], followed by a comma and a space.
                                      sb.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], ")
                                  End Sub)

                ' Removes the trailing comma and space left after the last column.
                sb.Remove(sb.Length - 2, 2)
                sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                _sql = sb.ToString

            End If
            Return _sql
        End Get
    End Property

    Private ReadOnly Property SQLInsertString As String
        Get
            Static _sqlCommand As String = ""
            If String.IsNullOrEmpty(_sqlCommand) Then

                Dim sbCommand As New System.Text.StringBuilder

                Dim lstColumns As New List(Of String)
                lstColumns.AddRange(DBColumns)

                Dim lstParams2 As New List(Of String)
                lstColumns.ForEach(Sub(col As String)
                                       ' Parameter names replace blanks and hyphens with
                                       ' underscores. The current column names contain neither, so
                                       ' the parameter names equal the dictionary keys.
                                       lstParams2.Add(col.Replace(" ", "_").Replace("-", "_"))
                                   End Sub)

                sbCommand.Append("insert into " & DA.GetTableName(DBName, TableName))
                sbCommand.Append(" ([" & String.Join("], [", lstColumns) & "])")
                sbCommand.Append(" values (@" & String.Join(", @", lstParams2) & ")")

                _sqlCommand = sbCommand.ToString
            End If
            Return _sqlCommand
        End Get
    End Property

    Private ReadOnly Property SQLUpdateString As String
        Get
            Static _sqlCommand As String = ""

            If String.IsNullOrEmpty(_sqlCommand) Then
                Dim sbCommand As New System.Text.StringBuilder

                Dim lstColumns As New List(Of String)
                lstColumns.AddRange(DBColumns)

                sbCommand.Append("update " & DA.GetTableName(DBName, TableName) & " set ")

                ' Sets every column, KategorieNr included. Update matches on the same parameter,
                ' so an update cannot change an entity's KategorieNr.
                lstColumns.ForEach(Sub(strColName) sbCommand.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", "))
                sbCommand.Remove(sbCommand.Length - 2, 2)

                _sqlCommand = sbCommand.ToString
            End If
            Return _sqlCommand
        End Get
    End Property

    Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of ArchivKategorie)
        Dim _list As New List(Of ArchivKategorie)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
            ' DBSelect maps each row through CreateEntityFromDataReader, and OfType keeps only the
            ' ArchivKategorie items. On failure the list stays empty.
            _list = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf ArchivKategorieRepository.CreateEntityFromDataReader).OfType(Of ArchivKategorie)().ToList

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try

        Return _list
    End Function

    Public Sub Insert(pEntity As ArchivKategorie, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLInsertString
            Dim _dic As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            DA.DBNonQuery(DBName, strSQL, _dic)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    Public Sub Update(pEntity As ArchivKategorie, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            Dim strSQL As String = SQLUpdateString
            ' With an empty or null key the clause becomes "where ([KategorieNr] = @KategorieNr or
            ' [KategorieNr] is null)", so null keys also match. Without this where clause the
            ' update string would change every row.
            strSQL &= " where ([KategorieNr] = @KategorieNr" & If(String.IsNullOrEmpty(pEntity.KategorieNr), " or [KategorieNr] is null)", ")")
            Dim _dic As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            DA.DBNonQuery(DBName, strSQL, _dic)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of ArchivKategorie)
        Return GetList("", Nothing, prefstrErrMsg)

    End Function
    Public Sub Delete(pstrKategorieNr As String, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            ' Uses the same key rule as Update, so an empty or missing key also deletes rows whose
            ' KategorieNr is null.
            Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) & " where ([KategorieNr] = @KategorieNr" & If(String.IsNullOrEmpty(pstrKategorieNr), " or [KategorieNr] is null)", ")")
            Dim _dic As New Dictionary(Of String, Object)
            _dic.Add("KategorieNr", pstrKategorieNr)
            DA.DBNonQuery(DBName, strSQL, _dic)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

    Public Function GetByKategorieNr(pstrKategorieNr As String, ByRef prefstrErrMsg As String) As ArchivKategorie
        Dim entity As ArchivKategorie = Nothing
        prefstrErrMsg = ""
        Try
            ' The where clause uses the table alias because the select string names the table by
            ' it. When several rows match, only the first is returned, and when none match the
            ' result is Nothing.
            Dim strAddSQL As String = "where (" & TableAlias & ".[KategorieNr] = @KategorieNr" & If(String.IsNullOrEmpty(pstrKategorieNr), " or " & TableAlias & ".[KategorieNr] is null)", ")")
            Dim _dic As New Dictionary(Of String, Object)
            _dic.Add("KategorieNr", pstrKategorieNr)
            ' GetList catches its own errors, so a failed query comes back as an empty list with
            ' prefstrErrMsg set, and this method then returns Nothing.
            Dim _list As List(Of ArchivKategorie) = GetList(strAddSQL, _dic, prefstrErrMsg)
            If _list.Count > 0 Then
                entity = _list(0)
            End If
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
        Return entity
    End Function

End Class
End Namespace
