' Reads and writes rows of the Firmen database's MWSt table through the DataAccess object passed
' to the constructor. The shared column list drives the cached insert, select and update SQL, so a
' column added there reaches all three statements. The entity-to-parameter and reader-to-entity
' mappings list each column by hand and must be kept in step with that list. Every public
' operation catches exceptions and reports them through a ByRef error message, set to an empty
' string first, instead of throwing.
Namespace Classes
''' <summary>
''' DB-Table Firmen
''' </summary>
Public Class FirmenMWStRepository

    Private ReadOnly Property DA As Common.VB.Classes.DataAccess
    Public Shared ReadOnly Property DBColumns As List(Of String)
        Get
            ' Because the property is Shared, this Static local is one list for all callers; it is
            ' built on first access and the same mutable instance is returned afterwards.
            Static result As List(Of String) = Nothing
            If IsNothing(result) Then
                result = New List(Of String)
                With result
                    .Add("Nummer")
                    .Add("MWSt")
                    .Add("FKonto")
                    .Add("VKonto")
                    .Add("SKonto")
                    .Add("EKonto")
                    .Add("MinKonto")
                    .Add("TRKonto")
                    .Add("SRKonto")
                End With
            End If
            Return result
        End Get
    End Property
    Public Shared ReadOnly Property DBName As String
        Get
            Return "Firmen"
        End Get
    End Property
    Private ReadOnly Property SQLInsertString As String
        Get
            ' Static locals in an instance member are kept per instance, so each repository builds
            ' this string once and then reuses it.
            Static result As String = ""
            If String.IsNullOrEmpty(result) Then
                Dim cols As New List(Of String)
                cols.AddRange(DBColumns)
                Dim params As New List(Of String)
                cols.ForEach(Sub(col As String)
                                 ' Parameter names are column names with spaces and hyphens turned
                                 ' into underscores; for the current columns they are unchanged,
                                 ' which is why the keys written by CreateParamsDictFromEntity
                                 ' match them.
                                 params.Add(col.Replace(" ", "_").Replace("-", "_"))
                             End Sub)

                Dim sql As New System.Text.StringBuilder
                sql.Append("insert into " & DA.GetTableName(DBName, TableName))
                sql.Append(" ([" & String.Join("], [", cols) & "])")
                sql.Append(" values (@" & String.Join(", @", params) & ")")
                result = sql.ToString

            End If
            Return result
        End Get
    End Property
    Private ReadOnly Property SQLSelectString As String
        Get
            Static result As String = ""
            If String.IsNullOrEmpty(result) Then
                Dim sql As New Text.StringBuilder
                sql.Append("select ")
                DBColumns.ForEach(Sub(strCol As String)
                                      ' Each column is selected as alias.[col] and renamed to
                                      ' alias plus column, e.g. FirmenMWSt.[MWSt] as
                                      ' [FirmenMWStMWSt]; CreateEntityFromDataReader reads exactly
                                      ' these names.
                                      sql.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], ")
                                  End Sub)
                ' Drops the trailing comma and space left after the last column.
                sql.Remove(sql.Length - 2, 2)
                sql.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                result = sql.ToString
            End If
            Return result
        End Get
    End Property
    Private ReadOnly Property SQLUpdateString As String
        Get
            Static result As String = ""
            If String.IsNullOrEmpty(result) Then
                Dim sql As New System.Text.StringBuilder

                Dim cols As New List(Of String)
                cols.AddRange(DBColumns)

                ' The cached text ends after the SET list; Update appends its own WHERE clause on
                ' every call.
                sql.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                cols.ForEach(Sub(strColName As String)
                                 sql.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                             End Sub)
                sql.Remove(sql.Length - 2, 2)
                result = sql.ToString
            End If
            Return result
        End Get
    End Property
    Friend Shared ReadOnly Property TableAlias As String
        Get
            ' With DBName Firmen and TableName MWSt this yields FirmenMWSt, since each part is cut
            ' to six characters.
            Return Left(DBName, 6) & Left(TableName, 6)
        End Get
    End Property
    Public Shared ReadOnly Property TableName As String
        Get
            Return "MWSt"
        End Get
    End Property


    Public Sub New(ByVal pDA As Common.VB.Classes.DataAccess)
        _DA = pDA
    End Sub

    ''' <summary>
    ''' Serves as the row callback for DA.DBSelect in GetList, converting each aliased field with
    ''' DataAccess.CInt or CDbl.
    ''' </summary>
    Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As FirmenMWSt
        Dim result As New FirmenMWSt

        result.Nummer = Common.VB.Classes.DataAccess.CInt(pDataReader(TableAlias & "Nummer"))
        result.MWSt = Common.VB.Classes.DataAccess.CDbl(pDataReader(TableAlias & "MWSt"))
        result.FKonto = Common.VB.Classes.DataAccess.CInt(pDataReader(TableAlias & "FKonto"))
        result.VKonto = Common.VB.Classes.DataAccess.CInt(pDataReader(TableAlias & "VKonto"))
        result.SKonto = Common.VB.Classes.DataAccess.CInt(pDataReader(TableAlias & "SKonto"))
        result.EKonto = Common.VB.Classes.DataAccess.CInt(pDataReader(TableAlias & "EKonto"))
        result.MinKonto = Common.VB.Classes.DataAccess.CInt(pDataReader(TableAlias & "MinKonto"))
        result.TRKonto = Common.VB.Classes.DataAccess.CInt(pDataReader(TableAlias & "TRKonto"))
        result.SRKonto = Common.VB.Classes.DataAccess.CInt(pDataReader(TableAlias & "SRKonto"))
        Return result

    End Function
    Private Function CreateParamsDictFromEntity(ByVal pEntity As FirmenMWSt) As Dictionary(Of String, Object)
        Dim paramsDict As New Dictionary(Of String, Object)
        paramsDict.Add("Nummer", pEntity.Nummer)
        paramsDict.Add("MWSt", pEntity.MWSt)
        paramsDict.Add("FKonto", pEntity.FKonto)
        paramsDict.Add("VKonto", pEntity.VKonto)
        paramsDict.Add("SKonto", pEntity.SKonto)
        paramsDict.Add("EKonto", pEntity.EKonto)
        paramsDict.Add("MinKonto", pEntity.MinKonto)
        paramsDict.Add("TRKonto", pEntity.TRKonto)
        paramsDict.Add("SRKonto", pEntity.SRKonto)
        Return paramsDict
    End Function
    Public Sub Delete(ByVal pintNummer As Integer, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""

        Try

            ' A number of 0 also matches rows whose Nummer is NULL, so Delete(0, ...) removes both
            ' kinds of row.
            Dim sql As String = "delete from " & DA.GetTableName(DBName, TableName) &
                " where ([Nummer] = @Nummer" & If(pintNummer = 0, " or [Nummer] is null)", ")")
            Dim paramsDict As New Dictionary(Of String, Object)
            paramsDict.Add("Nummer", pintNummer)
            DA.DBNonQuery(DBName, sql, paramsDict)

        Catch ex As Exception
            prefstrErrMsg = ex.Message.ToString
        End Try
    End Sub
    Public Function GetByNummer(ByVal pintNummer As Integer, ByRef prefstrErrMsg As String) As FirmenMWSt
        Dim result As FirmenMWSt = Nothing

        prefstrErrMsg = ""

        Try

            ' Same 0-or-NULL rule as Delete, qualified with TableAlias because the select aliases
            ' the table.
            Dim strAddSQL As String = "where (" & TableAlias & ".[Nummer] = @Nummer" & If(pintNummer = 0, " or " & TableAlias & ".[Nummer] is null)", ")")
            Dim paramsDict As New Dictionary(Of String, Object)
            paramsDict.Add("Nummer", pintNummer)
            ' If GetList fails it returns an empty list and sets the message, so the result stays
            ' Nothing.
            Dim list As List(Of FirmenMWSt) = GetList(strAddSQL, paramsDict, prefstrErrMsg)
            If list.Count > 0 Then
                result = list(0)
            End If

        Catch ex As Exception
            prefstrErrMsg = ex.Message.ToString
        End Try

        Return result
    End Function
    Private Function GetList(ByVal pstrAddSQL As String, ByVal pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of FirmenMWSt)
        Dim result As New List(Of FirmenMWSt)
        prefstrErrMsg = ""
        Try
            ' pstrAddSQL is appended verbatim after the FROM clause, so it must bring its own
            ' keyword such as where, or be empty.
            Dim fullSQL As String = SQLSelectString & " " & pstrAddSQL
            result = DA.DBSelect(DBName, fullSQL, pdicParams, AddressOf CreateEntityFromDataReader).OfType(Of FirmenMWSt).ToList
        Catch ex As Exception
            prefstrErrMsg = ex.Message.ToString
        End Try
        Return result
    End Function
    Public Function GetList(ByRef prefstrErrMsg As String) As List(Of FirmenMWSt)
        ' With no filter and no parameters this returns every row, or an empty list plus a message
        ' on error.
        Return GetList("", Nothing, prefstrErrMsg)
    End Function
    Public Sub Insert(ByVal pEntity As FirmenMWSt, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""

        Try
            Dim sql As String = SQLInsertString
            Dim paramsDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            DA.DBNonQuery(DBName, sql, paramsDict)

        Catch ex As Exception
            prefstrErrMsg = ex.Message.ToString
        End Try
    End Sub
    Public Sub Update(ByVal pEntity As FirmenMWSt, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""

        Try
            Dim sql As String = SQLUpdateString
            ' Nummer is both a SET column and the WHERE key, so the row is found by the entity's
            ' own number; 0 again also matches NULL rows, and all matches are updated.
            sql &= " where ([Nummer] = @Nummer" & If(pEntity.Nummer = 0, " or [Nummer] is null)", ")")

            Dim paramsDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
            DA.DBNonQuery(DBName, sql, paramsDict)

        Catch ex As Exception
            prefstrErrMsg = ex.Message.ToString
        End Try
    End Sub

End Class
End Namespace
