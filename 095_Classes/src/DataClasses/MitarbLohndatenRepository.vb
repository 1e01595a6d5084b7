' Reads and writes wage records in the Lohndaten table of the SMitarb database through a
' DataAccess instance, mapping each row to a MitarbLohndaten entity. DBColumns is the single
' column list used to build the cached select, insert and update statements, and
' CreateParamsDictFromEntity supplies parameters keyed by the same names. Every query runs through
' the private GetList, which prefixes a fixed alias onto each selected column so that
' CreateEntityFromDataReader can find each value. Each public method first clears the ByRef error
' message and, instead of throwing, writes the text of any caught exception into it.
Imports Common.Classes
Imports Common.VB.Classes
Imports System.Collections.Generic
Imports System.Text
Imports System.Linq
Imports System.Data
Imports System.Dynamic
Imports System
Imports System.ComponentModel

Namespace DataClasses

    Public Class MitarbLohndatenRepository

        ''' <summary>
        ''' Set once by the constructor. Every SQL property and query method goes through it, so it
        ''' must not be Nothing when they run.
        ''' </summary>
        Private _DA As DataAccess
        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public Shared ReadOnly Property DBColumns As List(Of String)
            Get
                ' The property is Shared, so this Static list is built once and used by all
                ' instances, and callers receive the same list object. The insert and update
                ' builders copy it before removing RecordNr, so the shared list keeps that column.
                Static pDBColumns As List(Of String) = Nothing
                If IsNothing(pDBColumns) Then
                    pDBColumns = New List(Of String) 'Instanzieren der Liste
                    With pDBColumns
                        .Add("RecordNr")
                        .Add("Nummer")
                        .Add("StdLohnAkt")
                        .Add("StdLohnBisher")
                        .Add("StdLohnBisherGueltigBis")
                        .Add("StdLohnNeu")
                        .Add("StdLohnNeuGueltigAb")
                        .Add("Praemienlohn")
                        .Add("Gehalt")
                    End With
                End If
                Return pDBColumns
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "SMitarb"
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                ' The property is an instance member, so this Static cache is kept per repository
                ' instance. It is built on first use from DBColumns and the table name returned by
                ' DA.
                Static strSQLInsertString As String = ""
                If String.IsNullOrEmpty(strSQLInsertString) Then

                    Dim sql As New StringBuilder
                    Dim dbColTmp As New List(Of String)
                    dbColTmp.AddRange(DBColumns)
                    'RecordNr ist Identity-Column
                    dbColTmp.Remove("RecordNr")

                    Dim ParamList As New List(Of String)
                    ' Parameter names are the column names with spaces and hyphens turned into
                    ' underscores. None of the current columns contain either, so each parameter
                    ' equals its column name and matches the keys from CreateParamsDictFromEntity.
                    dbColTmp.ForEach(Sub(col) ParamList.Add(col.Replace(" ", "_").Replace("-", "_")))

                    sql.Append("insert into " & DA.GetTableName(DBName, TableName))
                    sql.Append(" ([" & String.Join("], [", dbColTmp) & "])")
                    ' Gives insert into <table> ([Nummer], [StdLohnAkt], ...) values (@Nummer,
                    ' @StdLohnAkt, ...), with columns and parameters in the same order.
                    sql.Append(" values (@" & String.Join(", @", ParamList) & ")")
                    strSQLInsertString = sql.ToString

                End If
                Return strSQLInsertString
            End Get
        End Property

        Private ReadOnly Property SQLSelectString As String
            Get
                Static pSelectString As String = ""
                If String.IsNullOrEmpty(pSelectString) Then
                    Dim sql As New StringBuilder
                    sql.Append("select ")
                    DBColumns.ForEach(Sub(strCol)
                                          ' Each column is selected under an alias-prefixed name.
                                          ' With TableAlias SMitarLohnda, the column Nummer
                                          ' becomes SMitarLohnda.[Nummer] as [SMitarLohndaNummer],
                                          ' and CreateEntityFromDataReader looks values up by
                                          ' exactly these names.
                                          sql.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], ")
                                      End Sub)
                    ' Drops the trailing comma and space left by the last column.
                    sql.Remove(sql.Length - 2, 2)
                    Dim strTableName As String = DA.GetTableName(DBName, TableName)
                    sql.Append(" from " & strTableName & " as " & TableAlias)
                    ' No where clause is cached here, because GetList appends the caller's filter
                    ' after this string.
                    pSelectString = sql.ToString
                End If
                Return pSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                Static pUpdateString As String = ""
                If String.IsNullOrEmpty(pUpdateString) Then
                    Dim sql As New StringBuilder
                    Dim dbColTmp As New List(Of String)
                    dbColTmp.AddRange(DBColumns)
                    dbColTmp.Remove("RecordNr")
                    sql.Append("update " & DA.GetTableName(DBName, TableName) & " set ")

                    dbColTmp.ForEach(Sub(strColName)
                                         ' Every column except RecordNr is set from the parameter
                                         ' with the same cleaned name.
                                         sql.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                                     End Sub)

                    ' Removes the final ", ". The where clause is added per call in Update, so the
                    ' cached text stays reusable.
                    sql.Remove(sql.Length - 2, 2)
                    pUpdateString = sql.ToString
                End If
                Return pUpdateString
            End Get
        End Property

        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Takes the first six characters of each name: SMitarb gives SMitar and Lohndaten
                ' gives Lohnda, so the alias is SMitarLohnda. It also prefixes every column name
                ' in the select results.
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Lohndaten"
            End Get
        End Property

        Public Sub New(pDA As DataAccess)
            _DA = pDA
        End Sub

        ''' <summary>
        ''' Shared so it can be passed as a delegate to DA.DBSelect. The reader must carry the
        ''' alias-prefixed column names produced by SQLSelectString. Praemienlohn is read as an
        ''' integer, while the wage amounts are read as doubles.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As System.Data.IDataReader) As MitarbLohndaten
            Dim pEntity As New MitarbLohndaten
            pEntity.RecordNr = DataAccess.CInt(pDataReader(TableAlias & "RecordNr"))
            pEntity.Nummer = DataAccess.CStr(pDataReader(TableAlias & "Nummer"))
            pEntity.StdLohnAkt = DataAccess.CDbl(pDataReader(TableAlias & "StdLohnAkt"))
            pEntity.StdLohnBisher = DataAccess.CDbl(pDataReader(TableAlias & "StdLohnBisher"))
            pEntity.StdLohnBisherGueltigBis = DataAccess.CDate(pDataReader(TableAlias & "StdLohnBisherGueltigBis"))
            pEntity.StdLohnNeu = DataAccess.CDbl(pDataReader(TableAlias & "StdLohnNeu"))
            pEntity.StdLohnNeuGueltigAb = DataAccess.CDate(pDataReader(TableAlias & "StdLohnNeuGueltigAb"))
            pEntity.Praemienlohn = DataAccess.CInt(pDataReader(TableAlias & "Praemienlohn"))
            pEntity.Gehalt = DataAccess.CDbl(pDataReader(TableAlias & "Gehalt"))
            Return pEntity
        End Function

        ''' <summary>
        ''' Keys match the column names and, since no column contains spaces or hyphens, the SQL
        ''' parameter names too. RecordNr is included so Insert can drop it and Update can reuse it
        ''' for its where clause.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As MitarbLohndaten) As Dictionary(Of String, Object)
            Dim dicParams As New Dictionary(Of String, Object)
            dicParams.Add("RecordNr", pEntity.RecordNr)
            dicParams.Add("Nummer", pEntity.Nummer)
            dicParams.Add("StdLohnAkt", pEntity.StdLohnAkt)
            dicParams.Add("StdLohnBisher", pEntity.StdLohnBisher)
            dicParams.Add("StdLohnBisherGueltigBis", pEntity.StdLohnBisherGueltigBis)
            dicParams.Add("StdLohnNeu", pEntity.StdLohnNeu)
            dicParams.Add("StdLohnNeuGueltigAb", pEntity.StdLohnNeuGueltigAb)
            dicParams.Add("Praemienlohn", pEntity.Praemienlohn)
            dicParams.Add("Gehalt", pEntity.Gehalt)
            Return dicParams
        End Function

        ''' <summary>
        ''' The number of affected rows is not checked, so a RecordNr that matches no row leaves
        ''' prefstrErrMsg empty.
        ''' </summary>
        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' The delete statement uses the table name without an alias, so the column stays
                ' unqualified.
                Dim sqlString As String = "delete from " & DA.GetTableName(DBName, TableName) & " where [RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, sqlString, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        Public Function GetByNummer(pstrNummer As String, ByRef prefstrErrMsg As String) As MitarbLohndaten
            Dim entResult As MitarbLohndaten = Nothing
            prefstrErrMsg = ""
            ' For pstrNummer "" the filter reads where (SMitarLohnda.[Nummer] = @Nummer or
            ' SMitarLohnda.[Nummer] is null). For "A1" it reads where (SMitarLohnda.[Nummer] =
            ' @Nummer). Both branches supply the closing parenthesis.
            Try
                'Wenn die Nummer = "" ist, wird nach Nummern gesucht, die = "" oder NULL sind
                Dim strAddSQL As String = "where (" & TableAlias & ".[Nummer] = @Nummer" _
                    & If(String.IsNullOrEmpty(pstrNummer), " or " & TableAlias & ".[Nummer] is null)", ")")

                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("Nummer", pstrNummer)
                Dim lst As List(Of MitarbLohndaten) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                ' Only the first match is returned, and no order by is added, so with several
                ' matching rows the database decides which one comes first. A failure inside
                ' GetList sets prefstrErrMsg and returns an empty list, so the result stays
                ' Nothing.
                If lst.Count > 0 Then entResult = lst(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return entResult
        End Function

        ''' <summary>
        ''' Filters on the identity column and returns Nothing when no row has that number or the
        ''' query fails.
        ''' </summary>
        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As MitarbLohndaten
            Dim entResult As MitarbLohndaten = Nothing
            prefstrErrMsg = ""
            Try
                Dim strAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                Dim lst As List(Of MitarbLohndaten) = GetList(strAddSQL, dicParams, prefstrErrMsg)
                If lst.Count > 0 Then entResult = lst(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return entResult
        End Function

        ''' <summary>
        ''' Runs SQLSelectString followed by pstrAddSQL, which must fit after the from alias and may
        ''' refer to the alias and to the parameters in pdicParams. On any exception the list stays
        ''' empty and the message is returned, so callers must check prefstrErrMsg to tell no rows
        ''' from an error.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of MitarbLohndaten)

            Dim lstResult As New List(Of MitarbLohndaten)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                ' DBSelect builds objects through CreateEntityFromDataReader, and OfType keeps
                ' only the MitarbLohndaten among them.
                lstResult = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of MitarbLohndaten).ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return lstResult
        End Function

        ''' <summary>
        ''' An empty filter and no parameters select every row of the table.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of MitarbLohndaten)
            Dim lstResult As List(Of MitarbLohndaten) = GetList("", Nothing, prefstrErrMsg)
            Return lstResult
        End Function

        Public Sub Insert(pEntity As MitarbLohndaten, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQLInsert As String = SQLInsertString
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is dropped because the insert statement leaves out the identity column
                ' and so has no matching parameter.
                dicParams.Remove("RecordNr")
                DA.DBNonQuery(DBName, strSQLInsert, dicParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        Public Sub Update(pEntity As MitarbLohndaten, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQLUpdate As String = SQLUpdateString
                ' The where clause is appended to a local copy, so the cached SQLUpdateString
                ' never contains it.
                strSQLUpdate &= " where [RecordNr] = @RecordNr"
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                dicParams.Remove("RecordNr")
                Dim updateParams As New Dictionary(Of String, Object)
                Dim dicCopy As New List(Of KeyValuePair(Of String, Object))
                dicCopy = dicParams.ToList
                dicCopy.ForEach(Sub(kvp)
                                    updateParams.Add(kvp.Key, kvp.Value)
                                End Sub)

                ' The final parameters have the same keys that CreateParamsDictFromEntity
                ' produced, with RecordNr added last to feed @RecordNr in the where clause. An
                ' entity whose RecordNr matches no row updates nothing.
                updateParams.Add("RecordNr", pEntity.RecordNr)
                DA.DBNonQuery(DBName, strSQLUpdate, updateParams)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

    End Class

End Namespace
