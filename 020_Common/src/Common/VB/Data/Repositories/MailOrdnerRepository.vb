' Reads and writes rows of the MailOrdner table in the Archiv database through the DataAccess
' passed to the constructor. The insert, select and update statements are built once from
' DBColumns and then cached in Static locals. Every read goes through GetList, which puts the
' cached select in front of a caller's where clause and maps each row with
' CreateEntityFromDataReader. The select gives each column the alias TableAlias plus column name,
' and the reader looks columns up by that alias, so the two must match. The public data methods
' report failure through their ByRef error message and do not throw.
Imports System.Collections.Generic
Imports System.Linq
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports System.Text

Namespace Common.VB.Data.Repositories
    Public Class MailOrdnerRepository
        Private ReadOnly Property DA As DataAccess

        Public Sub New(pDA As DataAccess)
            _DA = pDA
        End Sub


        ''' <summary>
        ''' Both the generated select and its column aliases use this alias. With the fixed names
        ''' below it is "Archiv" &amp; "MailOr" = "ArchivMailOr", so RecordNr is read back as
        ''' ArchivMailOrRecordNr.
        ''' </summary>
        Friend Shared ReadOnly Property TableAlias As String
            Get
                Return Left(DBName, 6) & Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "MailOrdner"
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "Archiv"
            End Get
        End Property

        ''' <summary>
        ''' The Static local of this Shared property is built on first access and shared by all
        ''' instances. Callers get the cached list itself, and its names must stay equal to the keys
        ''' of CreateParamsDictFromEntity.
        ''' </summary>
        Public Shared ReadOnly Property DBColumns As List(Of String)
            Get
                Static _SQLColumns As List(Of String)
                If IsNothing(_SQLColumns) Then
                    _SQLColumns = New List(Of String)
                    With _SQLColumns
                        .Add("RecordNr")
                        .Add("OrdnerName")
                        .Add("ComputerUser")
                        .Add("UeberwachungsOrdner")
                        .Add("AbgeschlosseneProjekteOrdner")
                        .Add("Anzeigen")
                        .Add("DefaultOrdner")
                        .Add("GeaendertWann")
                        .Add("GeaendertWer")
                    End With
                End If
                Return _SQLColumns
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                Static _SQLInsertString As String = ""
                If String.IsNullOrEmpty(_SQLInsertString) Then

                    Dim sql As New StringBuilder
                    Dim cols As List(Of String) = New List(Of String)
                    cols.AddRange(DBColumns)
                    cols.Remove("RecordNr")
                    Dim params As New List(Of String)()
                    cols.ForEach(Sub(col As String)
                                     params.Add(col.Replace(" ", "_").Replace("-", "_"))
                                 End Sub)
                    sql.Append("insert into " + DA.GetTableName(DBName, TableName))
                    sql.Append(" ([" + String.Join("], [", cols) + "])")
                    sql.Append(" values (@" + String.Join(", @", params) + ")")

                    _SQLInsertString = sql.ToString()
                End If
                Return _SQLInsertString
            End Get
        End Property

        ''' <summary>
        ''' Yields "select ArchivMailOr.[RecordNr] as [ArchivMailOrRecordNr], ... from &lt;table&gt;
        ''' as ArchivMailOr". The last column's trailing ", " is removed before the from part is
        ''' added.
        ''' </summary>
        Private ReadOnly Property SQLSelectString As String
            Get
                Static _SQLString As String = ""
                If String.IsNullOrEmpty(_SQLString) Then

                    Dim sql As New StringBuilder()
                    sql.Append("select ")
                    DBColumns.ForEach(Sub(strCol As String)
                                          sql.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], ")
                                      End Sub)
                    sql.Remove(sql.Length - 2, 2)
                    sql.Append(" from " + DA.GetTableName(DBName, TableName) + " as " + TableAlias)

                    _SQLString = sql.ToString()
                End If
                Return _SQLString
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                Static _SQLUpdateString As String = ""
                If String.IsNullOrEmpty(_SQLUpdateString) Then

                    Dim sql As New StringBuilder()
                    Dim cols As List(Of String) = New List(Of String)
                    cols.AddRange(DBColumns)
                    cols.Remove("RecordNr")
                    sql.Append("update " + DA.GetTableName(DBName, TableName) + " set ")
                    cols.ForEach(Sub(strColName As String)
                                     sql.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                                 End Sub)
                    sql.Remove(sql.Length - 2, 2)

                    _SQLUpdateString = sql.ToString()
                End If
                Return _SQLUpdateString
            End Get
        End Property

        ''' <summary>
        ''' GetList passes this row mapper to DA.DBSelect. Each field is read under TableAlias plus
        ''' column name, the aliases that SQLSelectString produces.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataReader(ByVal pDataReader As IDataReader) As MailOrdner
            Dim row As MailOrdner = New MailOrdner()

            row.RecordNr = DataAccess.CInt(pDataReader(MailOrdnerRepository.TableAlias & "RecordNr"))
            row.OrdnerName = DataAccess.CStr(pDataReader(MailOrdnerRepository.TableAlias & "OrdnerName"))
            row.ComputerUser = DataAccess.CStr(pDataReader(MailOrdnerRepository.TableAlias & "ComputerUser"))
            row.UeberwachungsOrdner = DataAccess.CBool(pDataReader(MailOrdnerRepository.TableAlias & "UeberwachungsOrdner"))
            row.AbgeschlosseneProjekteOrdner = DataAccess.CBool(pDataReader(MailOrdnerRepository.TableAlias & "AbgeschlosseneProjekteOrdner"))
            row.Anzeigen = DataAccess.CBool(pDataReader(MailOrdnerRepository.TableAlias & "Anzeigen"))
            row.DefaultOrdner = DataAccess.CBool(pDataReader(MailOrdnerRepository.TableAlias & "DefaultOrdner"))
            row.GeaendertWann = DataAccess.CDate(pDataReader(MailOrdnerRepository.TableAlias & "GeaendertWann"))
            row.GeaendertWer = DataAccess.CStr(pDataReader(MailOrdnerRepository.TableAlias & "GeaendertWer"))

            Return row
        End Function

        ''' <summary>
        ''' Keys equal the DBColumns names and include RecordNr. Insert and Update remove that key
        ''' before binding.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As MailOrdner) As Dictionary(Of String, Object)
            Dim values As New Dictionary(Of String, Object)

            values.Add("RecordNr", pEntity.RecordNr)
            values.Add("OrdnerName", pEntity.OrdnerName)
            values.Add("ComputerUser", pEntity.ComputerUser)
            values.Add("UeberwachungsOrdner", pEntity.UeberwachungsOrdner)
            values.Add("AbgeschlosseneProjekteOrdner", pEntity.AbgeschlosseneProjekteOrdner)
            values.Add("Anzeigen", pEntity.Anzeigen)
            values.Add("DefaultOrdner", pEntity.DefaultOrdner)
            values.Add("GeaendertWann", pEntity.GeaendertWann)
            values.Add("GeaendertWer", pEntity.GeaendertWer)

            Return values
        End Function

        ''' <summary>
        ''' Matches either of two cases. The first is ordinary folders, where neither special flag
        ''' is true, that belong to the given user. The second is special folders, marked by
        ''' UeberwachungsOrdner or AbgeschlosseneProjekteOrdner: they must belong to the given user
        ''' when pbolMailUeberwachungBenutzerSpez is true, and otherwise must have an empty or null
        ''' ComputerUser. Parameters go into the caller's dictionary under fixed names, so
        ''' Dictionary.Add throws if it already holds any of them.
        ''' </summary>
        Private Function CreateSQLStringComputerUser(pstrComputerUser As String, pbolMailUeberwachungBenutzerSpez As Boolean, pstrTableAlias As String, ByRef prefdicParams As Dictionary(Of String, Object)) As String
            Dim strSQLString As String

            ' The "is null" test is needed because a null column compared with <> matches nothing
            ' in SQL. Without it, folders with null flags would drop out.
            strSQLString = "((" & pstrTableAlias & ".UeberwachungsOrdner <> @TRUE1 or " & pstrTableAlias & ".UeberwachungsOrdner is null) and "
            strSQLString &= "(" & pstrTableAlias & ".AbgeschlosseneProjekteOrdner <> @TRUE2 or " & pstrTableAlias & ".AbgeschlosseneProjekteOrdner is null) and "
            strSQLString &= pstrTableAlias & ".ComputerUser=@ComputerUser1) "
            prefdicParams.Add("TRUE1", True)
            prefdicParams.Add("TRUE2", True)
            prefdicParams.Add("ComputerUser1", pstrComputerUser)
            strSQLString &= "or ((" & pstrTableAlias & ".UeberwachungsOrdner = @TRUE3 or " & pstrTableAlias & ".AbgeschlosseneProjekteOrdner = @TRUE4) and "
            prefdicParams.Add("TRUE3", True)
            prefdicParams.Add("TRUE4", True)
            If pbolMailUeberwachungBenutzerSpez Then
                strSQLString &= pstrTableAlias & ".ComputerUser=@ComputerUser2"
                prefdicParams.Add("ComputerUser2", pstrComputerUser)
            Else
                ' The empty-string test is a literal, so no parameter is added on this branch.
                strSQLString &= "(" & pstrTableAlias & ".ComputerUser = '' or " & pstrTableAlias & ".ComputerUser is null)"
            End If

            strSQLString &= ")"

            Return strSQLString
        End Function

        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim sql As String = "delete from " + DA.GetTableName(DBName, TableName) + " where [RecordNr] = @RecordNr"
                Dim parameterDict As New Dictionary(Of String, Object)
                parameterDict.Add("RecordNr", pintRecordNr)
                DA.DBNonQuery(DBName, sql, parameterDict)
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        Public Sub DeleteByComputerUser(pstrComputerUser As String, pbolMailUeberwachungBenutzerSpez As Boolean, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim parameterDict As New Dictionary(Of String, Object)
                Dim strSQLString As String

                ' A delete statement has no alias here, so the full table name is passed to
                ' qualify the columns. GetListByComputerUser passes TableAlias instead, to fit the
                ' select.
                strSQLString = "delete from " & DA.GetTableName(DBName, TableName) & " where " & CreateSQLStringComputerUser(pstrComputerUser, pbolMailUeberwachungBenutzerSpez, DA.GetTableName(DBName, TableName), parameterDict)

                DA.DBNonQuery(DBName, strSQLString, parameterDict)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        Public Function GetByOrdnerNameComputerUser(pstrOrdnerName As String, pstrComputerUser As String, ByRef prefstrErrMsg As String) As MailOrdner
            Dim retVal As MailOrdner = Nothing
            prefstrErrMsg = ""
            Try
                Dim whereClause As String
                whereClause = "where (" & TableAlias & ".[OrdnerName] = @OrdnerName" + If(String.IsNullOrEmpty(pstrOrdnerName), " or " & TableAlias & ".[OrdnerName] is null)", ")")
                whereClause += " and (" & TableAlias & ".[ComputerUser] = @ComputerUser" + If(String.IsNullOrEmpty(pstrComputerUser), " or " & TableAlias & ".[ComputerUser] is null)", ")")
                Dim parameterDict As New Dictionary(Of String, Object)
                parameterDict.Add("OrdnerName", pstrOrdnerName)
                parameterDict.Add("ComputerUser", pstrComputerUser)
                ' On failure GetList returns an empty list and fills prefstrErrMsg, so the result
                ' is Nothing together with that message.
                Dim lstRows As List(Of MailOrdner) = Me.GetList(whereClause, parameterDict, prefstrErrMsg)

                If lstRows.Count > 0 Then retVal = CType(lstRows(0), MailOrdner)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return retVal
        End Function

        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As MailOrdner
            Dim retVal As MailOrdner = Nothing
            prefstrErrMsg = ""
            Try
                Dim whereClause As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim parameterDict As New Dictionary(Of String, Object)
                parameterDict.Add("RecordNr", pintRecordNr)
                Dim lstRows As List(Of MailOrdner) = Me.GetList(whereClause, parameterDict, prefstrErrMsg)

                If lstRows.Count > 0 Then retVal = CType(lstRows(0), MailOrdner)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return retVal
        End Function

        ''' <summary>
        ''' pstrAddSQL is appended after a single space, so it must begin with its own keyword such
        ''' as "where", and it may refer to columns only through TableAlias or unqualified. OfType
        ''' keeps only MailOrdner items. If an exception occurs, the list stays empty and the
        ''' message is set.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object), ByRef prefstrErrMsg As String) As List(Of MailOrdner)
            Dim lst As New List(Of MailOrdner)
            prefstrErrMsg = ""
            Try
                Dim sqlSelect As String = SQLSelectString & " " & pstrAddSQL
                lst = DA.DBSelect(DBName, sqlSelect, pdicParams, AddressOf MailOrdnerRepository.CreateEntityFromDataReader, Nothing).OfType(Of MailOrdner).ToList()
            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return lst
        End Function

        ''' <summary>
        ''' prefstrErrMsg is not cleared here because GetList clears it before it queries.
        ''' </summary>
        Public Function GetListByComputerUser(pstrComputerUser As String, pbolMailUeberwachungBenutzerSpez As Boolean, ByRef prefstrErrMsg As String) As List(Of MailOrdner)
            Dim lst As New List(Of MailOrdner)
            Try
                Dim parameterDict As New Dictionary(Of String, Object)
                Dim strSQLString As String

                strSQLString = "where " & CreateSQLStringComputerUser(pstrComputerUser, pbolMailUeberwachungBenutzerSpez, TableAlias, parameterDict)

                lst = GetList(strSQLString, parameterDict, prefstrErrMsg)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return lst
        End Function

        ''' <summary>
        ''' Returns the first folder whose UeberwachungsOrdner is true, filtered by owner in the
        ''' same way as in CreateSQLStringComputerUser. Unlike that method, a null flag never
        ''' matches here. The columns are unqualified, which resolves because the select reads a
        ''' single table.
        ''' </summary>
        Public Function GetUeberwachungsOrdner(pstrComputerUser As String, pbolMailUeberwachungBenutzerSpez As Boolean, ByRef prefstrErrMsg As String) As MailOrdner
            Dim retVal As MailOrdner = Nothing
            prefstrErrMsg = ""
            Try
                Dim strSQLString As String = "where UeberwachungsOrdner = @TRUE"
                Dim dicParams As New Dictionary(Of String, Object)
                dicParams.Add("TRUE", True)
                If pbolMailUeberwachungBenutzerSpez Then
                    strSQLString &= " and ComputerUser = @ComputerUser"
                    dicParams.Add("ComputerUser", pstrComputerUser)
                Else
                    strSQLString &= " and (ComputerUser = '' or ComputerUser is null)"
                End If

                Dim lstOrders As List(Of MailOrdner) = GetList(strSQLString, dicParams, prefstrErrMsg)
                If lstOrders.Count > 0 Then retVal = lstOrders(0)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return retVal
        End Function

        Public Sub Insert(pEntity As MailOrdner, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim sql As String = SQLInsertString
                Dim parameterDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

                ' Removed so the parameters line up with SQLInsertString, which leaves out
                ' RecordNr.
                parameterDict.Remove("RecordNr")

                DA.DBNonQuery(DBName, sql, parameterDict)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        Public Sub Update(pEntity As MailOrdner, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim sql As String = SQLUpdateString

                sql &= " where [RecordNr] = @RecordNr"

                Dim parameterDict As Dictionary(Of String, Object) = CreateParamsDictFromEntity(pEntity)

                parameterDict.Remove("RecordNr")

                ' The binding ends up as every non-key column plus RecordNr last, for the where
                ' clause appended above.
                Dim parameterDict2 As New Dictionary(Of String, Object)
                parameterDict.ToList.ForEach(Sub(kvp As KeyValuePair(Of String, Object))
                                                 parameterDict2.Add(kvp.Key, kvp.Value)
                                             End Sub)
                parameterDict2.Add("RecordNr", pEntity.RecordNr)

                DA.DBNonQuery(DBName, sql, parameterDict2)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

    End Class

End Namespace
