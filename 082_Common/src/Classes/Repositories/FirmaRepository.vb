' Maps the Firma table to Firma entities: it reads, inserts, updates and deletes rows through the
' DataAccess instance given to the constructor. Each SQL statement is built once from the shared
' DBColumns list and then cached. Column names from that list become the bracketed SQL columns,
' the @parameter names and the prefixed result aliases. CreateParamsDictFromEntity and
' CreateEntityFromDataReader have to stay in step with that list. Public methods never throw; each
' clears the ByRef error message on entry and fills it when an exception is caught.
Imports System.Text
Imports Common.VB.Classes

Namespace Classes.Repositories
    Public Class FirmaRepository
        ''' <summary>
        ''' Set only by the constructor; every SQL builder and database call goes through it.
        ''' </summary>
        Private _DA As DataAccess
        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

#Region "DB Definitions"

        ''' <summary>
        ''' Single source of the table's column names. The order drives the column and value lists
        ''' of the insert, so both lists always line up.
        ''' </summary>
        Public Shared ReadOnly Property DBColumns As List(Of String)
            Get
                ' A Static local in a Shared property, so the list is built on first access and
                ' shared by every repository instance.
                Static _DBColumns As List(Of String) = Nothing
                If IsNothing(_DBColumns) Then
                    _DBColumns = New List(Of String)
                    With _DBColumns
                        .Add("RecordNr")
                        .Add("Firmenname")
                        .Add("Firmen")
                        .Add("SAdres")
                        .Add("SArchi")
                        .Add("SInter")
                        .Add("SKunde")
                        .Add("SLiefe")
                        .Add("SArtik")
                        .Add("SLeist")
                        .Add("Projek")
                        .Add("Repara")
                        .Add("Nachka")
                        .Add("Statis")
                        .Add("Lagerd")
                        .Add("Mitarb")
                        .Add("GeändertWer")
                        .Add("GeändertWann")
                        .Add("AngelegtWer")
                        .Add("AngelegtWann")
                    End With
                End If
                Return _DBColumns
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "Velvelor"
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                Static _sqlInsert As String = ""
                If String.IsNullOrEmpty(_sqlInsert) Then
                    Dim strSQL As New StringBuilder
                    Dim lstCols As New List(Of String)
                    lstCols.AddRange(DBColumns)
                    Dim lstNamedCols As New List(Of String)
                    ' Parameter names replace spaces and hyphens with underscores. None of the
                    ' current columns contain either, so the parameter names equal the column
                    ' names that CreateParamsDictFromEntity uses as keys.
                    lstCols.ForEach(Sub(col)
                                        lstNamedCols.Add(col.Replace(" ", "_").Replace("-", "_"))
                                    End Sub)
                    strSQL.Append("insert into " & DA.GetTableName(DBName, TableName))
                    strSQL.Append(" ([" & String.Join("], [", lstCols) & "])")
                    strSQL.Append(" values (@" & String.Join(", @", lstNamedCols) & ")")
                    _sqlInsert = strSQL.ToString
                End If
                Return _sqlInsert
            End Get
        End Property

        ''' <summary>
        ''' Each column is selected as alias.[col] and renamed to alias+col.
        ''' CreateEntityFromDataReader looks columns up by the same prefixed names, so the two must
        ''' change together.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                Static _sqlSelect As String = ""
                If String.IsNullOrEmpty(_sqlSelect) Then
                    Dim strSQL As New StringBuilder
                    strSQL.Append("select ")
                    DBColumns.ForEach(Sub(strCol)
                                          strSQL.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], ")
                                      End Sub)
                    ' Drops the trailing ", " left after the last column.
                    strSQL.Remove(strSQL.Length - 2, 2)
                    strSQL.Append(" from " & DA.GetTableName(DBName, TableName) & " as " & TableAlias)
                    _sqlSelect = strSQL.ToString
                End If
                Return _sqlSelect
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                Static _sqlUpdate As String = ""
                If String.IsNullOrEmpty(_sqlUpdate) Then
                    Dim strSQL As New StringBuilder
                    Dim lstCols As New List(Of String)
                    lstCols.AddRange(DBColumns)

                    strSQL.Append("update " & DA.GetTableName(DBName, TableName) & " set ")
                    lstCols.ForEach(Sub(strColName)
                                        strSQL.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                                    End Sub)
                    strSQL.Remove(strSQL.Length - 2, 2)
                    _sqlUpdate = strSQL.ToString
                End If
                Return _sqlUpdate
            End Get
        End Property

        ''' <summary>
        ''' Prefix for the aliases in SQLSelectString and for the names read in
        ''' CreateEntityFromDataReader; it is also used to qualify columns in GetByRecordNr's where
        ''' clause.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' The first 6 characters of each name: "Velvelor" + "Firma" gives "WindacFirma".
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "Firma"
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(pDA As DataAccess)
            _DA = pDA
        End Sub

#End Region

#Region "Data Retrieval"

        ''' <summary>
        ''' Shared, so it can be passed to DA.DBSelect as the row factory. The change and creation
        ''' timestamps are read as strings through DataAccess.CStr, like the other text columns.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(pDataReader As IDataReader) As Classes.Entities.Firma
            Dim objNew As New Classes.Entities.Firma
            objNew.RecordNr = DataAccess.CInt(pDataReader.Item(TableAlias & "RecordNr"))
            objNew.Firmenname = DataAccess.CStr(pDataReader.Item(TableAlias & "Firmenname"))
            objNew.Firmen = DataAccess.CStr(pDataReader.Item(TableAlias & "Firmen"))
            objNew.SAdres = DataAccess.CStr(pDataReader.Item(TableAlias & "SAdres"))
            objNew.SArchi = DataAccess.CStr(pDataReader.Item(TableAlias & "SArchi"))
            objNew.SInter = DataAccess.CStr(pDataReader.Item(TableAlias & "SInter"))
            objNew.SKunde = DataAccess.CStr(pDataReader.Item(TableAlias & "SKunde"))
            objNew.SLiefe = DataAccess.CStr(pDataReader.Item(TableAlias & "SLiefe"))
            objNew.SArtik = DataAccess.CStr(pDataReader.Item(TableAlias & "SArtik"))
            objNew.SLeist = DataAccess.CStr(pDataReader.Item(TableAlias & "SLeist"))
            objNew.Projek = DataAccess.CStr(pDataReader.Item(TableAlias & "Projek"))
            objNew.Repara = DataAccess.CStr(pDataReader.Item(TableAlias & "Repara"))
            objNew.Nachka = DataAccess.CStr(pDataReader.Item(TableAlias & "Nachka"))
            objNew.Statis = DataAccess.CStr(pDataReader.Item(TableAlias & "Statis"))
            objNew.Lagerd = DataAccess.CStr(pDataReader.Item(TableAlias & "Lagerd"))
            objNew.Mitarb = DataAccess.CStr(pDataReader.Item(TableAlias & "Mitarb"))
            objNew.GeändertWer = DataAccess.CStr(pDataReader.Item(TableAlias & "GeändertWer"))
            objNew.GeändertWann = DataAccess.CStr(pDataReader.Item(TableAlias & "GeändertWann"))
            objNew.AngelegtWer = DataAccess.CStr(pDataReader.Item(TableAlias & "AngelegtWer"))
            objNew.AngelegtWann = DataAccess.CStr(pDataReader.Item(TableAlias & "AngelegtWann"))
            Return objNew
        End Function

        Private Function CreateParamsDictFromEntity(pEntity As Classes.Entities.Firma) As Dictionary(Of String, Object)
            Dim objPars As New Dictionary(Of String, Object)
            objPars.Add("RecordNr", pEntity.RecordNr)
            objPars.Add("Firmenname", pEntity.Firmenname)
            objPars.Add("Firmen", pEntity.Firmen)
            objPars.Add("SAdres", pEntity.SAdres)
            objPars.Add("SArchi", pEntity.SArchi)
            objPars.Add("SInter", pEntity.SInter)
            objPars.Add("SKunde", pEntity.SKunde)
            objPars.Add("SLiefe", pEntity.SLiefe)
            objPars.Add("SArtik", pEntity.SArtik)
            objPars.Add("SLeist", pEntity.SLeist)
            objPars.Add("Projek", pEntity.Projek)
            objPars.Add("Repara", pEntity.Repara)
            objPars.Add("Nachka", pEntity.Nachka)
            objPars.Add("Statis", pEntity.Statis)
            objPars.Add("Lagerd", pEntity.Lagerd)
            objPars.Add("Mitarb", pEntity.Mitarb)
            objPars.Add("GeändertWer", pEntity.GeändertWer)
            objPars.Add("GeändertWann", pEntity.GeändertWann)
            objPars.Add("AngelegtWer", pEntity.AngelegtWer)
            objPars.Add("AngelegtWann", pEntity.AngelegtWann)
            Return objPars
        End Function

        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                ' A RecordNr of 0 also matches rows whose RecordNr is NULL. Deleting 0 therefore
                ' removes those rows as well.
                Dim sqlDel As String = "delete from " & DA.GetTableName(DBName, TableName) & " where ([RecordNr] = @RecordNr" & If(pintRecordNr = 0, " or [RecordNr] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, sqlDel, dicParams)
            Catch ex As Exception
                ' Errors are reported through the message only; the caller must check
                ' prefstrErrMsg to learn whether the delete ran.
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As Classes.Entities.Firma
            Dim objResult As Classes.Entities.Firma = Nothing
            prefstrErrMsg = ""
            Try
                ' Same rule as Delete: asking for 0 also matches NULL RecordNr rows. The alias
                ' qualifier is needed because the select names the table by its alias.
                Dim sqlAdd As String = "where (" & TableAlias & ".[RecordNr] = @RecordNr" & If(pintRecordNr = 0, " or " & TableAlias & ".[RecordNr] is null)", ")")
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)
                ' GetList catches its own exceptions and writes the shared message. A failed query
                ' therefore gives an empty list and Nothing here, with the message set.
                Dim lstResult As List(Of Classes.Entities.Firma) = GetList(sqlAdd, dicParams, prefstrErrMsg)
                ' Only the first row is kept. With 0 several NULL rows may match, and which one
                ' comes first is not ordered.
                If lstResult.Count > 0 Then objResult = lstResult(0)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return objResult
        End Function

        ''' <summary>
        ''' Appends the caller's fragment after the cached select with a space. An empty fragment
        ''' and Nothing parameters select the whole table.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of Classes.Entities.Firma)
            Dim lstResult As New List(Of Classes.Entities.Firma)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLSelectString & " " & pstrAddSQL
                ' OfType drops any result that is not a Firma.
                lstResult = DA.DBSelect(DBName, strSQL, pdicParams, AddressOf CreateEntityFromDataReader, Nothing).OfType(Of Classes.Entities.Firma)().ToList
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            ' On an exception this is still the empty list created above, never Nothing.
            Return lstResult
        End Function

        ''' <summary>
        ''' Public entry point for the whole table, with no filter.
        ''' </summary>
        Public Function GetList(ByRef prefstrErrMsg As String) As List(Of Classes.Entities.Firma)
            Return GetList("", Nothing, prefstrErrMsg)
        End Function

#End Region

#Region "Data Manipulation"

        ''' <summary>
        ''' No key is generated here; RecordNr is inserted as whatever the entity holds.
        ''' </summary>
        Public Sub Insert(pEntity As Classes.Entities.Firma, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLInsertString
                Dim pars As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                DA.DBNonQuery(DBName, strSQL, pars)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        Public Sub Update(pEntity As Classes.Entities.Firma, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim strSQL As String = SQLUpdateString
                ' A RecordNr of 0 also updates every row whose RecordNr is NULL, and writes 0 into
                ' them through the [RecordNr]=@RecordNr set.
                strSQL &= " where ([RecordNr] = @RecordNr" & If(pEntity.RecordNr = 0, " or [RecordNr] is null)", ")")
                Dim pars As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)
                ' Success is not checked by row count; an update that matches no row still leaves
                ' the message empty.
                DA.DBNonQuery(DBName, strSQL, pars)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

#End Region

    End Class
End Namespace
