' Reads and writes rows of one database table through a DataAccess object, mapping each row to and
' from a Tätigkeit entity. The SQL text for select, insert and update is built from the shared
' DBColumns list on first use and then cached. CreateParamsDictFromEntity and
' CreateEntityFromDataReader must cover the same columns under the same names. Every lookup goes
' through the private GetList, which appends the caller's where clause to the select text and
' turns each row into an entity. The CRUD methods catch exceptions and return them as text in the
' ByRef error string, which each call first resets to empty.
Option Explicit On
Option Strict On

Imports Common.VB.Classes

Namespace Classes.Repositories
Public Class TätigkeitenRepository
#Region "Constructor"
    ''' <summary>
    ''' The stored DataAccess runs every statement and also supplies the physical table name when
    ''' the cached SQL strings are first built.
    ''' </summary>
    Public Sub New(pDA As DataAccess)
        _DA = pDA
    End Sub
#End Region

#Region "Properties"
    Private ReadOnly Property DA As DataAccess

#End Region

#Region "CRUD"

#Region "Create"

    Public Sub Insert(pEntity As Entities.Tätigkeit, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""

        Try
            Dim strSQL As String
            Dim dicParams As Dictionary(Of String, Object)

            strSQL = SQLInsertString
            dicParams = CreateParamsDictFromEntity(pEntity)
            ' RecordNr is dropped because SQLInsertString leaves that column out, so the parameter
            ' names line up with the @names in the values list.
            dicParams.Remove("RecordNr")

            ' pEntity is not changed here, so its RecordNr is not filled in after the insert.
            DA.DBNonQuery(DBName, strSQL, dicParams)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try

    End Sub

#End Region

#Region "Read"

#Region "PK"
    Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Entities.Tätigkeit
        Dim res As Entities.Tätigkeit = Nothing
        prefstrErrMsg = ""

        Try
            Dim strAddSQL As String
            Dim dicParams As Dictionary(Of String, Object)
            Dim lst As List(Of Entities.Tätigkeit)

            ' The select text aliases the table as TableAlias, so the filter must use the alias
            ' too, for example "where TatTätigk.[RecordNr] = @RecordNr".
            strAddSQL = "where " & TableAlias & ".[RecordNr] = @RecordNr"
            dicParams = New Dictionary(Of String, Object)
            dicParams.Add("RecordNr", pintRecordNr)
            ' On failure GetList fills prefstrErrMsg and returns an empty list, so res stays
            ' Nothing. Callers must check the error string to tell "not found" from "failed".
            lst = GetList(strAddSQL, dicParams, prefstrErrMsg)
            If lst.Count > 0 Then res = lst(0)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try

        Return res
    End Function

#End Region

#Region "UK"
    Public Function GetByKeyColumns(pstrKundenNr As String, pstrKundenArt As String, pdatDatum As Date?, pdatUhrzeit As Date?, pstrTitel As String, pstrTätigkeit As String, pstrReparaturNr As String, pstrProjektNr As String, pstrDateiName As String, ByRef prefstrErrMsg As String) As Entities.Tätigkeit
        Dim res As Entities.Tätigkeit = Nothing
        prefstrErrMsg = ""

        Try
            Dim strAddSQL As String
            Dim dicParams As Dictionary(Of String, Object)
            Dim lst As List(Of Entities.Tätigkeit)

            strAddSQL = "where (" & TableAlias & ".[KundenNr] = @KundenNr" & If(String.IsNullOrEmpty(pstrKundenNr), " or " & TableAlias & ".[KundenNr] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[KundenArt] = @KundenArt" & If(String.IsNullOrEmpty(pstrKundenArt), " or " & TableAlias & ".[KundenArt] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[Datum] = @Datum" & If(IsNothing(pdatDatum), " or " & TableAlias & ".[Datum] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[Uhrzeit] = @Uhrzeit" & If(IsNothing(pdatUhrzeit), " or " & TableAlias & ".[Uhrzeit] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[Titel] = @Titel" & If(String.IsNullOrEmpty(pstrTitel), " or " & TableAlias & ".[Titel] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[Tätigkeit] = @Tätigkeit" & If(String.IsNullOrEmpty(pstrTätigkeit), " or " & TableAlias & ".[Tätigkeit] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[ReparaturNr] = @ReparaturNr" & If(String.IsNullOrEmpty(pstrReparaturNr), " or " & TableAlias & ".[ReparaturNr] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[ProjektNr] = @ProjektNr" & If(String.IsNullOrEmpty(pstrProjektNr), " or " & TableAlias & ".[ProjektNr] is null)", ")")
            strAddSQL &= " and (" & TableAlias & ".[DateiName] = @DateiName" & If(String.IsNullOrEmpty(pstrDateiName), " or " & TableAlias & ".[DateiName] is null)", ")")
            dicParams = New Dictionary(Of String, Object)
            dicParams.Add("KundenNr", pstrKundenNr)
            dicParams.Add("KundenArt", pstrKundenArt)
            dicParams.Add("Datum", pdatDatum)
            dicParams.Add("Uhrzeit", pdatUhrzeit)
            dicParams.Add("Titel", pstrTitel)
            dicParams.Add("Tätigkeit", pstrTätigkeit)
            dicParams.Add("ReparaturNr", pstrReparaturNr)
            dicParams.Add("ProjektNr", pstrProjektNr)
            dicParams.Add("DateiName", pstrDateiName)
            lst = GetList(strAddSQL, dicParams, prefstrErrMsg)
            ' There is no order by, so if several rows match, the first one the database returns
            ' wins.
            If lst.Count > 0 Then res = lst(0)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try

        Return res
    End Function

#End Region


#End Region

#Region "Details"

#Region "Parent"
#End Region

#Region "Childs"
#End Region

#End Region

#Region "Update"
    Public Sub Update(pEntity As Entities.Tätigkeit, ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""
        Try
            Dim strSQL As String
            Dim dicParams As Dictionary(Of String, Object)

            strSQL = SQLUpdateString
            ' Unlike the select filter, this where clause uses the bare column name, because the
            ' update text names the table directly with no alias.
            strSQL &= " where [RecordNr] = @RecordNr"
            dicParams = CreateParamsDictFromEntity(pEntity)
            dicParams.Remove("RecordNr")
            ' The copy ends up with the same keys as the entity dictionary, but with RecordNr
            ' moved after the parameters named in the set list.
            Dim pdicColsForUpd As New Dictionary(Of String, Object)
            dicParams.ToList.ForEach(Sub(kvp) pdicColsForUpd.Add(kvp.Key, kvp.Value))
            pdicColsForUpd.Add("RecordNr", pEntity.RecordNr)

            DA.DBNonQuery(DBName, strSQL, pdicColsForUpd)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub
#End Region

#Region "Delete"

    Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""
        Try
            Dim strSQL As String
            Dim dicParams As Dictionary(Of String, Object)

            ' No alias is needed here. The table name is resolved through DA on every call rather
            ' than being cached.
            strSQL = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
            dicParams = New Dictionary(Of String, Object)
            dicParams.Add("RecordNr", pintRecordNr)

            DA.DBNonQuery(DBName, strSQL, dicParams)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try
    End Sub

#End Region

#End Region

#Region "Helpers"
    Private Function CreateParamsDictFromEntity(pEntity As Entities.Tätigkeit) As Dictionary(Of String, Object)
        Dim dic As New Dictionary(Of String, Object)
        dic.Add("RecordNr", pEntity.RecordNr)
        dic.Add("KundenNr", pEntity.KundenNr)
        dic.Add("KundenArt", pEntity.KundenArt)
        dic.Add("KundenAdr", pEntity.KundenAdr)
        dic.Add("Datum", pEntity.Datum)
        dic.Add("Uhrzeit", pEntity.Uhrzeit)
        dic.Add("Titel", pEntity.Titel)
        dic.Add("Tätigkeit", pEntity.Tätigkeit)
        dic.Add("ReparaturNr", pEntity.ReparaturNr)
        dic.Add("ReparaturSuchwort", pEntity.ReparaturSuchwort)
        dic.Add("ProjektNr", pEntity.ProjektNr)
        dic.Add("ProjektSuchwort", pEntity.ProjektSuchwort)
        dic.Add("BaustellenNr", pEntity.BaustellenNr)
        dic.Add("BaustellenSuchwort", pEntity.BaustellenSuchwort)
        dic.Add("BaustellenAdr", pEntity.BaustellenAdr)
        dic.Add("AnsprechNr", pEntity.AnsprechNr)
        dic.Add("AnsprechName", pEntity.AnsprechName)
        dic.Add("AnsprechAbteilung", pEntity.AnsprechAbteilung)
        dic.Add("Mitarbeiter", pEntity.Mitarbeiter)
        dic.Add("LfdNr", pEntity.LfdNr)
        dic.Add("DateiName", pEntity.DateiName)
        dic.Add("RecordNrVorUmstellung", pEntity.RecordNrVorUmstellung)
        dic.Add("DateiNameAlt", pEntity.DateiNameAlt)
        dic.Add("Direktdruck", pEntity.Direktdruck)
        dic.Add("DokuQuelle", pEntity.DokuQuelle)
        dic.Add("KeinZeitstempel", pEntity.KeinZeitstempel)
        Return dic
    End Function

    ''' <summary>
    ''' pstrAddSQL is appended after a single space, so an empty string returns every row. DBSelect
    ''' calls CreateEntityFromDataReader for each row, and OfType keeps only the Tätigkeit results.
    ''' res is created before the Try, so a failure returns an empty list rather than Nothing.
    ''' </summary>
    Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Entities.Tätigkeit)
        Dim res As New List(Of Entities.Tätigkeit)
        prefstrErrMsg = ""

        Try
            Dim strAddSQL As String

            strAddSQL = SQLSelectString & " " & pstrAddSQL
            res = DA.DBSelect(DBName, strAddSQL, pdicParams,
                AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Entities.Tätigkeit).ToList()

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Returns all rows unfiltered and unsorted, with Nothing as the parameter dictionary.
    ''' </summary>
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Entities.Tätigkeit)
        Dim res As List(Of Entities.Tätigkeit)

        res = GetList("", Nothing, prefstrErrMsg)

        Return res
    End Function

#End Region


#Region "CentralRepositoryInterfaceImplementation"

#Region "Properties"
    ''' <summary>
    ''' DBName and TableName are passed together to every DA call and also form TableAlias.
    ''' </summary>
    Public Shared ReadOnly Property DBName As String
        Get
            Return "Tat"
        End Get
    End Property

    Public Shared ReadOnly Property TableName As String
        Get
            Return "Tätigkeiten"
        End Get
    End Property

    Friend Shared ReadOnly Property TableAlias As String
        Get
            ' Left returns the whole string when it is shorter than six characters. For example,
            ' "Tat" & "Tätigk" gives "TatTätigk", which serves as both the table alias and the
            ' prefix of every column alias.
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property

    ''' <summary>
    ''' The Static local belongs to this instance member, so each repository builds the text once
    ''' and then keeps it. The table name from DA is therefore fixed at first use.
    ''' </summary>
    Private ReadOnly Property SQLSelectString As String
        Get
            Static _SQLSelectString As String = ""
            Dim sb As System.Text.StringBuilder

            If String.IsNullOrEmpty(_SQLSelectString) Then
                sb = New System.Text.StringBuilder
                sb.Append("select ")
                DBColumns.ForEach(Sub(strCol As String)
                                      ' Aliasing each column as alias plus column name, for
                                      ' example [TatTätigkRecordNr], is what
                                      ' CreateEntityFromDataReader looks up.
                                      sb.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], ")
                                  End Sub)
                ' Trims the trailing ", " left by the last column.
                sb.Remove(sb.Length - 2, 2)
                sb.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                _SQLSelectString = sb.ToString
            End If

            Return _SQLSelectString
        End Get
    End Property

    ''' <summary>
    ''' Holds only the set list. Update appends the where clause itself.
    ''' </summary>
    Private ReadOnly Property SQLUpdateString As String
        Get
            Static _SQLUpdateString As String = ""
            Dim sb As System.Text.StringBuilder
            Dim res As String

            If String.IsNullOrEmpty(_SQLUpdateString) Then
                sb = New System.Text.StringBuilder
                ' DBColumns returns the one shared list, so removing RecordNr from it directly
                ' would drop that column from the select text and break the reader mapping; the
                ' copy prevents this.
                Dim _DBColumns As New List(Of String)
                _DBColumns.AddRange(DBColumns)
                _DBColumns.Remove("RecordNr")
                sb.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                _DBColumns.ForEach(
                    Sub(strColName As String)
                        ' Spaces and hyphens in a column name become underscores in its parameter
                        ' name. No current column contains either, so each parameter name equals
                        ' its dictionary key.
                        sb.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                    End Sub)
                sb.Remove(sb.Length - 2, 2)
                res = sb.ToString
                _SQLUpdateString = res
            End If

            Return _SQLUpdateString
        End Get
    End Property

    Private ReadOnly Property SQLInsertString As String
        Get
            Static _SQLInsertString As String = ""
            Dim lstParamNames As List(Of String)
            Dim lstColumnNames As List(Of String)
            Dim sb As System.Text.StringBuilder

            If String.IsNullOrEmpty(_SQLInsertString) Then
                lstParamNames = New List(Of String)
                lstColumnNames = New List(Of String)
                lstColumnNames.AddRange(DBColumns)
                lstColumnNames.Remove("RecordNr")
                lstColumnNames.ForEach(Sub(col) lstParamNames.Add(col.Replace(" ", "_").Replace("-", "_")))
                sb = New System.Text.StringBuilder
                sb.Append("insert into " & DA.GetTableName(DBName, TableName))
                sb.Append(" ([" & String.Join("], [", lstColumnNames) & "])")
                sb.Append(" values (@" & String.Join(", @", lstParamNames) & ")")
                _SQLInsertString = sb.ToString
            End If

            Return _SQLInsertString
        End Get
    End Property

    ''' <summary>
    ''' Built once and shared by all instances, with the same List object returned every time. Its
    ''' order sets the column order in the select, insert and update texts.
    ''' </summary>
    Public Shared ReadOnly Property DBColumns As List(Of String)
        Get
            Static res As List(Of String) = Nothing

            If IsNothing(res) Then
                res = New List(Of String)
                With res
                    .Add("RecordNr")
                    .Add("KundenNr")
                    .Add("KundenArt")
                    .Add("KundenAdr")
                    .Add("Datum")
                    .Add("Uhrzeit")
                    .Add("Titel")
                    .Add("Tätigkeit")
                    .Add("ReparaturNr")
                    .Add("ReparaturSuchwort")
                    .Add("ProjektNr")
                    .Add("ProjektSuchwort")
                    .Add("BaustellenNr")
                    .Add("BaustellenSuchwort")
                    .Add("BaustellenAdr")
                    .Add("AnsprechNr")
                    .Add("AnsprechName")
                    .Add("AnsprechAbteilung")
                    .Add("Mitarbeiter")
                    .Add("LfdNr")
                    .Add("DateiName")
                    .Add("RecordNrVorUmstellung")
                    .Add("DateiNameAlt")
                    .Add("Direktdruck")
                    .Add("DokuQuelle")
                    .Add("KeinZeitstempel")
                End With
            End If

            Return res
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Reads fields by their aliased names, so the reader must come from a query built on
    ''' SQLSelectString. BaustellenNr, AnsprechNr, LfdNr and RecordNrVorUmstellung are read as
    ''' integers, while the other "Nr" columns are read as strings.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Entities.Tätigkeit
        Dim res As New Entities.Tätigkeit

        res.RecordNr = DataAccess.CInt(pDataReader(TableAlias & "RecordNr"))
        res.KundenNr = DataAccess.CStr(pDataReader(TableAlias & "KundenNr"))
        res.KundenArt = DataAccess.CStr(pDataReader(TableAlias & "KundenArt"))
        res.KundenAdr = DataAccess.CStr(pDataReader(TableAlias & "KundenAdr"))
        res.Datum = DataAccess.CDate(pDataReader(TableAlias & "Datum"))
        res.Uhrzeit = DataAccess.CDate(pDataReader(TableAlias & "Uhrzeit"))
        res.Titel = DataAccess.CStr(pDataReader(TableAlias & "Titel"))
        res.Tätigkeit = DataAccess.CStr(pDataReader(TableAlias & "Tätigkeit"))
        res.ReparaturNr = DataAccess.CStr(pDataReader(TableAlias & "ReparaturNr"))
        res.ReparaturSuchwort = DataAccess.CStr(pDataReader(TableAlias & "ReparaturSuchwort"))
        res.ProjektNr = DataAccess.CStr(pDataReader(TableAlias & "ProjektNr"))
        res.ProjektSuchwort = DataAccess.CStr(pDataReader(TableAlias & "ProjektSuchwort"))
        res.BaustellenNr = DataAccess.CInt(pDataReader(TableAlias & "BaustellenNr"))
        res.BaustellenSuchwort = DataAccess.CStr(pDataReader(TableAlias & "BaustellenSuchwort"))
        res.BaustellenAdr = DataAccess.CStr(pDataReader(TableAlias & "BaustellenAdr"))
        res.AnsprechNr = DataAccess.CInt(pDataReader(TableAlias & "AnsprechNr"))
        res.AnsprechName = DataAccess.CStr(pDataReader(TableAlias & "AnsprechName"))
        res.AnsprechAbteilung = DataAccess.CStr(pDataReader(TableAlias & "AnsprechAbteilung"))
        res.Mitarbeiter = DataAccess.CStr(pDataReader(TableAlias & "Mitarbeiter"))
        res.LfdNr = DataAccess.CInt(pDataReader(TableAlias & "LfdNr"))
        res.DateiName = DataAccess.CStr(pDataReader(TableAlias & "DateiName"))
        res.RecordNrVorUmstellung = DataAccess.CInt(pDataReader(TableAlias & "RecordNrVorUmstellung"))
        res.DateiNameAlt = DataAccess.CStr(pDataReader(TableAlias & "DateiNameAlt"))
        res.Direktdruck = DataAccess.CBool(pDataReader(TableAlias & "Direktdruck"))
        res.DokuQuelle = DataAccess.CStr(pDataReader(TableAlias & "DokuQuelle"))
        res.KeinZeitstempel = DataAccess.CBool(pDataReader(TableAlias & "KeinZeitstempel"))

        Return res
    End Function
#End Region

#End Region

End Class
End Namespace
