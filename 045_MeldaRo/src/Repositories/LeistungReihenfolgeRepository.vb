' Reads and writes LeistungReihenfolge rows in one database table through the DataAccess object of
' the connection passed to the constructor. The column list drives SQL text that is built on first
' use and cached: select, insert and update statements, with parameter names taken from the column
' names. Each select column is aliased with a table-alias prefix, and CreateEntityFromDataReader
' reads the values back by those aliased names. The public methods first clear prefstrErrMsg, then
' catch any exception and turn it into that message, returning Nothing or an empty list instead of
' throwing.
Imports System.Text
Imports Common.Classes
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces

Namespace Repositories
    Public Class LeistungReihenfolgeRepository
        Implements ILeistungReihenfolgeRepository

        ''' <summary>
        ''' The lookup by LeistNr, BenutzerNr and ReihenfolgeNr treats a BenutzerNr of 0 as also
        ''' matching rows where the column is NULL.
        ''' </summary>
        Public Const AlleBenutzerNr As Integer = 0

        Private _DBConn As WDDBConnection

        Private ReadOnly Property DBConn As WDDBConnection
            Get
                Return _DBConn
            End Get
        End Property

        Private ReadOnly Property DA As Common.Classes.DataAccess
            Get
                ' With no connection this yields Nothing, so the first SQL property that calls
                ' DA.GetTableName throws; the public methods catch that exception and report it
                ' through prefstrErrMsg.
                Return If(IsNothing(DBConn), Nothing, DBConn.DataAccess)
            End Get
        End Property

        Public Shared ReadOnly Property DBColumns As List(Of String)
            Get
                ' Static inside a Shared property gives one list for the whole class, filled on
                ' the first read. Callers receive that same instance, and the column order here
                ' sets the column order of every generated statement.
                Static _DBColumns As List(Of String) = Nothing

                If IsNothing(_DBColumns) Then
                    _DBColumns = New List(Of String)
                    With _DBColumns
                        .Add("RecordNr")
                        .Add("LeistNr")
                        .Add("BenutzerNr")
                        .Add("ReihenfolgeNr")
                    End With
                End If

                Return _DBColumns
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "SLeist"
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                Static _SQLInsertString As String = ""

                ' The Static cache belongs to each instance and stays non-empty after the first
                ' build, so the table name is resolved only once per repository.
                If String.IsNullOrEmpty(_SQLInsertString) Then
                    Dim strb As New StringBuilder

                    Dim cols As New List(Of String)
                    cols.AddRange(DBColumns)
                    ' RecordNr is left out of both the column list and the values; Insert also
                    ' drops it from the parameter dictionary, so the two sides match.
                    cols.Remove("RecordNr")

                    Dim params As New List(Of String)
                    ' Spaces and hyphens in a column name become underscores in the parameter
                    ' name, so "Leist Nr" would give @Leist_Nr; the current columns need no
                    ' change.
                    cols.ForEach(Sub(col) params.Add(col.Replace(" ", "_").Replace("-", "_")))

                    ' The result reads "insert into <table> ([LeistNr], [BenutzerNr],
                    ' [ReihenfolgeNr]) values (@LeistNr, @BenutzerNr, @ReihenfolgeNr)".
                    strb.Append($"insert into {DA.GetTableName(DBName, TableName) }")
                    strb.Append($" ([{String.Join("], [", cols)}])")
                    strb.Append($" values (@{String.Join(", @", params)})")

                    _SQLInsertString = strb.ToString

                End If

                Return _SQLInsertString
            End Get
        End Property

        Private ReadOnly Property SQLSelectString As String
            Get
                Static _SQLSelectString As String = ""

                If String.IsNullOrEmpty(_SQLSelectString) Then
                    Dim strbSQL = New StringBuilder
                    strbSQL.Append("select ")
                    ' With TableAlias "SLeistReihen", each column turns into text such as
                    ' SLeistReihen.[LeistNr] as [SLeistReihenLeistNr], the names
                    ' CreateEntityFromDataReader looks up.
                    DBColumns.ForEach(Sub(strCol) strbSQL.Append($"{TableAlias}.[{strCol}] as [{TableAlias}{strCol}], "))
                    ' This drops the trailing ", " left after the last column.
                    strbSQL.Remove(strbSQL.Length - 2, 2)
                    strbSQL.Append($" from {DA.GetTableName(DBName, TableName)} as {TableAlias}")

                    _SQLSelectString = strbSQL.ToString
                End If

                Return _SQLSelectString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                Static _SQLUpdateString As String = ""

                If String.IsNullOrEmpty(_SQLUpdateString) Then
                    Dim strbSQL = New StringBuilder

                    Dim cols As New List(Of String)
                    cols.AddRange(DBColumns)
                    cols.Remove("RecordNr")

                    strbSQL.Append($"update {DA.GetTableName(DBName, TableName)} set ")
                    cols.ForEach(Sub(strColName) strbSQL.Append($"[{strColName}]=@{strColName.Replace(" ", "_").Replace("-", "_")}, "))
                    ' The cached text has no where clause; Update appends the RecordNr filter, and
                    ' without it every row would be changed.
                    strbSQL.Remove(strbSQL.Length - 2, 2)

                    _SQLUpdateString = strbSQL.ToString
                End If

                Return _SQLUpdateString
            End Get
        End Property

        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Each part is cut to six characters: Left("SLeist", 6) plus Left("Reihenfolge",
                ' 6) gives "SLeistReihen".
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Reihenfolge"
            End Get
        End Property

        Public Sub New(pWDDBConnection As WDDBConnection)
            _DBConn = pWDDBConnection
        End Sub

        ''' <summary>
        ''' This is passed to DA.DBSelect as the row mapper, so it runs once per row; each key must
        ''' equal TableAlias plus the column name as aliased in SQLSelectString.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As LeistungReihenfolge
            Dim entity As New LeistungReihenfolge

            With entity
                .RecordNr = DataAccess.CInt(pDataReader(TableAlias & "RecordNr"))
                .LeistNr = DataAccess.CStr(pDataReader(TableAlias & "LeistNr"))
                .BenutzerNr = DataAccess.CInt(pDataReader(TableAlias & "BenutzerNr"))
                .ReihenfolgeNr = DataAccess.CInt(pDataReader(TableAlias & "ReihenfolgeNr"))

            End With

            Return entity
        End Function

        Private Function CreateParamsDictFromEntity(pEntity As LeistungReihenfolge) As Dictionary(Of String, Object)
            Dim dicParams As New Dictionary(Of String, Object)

            With dicParams
                ' RecordNr is included here, but Insert removes it and Update removes it and then
                ' adds it again as the last entry.
                .Add("RecordNr", pEntity.RecordNr)
                .Add("LeistNr", pEntity.LeistNr)
                .Add("BenutzerNr", pEntity.BenutzerNr)
                .Add("ReihenfolgeNr", pEntity.ReihenfolgeNr)

            End With

            Return dicParams
        End Function

        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String) Implements ILeistungReihenfolgeRepository.Delete
            prefstrErrMsg = ""

            Try
                ' A RecordNr that matches no row deletes nothing and sets no error message.
                Dim strSQL As String = $"delete from {DA.GetTableName(DBName, TableName)} where [RecordNr] = @RecordNr"

                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)

                DA.DBNonQuery(DBName, strSQL, dicParams)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        Public Function GetById(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As LeistungReihenfolge Implements ILeistungReihenfolgeRepository.GetById
            Dim theEntity As LeistungReihenfolge = Nothing
            prefstrErrMsg = ""

            Try
                Dim strSQLAdd = $"where {TableAlias}.[RecordNr] = @RecordNr"

                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)

                ' If GetList fails, it has already set prefstrErrMsg and returns an empty list, so
                ' this method returns Nothing.
                Dim theList = GetList(strSQLAdd, dicParams, prefstrErrMsg)

                If theList.Count > 0 Then
                    theEntity = theList(0)
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try


            Return theEntity
        End Function

        Public Function GetByLeistNrBenutzerNrReihenfolgeNr(pstrLeistNr As String, pintBenutzerNr As Integer, pintReihenfolgeNr As Integer, ByRef prefstrErrMsg As String) As LeistungReihenfolge Implements ILeistungReihenfolgeRepository.GetByLeistNrBenutzerNrReihenfolgeNr
            Dim theEntity As LeistungReihenfolge = Nothing
            prefstrErrMsg = ""

            Try
                ' With an empty LeistNr, BenutzerNr 5 and ReihenfolgeNr 0 this gives "where
                ' (A.[LeistNr] = @LeistNr or A.[LeistNr] is null) and (A.[BenutzerNr] =
                ' @BenutzerNr) and (A.[ReihenfolgeNr] = @ReihenfolgeNr or A.[ReihenfolgeNr] is
                ' null)". Each If branch also supplies the closing parenthesis.
                Dim strSQLAdd = $"where ({TableAlias}.[LeistNr] = @LeistNr{If(String.IsNullOrEmpty(pstrLeistNr), $" or {TableAlias}.[LeistNr] is null)", ")")}" _
                                     & $" and ({TableAlias}.[BenutzerNr] = @BenutzerNr{If(pintBenutzerNr = 0, $" or {TableAlias}.[BenutzerNr] is null)", ")")}" _
                                     & $" and ({TableAlias}.[ReihenfolgeNr] = @ReihenfolgeNr{If(pintReihenfolgeNr = 0, $" or {TableAlias}.[ReihenfolgeNr] is null)", ")")}"

                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("LeistNr", pstrLeistNr)
                dicParams.Add("BenutzerNr", pintBenutzerNr)
                dicParams.Add("ReihenfolgeNr", pintReihenfolgeNr)

                Dim theList = GetList(strSQLAdd, dicParams, prefstrErrMsg)

                ' A NULL row and a zero-valued row can both match; the select has no order by, so
                ' which one comes first is left to the database.
                If theList.Count > 0 Then
                    theEntity = theList(0)
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return theEntity
        End Function

        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of LeistungReihenfolge)
            Dim theList As New List(Of LeistungReihenfolge)
            prefstrErrMsg = ""
            Try
                ' pstrAddSQL is appended to the select as raw text; the callers here pass only
                ' fixed text whose values go in through @-parameters.
                Dim strSQL = $"{SQLSelectString} {pstrAddSQL}"

                ' If the result of DBSelect is not a List(Of Object), the cast throws and an empty
                ' list is returned; OfType keeps only the LeistungReihenfolge items.
                theList = CType(DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader), List(Of Object)).OfType(Of LeistungReihenfolge).ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

            Return theList
        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of LeistungReihenfolge) Implements ILeistungReihenfolgeRepository.GetList
            ' An empty filter and Nothing for the parameters select every row of the table.
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

        Public Sub Insert(pEntity As LeistungReihenfolge, ByRef prefstrErrMsg As String) Implements ILeistungReihenfolgeRepository.Insert
            prefstrErrMsg = ""

            Try
                Dim strSQL = SQLInsertString

                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                dicParams.Remove("RecordNr")

                DA.DBNonQuery(DBName, strSQL, dicParams)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        Public Sub Update(pEntity As LeistungReihenfolge, ByRef prefstrErrMsg As String) Implements ILeistungReihenfolgeRepository.Update
            prefstrErrMsg = ""

            Try
                Dim strSQL As String = SQLUpdateString & " where [RecordNr] = @RecordNr"

                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                dicParams.Remove("RecordNr")

                Dim dicParamsAll As New Dictionary(Of String, Object)
                ' The copy holds the column parameters first and then RecordNr added last, so the
                ' final dictionary has the same keys as CreateParamsDictFromEntity, with RecordNr
                ' moved to the end.
                dicParams.ToList.ForEach(Sub(kvp) dicParamsAll.Add(kvp.Key, kvp.Value))
                dicParamsAll.Add("RecordNr", pEntity.RecordNr)

                DA.DBNonQuery(DBName, strSQL, dicParamsAll)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

    End Class


End Namespace
