' Reads and writes image records for articles in one database table, mapping rows to ArtikelBild
' entities through the connection's DataAccess object. The insert, select and update SQL texts are
' all built from one shared column list on first use and then cached. The select gives each column
' an alias with a table prefix, and CreateEntityFromDataReader expects that prefix when reading
' rows back. GetById and GetByArtikelNr append a where clause to the select and run through the
' private GetList. Each operation clears its ByRef error message first and, instead of throwing,
' fills it with the text from ErrorHelper on failure, so callers check the message for emptiness.
Imports Common.Classes
Imports MeldaRo.Entities
Imports MeldaRo.Interfaces

Namespace Repositories
    Public Class ArtikelBildRepository
        Implements IArtikelBildRepository

        Private _DBConn As WDDBConnection
        Private ReadOnly Property DBConn As WDDBConnection
            Get
                Return _DBConn
            End Get
        End Property
        ''' <summary>
        ''' Yields Nothing when the constructor got no connection; every SQL builder and operation
        ''' below goes through it.
        ''' </summary>
        Private ReadOnly Property DA As DataAccess
            Get
                If Not IsNothing(DBConn) Then
                    Return DBConn.DataAccess
                Else
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' The order of this list sets the column order of all generated SQL, and
        ''' CreateParamsDictFromEntity and CreateEntityFromDataReader use the same names; as a
        ''' Static local in a Shared property it is built once for all instances.
        ''' </summary>
        Public Shared ReadOnly Property DBColumns As List(Of String)
            Get
                Static lstDBColumns As List(Of String) = Nothing
                If IsNothing(lstDBColumns) Then
                    lstDBColumns = New List(Of String)
                    With lstDBColumns
                        .Add("RecordNr")
                        .Add("ArtikelNr")
                        .Add("BildPfad")
                        .Add("Notizen")
                    End With
                End If
                Return lstDBColumns
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "SArtik"
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                ' A Static local in an instance property is kept per repository instance, so each
                ' instance builds this text once with its own connection's table name.
                Static strSQL As String = ""
                If String.IsNullOrEmpty(strSQL) Then
                    Dim strSB As New System.Text.StringBuilder
                    Dim strCols As New List(Of String)
                    strCols.AddRange(DBColumns)
                    ' RecordNr is left out, so its value comes from the database; parameter names
                    ' are column names with spaces and hyphens turned into underscores, giving
                    ' insert into <table> ([ArtikelNr], [BildPfad], [Notizen]) values (@ArtikelNr,
                    ' @BildPfad, @Notizen).
                    strCols.Remove("RecordNr")
                    Dim strQCols As New List(Of String)
                    strCols.ForEach(Sub(col As String)
                                        strQCols.Add(col.Replace(" ", "_").Replace("-", "_"))
                                    End Sub)
                    strSB.Append("insert into " & DA.GetTableName(DBName, TableName))
                    strSB.Append(" ([" & String.Join("], [", strCols) & "])")
                    strSB.Append(" values (@" & String.Join(", @", strQCols) & ")")
                    strSQL = strSB.ToString
                End If
                Return strSQL
            End Get
        End Property

        Private ReadOnly Property SQLSelectString As String
            Get
                Static strSQL As String = ""
                If String.IsNullOrEmpty(strSQL) Then
                    Dim strSB As New System.Text.StringBuilder
                    strSB.Append("select ")
                    DBColumns.ForEach(
                        Sub(strCol As String)
                            ' Each column is renamed to alias plus column name, e.g.
                            ' SArtikBilder.[RecordNr] as [SArtikBilderRecordNr], which is the key
                            ' CreateEntityFromDataReader reads.
                            strSB.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], ")
                        End Sub)
                    ' Drops the comma and space left after the last column.
                    strSB.Remove(strSB.Length - 2, 2)
                    strSB.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    strSQL = strSB.ToString
                End If
                Return strSQL
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                Static strSQL As String = ""
                If String.IsNullOrEmpty(strSQL) Then
                    Dim strSB As New System.Text.StringBuilder
                    strSB.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    DBColumns.ForEach(
                        Sub(strColName As String)
                            ' Every column, RecordNr included, goes into the set list; the text
                            ' has no where clause, so Update appends one and supplies all the
                            ' parameters.
                            strSB.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                        End Sub)
                    strSB.Remove(strSB.Length - 2, 2)
                    strSQL = strSB.ToString
                End If
                Return strSQL
            End Get
        End Property

        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Takes the first six characters of each name: "SArtik" and "Bilder" give
                ' "SArtikBilder".
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Bilder2"
            End Get
        End Property

        Public Sub New(pWDDBConnection As WDDBConnection)

            _DBConn = pWDDBConnection

        End Sub

        ''' <summary>
        ''' Reads values by the aliased names produced by SQLSelectString, so it only fits readers
        ''' from that select; DataAccess.CInt and CStr convert the raw values.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As ArtikelBild

            Dim strAlias As String = TableAlias
            Dim pEntity As New ArtikelBild
            With pEntity
                .RecordNr = DataAccess.CInt(pDataReader.Item(strAlias & "RecordNr"))
                .ArtikelNr = DataAccess.CStr(pDataReader.Item(strAlias & "ArtikelNr"))
                .BildPfad = DataAccess.CStr(pDataReader.Item(strAlias & "BildPfad"))
                .Notizen = DataAccess.CStr(pDataReader.Item(strAlias & "Notizen"))
            End With
            Return pEntity

        End Function

        ''' <summary>
        ''' Keys equal the parameter names in the SQL texts; Insert and Update remove RecordNr
        ''' before use.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As ArtikelBild) As Dictionary(Of String, Object)

            Dim dicResult As New Dictionary(Of String, Object)
            With dicResult
                .Add("RecordNr", pEntity.RecordNr)
                .Add("ArtikelNr", pEntity.ArtikelNr)
                .Add("BildPfad", pEntity.BildPfad)
                .Add("Notizen", pEntity.Notizen)
            End With
            Return dicResult

        End Function

        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String) Implements IArtikelBildRepository.Delete

            prefstrErrMsg = ""
            Try
                Dim strSQL As String = "delete from " & DA.GetTableName(DBName, TableName) &
                    " where [RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, strSQL, dicParams)
            Catch ex As Exception
                ' Failures are reported only through the message; a RecordNr that matches no row
                ' is not reported.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

        End Sub

        Public Function GetById(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As ArtikelBild Implements IArtikelBildRepository.GetById

            Dim pResult As ArtikelBild = Nothing

            prefstrErrMsg = ""
            Try
                Dim strSQLAddSQL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                ' On failure GetList returns an empty list and sets the message, so the result
                ' stays Nothing and callers tell not-found from error by the message.
                Dim lstResult As List(Of ArtikelBild) = GetList(strSQLAddSQL, dicParams, prefstrErrMsg)
                If lstResult.Count > 0 Then
                    pResult = lstResult(0)
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)

            End Try
            Return pResult

        End Function

        Public Function GetByArtikelNr(pstrArtikelNr As String, ByRef prefstrErrMsg As String) As ArtikelBild Implements IArtikelBildRepository.GetByArtikelNr

            Dim pResult As ArtikelBild = Nothing

            prefstrErrMsg = ""
            Try
                ' For a null or empty number the clause becomes (SArtikBilder.[ArtikelNr] =
                ' @ArtikelNr or SArtikBilder.[ArtikelNr] is null), so rows without a number also
                ' match; when several rows match, only the first is used and no ordering is given.
                Dim strSQLAddSQL As String = "where (" & TableAlias & ".[ArtikelNr] = @ArtikelNr" &
                    If(String.IsNullOrEmpty(pstrArtikelNr), " or " & TableAlias & ".[ArtikelNr] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("ArtikelNr", pstrArtikelNr)
                Dim lstResult As List(Of ArtikelBild) = GetList(strSQLAddSQL, dicParams, prefstrErrMsg)
                If lstResult.Count > 0 Then
                    pResult = lstResult(0)
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)

            End Try
            Return pResult

        End Function

        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of ArtikelBild)

            Dim pResult As New List(Of ArtikelBild)

            prefstrErrMsg = ""
            Try
                ' pstrAddSQL is appended after a space, so it must be a complete clause such as a
                ' where condition, or empty.
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                Dim lstResult As List(Of ArtikelBild) =
                    CType(DA.DBSelect(DBName, strSQL, pdicParams, AddressOf ArtikelBildRepository.CreateEntityFromDataReader), List(Of Object)).OfType(Of ArtikelBild).ToList
                pResult = lstResult

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)

            End Try
            Return pResult

        End Function

        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of ArtikelBild) Implements IArtikelBildRepository.GetList

            ' An empty clause and no parameters select every row of the table.
            Return GetList("", Nothing, prefstrErrMsg)

        End Function

        Public Sub Insert(pEntity As ArtikelBild, ByRef prefstrErrMsg As String) Implements IArtikelBildRepository.Insert

            prefstrErrMsg = ""
            Try

                Dim strSQL As String = Me.SQLInsertString
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' Insert omits RecordNr from both the SQL and the parameters.
                dicParams.Remove("RecordNr")
                DA.DBNonQuery(DBName, strSQL, dicParams)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)

            End Try

        End Sub

        Public Sub Update(pEntity As ArtikelBild, ByRef prefstrErrMsg As String) Implements IArtikelBildRepository.Update

            prefstrErrMsg = ""
            Try

                Dim strSQL As String = SQLUpdateString
                strSQL &= " where [RecordNr] = @RecordNr"
                Dim dicParams As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is removed and then added at the end of a fresh dictionary, where the
                ' single @RecordNr parameter serves both the set list and the where clause.
                dicParams.Remove("RecordNr")
                Dim dicParamsWhere As New Dictionary(Of String, Object)
                dicParams.ToList.ForEach(
                    Sub(kvp As KeyValuePair(Of String, Object))
                        dicParamsWhere.Add(kvp.Key, kvp.Value)
                    End Sub)
                dicParamsWhere.Add("RecordNr", pEntity.RecordNr)
                DA.DBNonQuery(DBName, strSQL, dicParamsWhere)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try

        End Sub

    End Class
End Namespace
