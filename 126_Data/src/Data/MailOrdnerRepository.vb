' Reads and writes rows of the Archiv_MailOrdner table in the current tenant's database and
' converts them to and from MailOrdner entities. The select, insert and update texts are generated
' once from DBColumns and kept in Static locals. Every read goes through GetList, which appends a
' where clause to the cached select and maps each row with CreateEntityFromDataRow. All values
' travel as named parameters in a dictionary handed to SqlHelper. Each public method catches
' exceptions and reports them as text through its ByRef message argument, which starts as an empty
' string. In that case lookups return Nothing or an empty list.
Imports Microsoft.Data.SqlClient
Imports Codex.ErrorHandling
Imports SD = System.Data
Imports Calvario.WinMail.Contract

Namespace Data
    Friend Class MailOrdnerRepository

        ''' <summary>
        ''' The connection string is rebuilt on every access, so each query uses the tenant current
        ''' at that moment. The tenant number is padded to three digits, so tenant 7 gives the
        ''' catalog Velvelor007.
        ''' </summary>
        Private ReadOnly Property ConnectionString As String
            Get
                Dim scb As New SqlConnectionStringBuilder With {.DataSource = _DbConnection.ServerName,
                                                                             .UserID = _DbConnection.UserName,
                                                                              .Password = _DbConnection.Password,
                                                                              .InitialCatalog = $"Velvelor{_TenantService.Tenant:000}"}

                Return scb.ToString
            End Get
        End Property

        Private ReadOnly _DbConnection As DbConnection
        Private ReadOnly _TenantService As Multitenancy.ITenantService

        ''' <summary>
        ''' The select, insert and update texts are generated from these column names.
        ''' CreateEntityFromDataRow and CreateParamsDictFromEntity name the same columns by hand, so
        ''' adding a column means changing this list, both of those methods and MailOrdner together.
        ''' </summary>
        Public Shared ReadOnly Property DBColumns As List(Of String)
            Get
                ' A Static local in a Shared property exists once for the class, so the list is
                ' built on the first call and the same instance is returned afterwards.
                Static dbColumnsL As List(Of String) = Nothing

                If IsNothing(dbColumnsL) Then
                    dbColumnsL = New List(Of String) From {"RecordNr", "OrdnerName", "ComputerUser", "UeberwachungsOrdner", "AbgeschlosseneProjekteOrdner", "Anzeigen", "DefaultOrdner", "GeaendertWann", "GeaendertWer"}
                End If
                Return dbColumnsL
            End Get
        End Property

        Public Shared ReadOnly Property DBName As String
            Get
                Return "Archiv"
            End Get
        End Property

        Public Shared ReadOnly Property FullTableName As String
            Get
                Return $"{DBName}_{TableName}"
            End Get
        End Property

        Private ReadOnly Property SQLInsertString As String
            Get
                ' Static locals in an instance member belong to each repository object, so every
                ' instance builds this text once on first use and reuses it. The tenant is not
                ' part of the text, so switching tenants needs no rebuild.
                Static insertStrL As String = ""

                If String.IsNullOrEmpty(insertStrL) Then
                    Dim lstDBColL As New List(Of String)
                    Dim sbSQLL As New System.Text.StringBuilder

                    lstDBColL.AddRange(DBColumns)
                    ' RecordNr is left out of both the column list and the value list, so inserts
                    ' never supply a record number.
                    lstDBColL.Remove("RecordNr")

                    Dim lstParamsL As New List(Of String)
                    lstDBColL.ForEach(Sub(col)
                                          ' Parameter names replace spaces and hyphens with
                                          ' underscores. No current column contains either, so
                                          ' each parameter is named like its column, which is what
                                          ' CreateParamsDictFromEntity's keys rely on.
                                          lstParamsL.Add(col.Replace(" ", "_").Replace("-", "_"))
                                      End Sub)

                    sbSQLL.Append("insert into " & FullTableName)
                    sbSQLL.Append(" ([" & String.Join("], [", lstDBColL) & "])")
                    ' The result reads insert into Archiv_MailOrdner ([OrdnerName],
                    ' [ComputerUser], ..., [GeaendertWer]) values (@OrdnerName, @ComputerUser,
                    ' ..., @GeaendertWer), with eight columns.
                    sbSQLL.Append(" values (@" & String.Join(", @", lstParamsL) & ")")

                    insertStrL = sbSQLL.ToString
                End If
                Return insertStrL
            End Get
        End Property

        Private ReadOnly Property SQLSelectString As String
            Get
                Static selectStrL As String = ""

                If String.IsNullOrEmpty(selectStrL) Then
                    Dim sbSQLL As New System.Text.StringBuilder

                    sbSQLL.Append("select ")
                    DBColumns.ForEach(Sub(strCol)

                                          ' Each column is selected through the alias and renamed
                                          ' with the alias as prefix, e.g.
                                          ' ArchivMailOr.[OrdnerName] as [ArchivMailOrOrdnerName],
                                          ' which is the name CreateEntityFromDataRow looks up.
                                          sbSQLL.Append(TableAlias & ".[" & strCol & "] as [" & TableAlias & strCol & "], ")

                                      End Sub)
                    sbSQLL.Remove(sbSQLL.Length - 2, 2)

                    sbSQLL.Append(" from " & FullTableName & " as " & TableAlias)

                    selectStrL = sbSQLL.ToString
                End If
                Return selectStrL
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                Static insertStrL As String = ""

                If String.IsNullOrEmpty(insertStrL) Then
                    Dim sbSQLL As New System.Text.StringBuilder
                    Dim lstDBColL As New List(Of String)

                    lstDBColL.AddRange(DBColumns)
                    lstDBColL.Remove("RecordNr")

                    sbSQLL.Append("update " & FullTableName & " set ")
                    lstDBColL.ForEach(Sub(strColName)
                                          sbSQLL.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                                      End Sub)
                    sbSQLL.Remove(sbSQLL.Length - 2, 2)

                    insertStrL = sbSQLL.ToString
                End If
                Return insertStrL
            End Get
        End Property

        Friend Shared ReadOnly Property TableAlias As String
            Get
                ' Joins the first six characters of DBName and TableName, giving ArchivMailOr,
                ' which is both the table alias in the select and the prefix of its result column
                ' names.
                Return Microsoft.VisualBasic.Strings.Left(DBName, 6) & Microsoft.VisualBasic.Strings.Left(TableName, 6)
            End Get
        End Property

        Public Shared ReadOnly Property TableName As String
            Get
                Return "MailOrdner"
            End Get
        End Property

        Public Sub New(pDbConnection As DbConnection, pTenantService As Multitenancy.ITenantService)
            _DbConnection = pDbConnection
            _TenantService = pTenantService
        End Sub

        ''' <summary>
        ''' Works only on rows produced by SQLSelectString, because each column is looked up under
        ''' its alias-prefixed name. String values also pass through the entity's setters, so text
        ''' longer than the caps is cut there.
        ''' </summary>
        Friend Shared Function CreateEntityFromDataRow(pDataRow As SD.DataRow) As MailOrdner
            Dim entityL As New MailOrdner
            entityL.RecordNr = DbConvert.CInt(pDataRow($"{TableAlias}RecordNr"))
            entityL.OrdnerName = DbConvert.CStr(pDataRow($"{TableAlias}OrdnerName"))
            entityL.ComputerUser = DbConvert.CStr(pDataRow($"{TableAlias}ComputerUser"))
            entityL.UeberwachungsOrdner = DbConvert.CBool(pDataRow($"{TableAlias}UeberwachungsOrdner"))
            entityL.AbgeschlosseneProjekteOrdner = DbConvert.CBool(pDataRow($"{TableAlias}AbgeschlosseneProjekteOrdner"))
            entityL.Anzeigen = DbConvert.CBool(pDataRow($"{TableAlias}Anzeigen"))
            entityL.DefaultOrdner = DbConvert.CBool(pDataRow($"{TableAlias}DefaultOrdner"))
            entityL.GeaendertWann = DbConvert.CDate(pDataRow($"{TableAlias}GeaendertWann"))
            entityL.GeaendertWer = DbConvert.CStr(pDataRow($"{TableAlias}GeaendertWer"))
            Return entityL
        End Function

        ''' <summary>
        ''' Keys equal the parameter names in the generated insert and update texts, without the @.
        ''' RecordNr is included here, and Insert and Update remove it as their statements need.
        ''' </summary>
        Private Function CreateParamsDictFromEntity(pEntity As MailOrdner) As Dictionary(Of String, Object)
            Dim dicParamsL As New Dictionary(Of String, Object)
            dicParamsL.Add("RecordNr", pEntity.RecordNr)
            dicParamsL.Add("OrdnerName", pEntity.OrdnerName)
            dicParamsL.Add("ComputerUser", pEntity.ComputerUser)
            dicParamsL.Add("UeberwachungsOrdner", pEntity.UeberwachungsOrdner)
            dicParamsL.Add("AbgeschlosseneProjekteOrdner", pEntity.AbgeschlosseneProjekteOrdner)
            dicParamsL.Add("Anzeigen", pEntity.Anzeigen)
            dicParamsL.Add("DefaultOrdner", pEntity.DefaultOrdner)
            dicParamsL.Add("GeaendertWann", pEntity.GeaendertWann)
            dicParamsL.Add("GeaendertWer", pEntity.GeaendertWer)
            Return dicParamsL
        End Function

        ''' <summary>
        ''' Builds the condition shared by GetListByComputerUser and DeleteByComputerUser. It
        ''' matches the given user's ordinary folders, which have neither the UeberwachungsOrdner
        ''' nor the AbgeschlosseneProjekteOrdner flag set. It also matches every folder with one of
        ''' those flags that belongs to the same user when the setting is user-specific, or to no
        ''' user when it is not. Parameters get numbered names because Dictionary.Add throws on a
        ''' duplicate key, so the caller's dictionary must not already hold them.
        ''' </summary>
        Private Function CreateSQLStringComputerUser(pstrComputerUser As String, pbolMailUeberwachungBenutzerSpez As Boolean, pstrTableAlias As String,
                                                     ByRef prefdicParams As Dictionary(Of String, Object)) As String

            Dim strSQLL As String

            ' A comparison with NULL is never true in SQL, so the explicit is null test is what
            ' lets rows with an unset flag count as ordinary folders.
            strSQLL = "((" & pstrTableAlias & ".UeberwachungsOrdner <> @TRUE1 or " & pstrTableAlias & ".UeberwachungsOrdner is null) and "
            strSQLL = strSQLL & "(" & pstrTableAlias & ".AbgeschlosseneProjekteOrdner <> @TRUE2 or " & pstrTableAlias & ".AbgeschlosseneProjekteOrdner is null) and "
            strSQLL = strSQLL & pstrTableAlias & ".ComputerUser=@ComputerUser1) "
            prefdicParams.Add("TRUE1", True)
            prefdicParams.Add("TRUE2", True)
            prefdicParams.Add("ComputerUser1", pstrComputerUser)

            strSQLL = strSQLL & "or ((" & pstrTableAlias & ".UeberwachungsOrdner = @TRUE3 or " & pstrTableAlias & ".AbgeschlosseneProjekteOrdner = @TRUE4) and "
            prefdicParams.Add("TRUE3", True)
            prefdicParams.Add("TRUE4", True)
            If pbolMailUeberwachungBenutzerSpez Then
                strSQLL = strSQLL & pstrTableAlias & ".ComputerUser=@ComputerUser2"
                prefdicParams.Add("ComputerUser2", pstrComputerUser)
            Else
                ' Without user-specific mode, special folders are shared: only those stored with
                ' an empty or null user match, whatever user is passed.
                strSQLL = strSQLL & "(" & pstrTableAlias & ".ComputerUser = '' or " & pstrTableAlias & ".ComputerUser is null)"
            End If
            strSQLL = strSQLL & ")"
            Return strSQLL
        End Function

        Public Sub Delete(pintRecordNr As Integer, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try

                Dim strSQLL = "delete from " & FullTableName & " where [RecordNr] = @RecordNr"
                Dim dicParamsL As New Dictionary(Of String, Object)
                dicParamsL.Add("RecordNr", pintRecordNr)

                SqlHelper.ExcecuteNonQuery(ConnectionString, strSQLL, dicParamsL)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Uses the same condition as GetListByComputerUser, so it deletes the rows that method
        ''' returns for the same arguments, including shared special folders when the setting is not
        ''' user-specific.
        ''' </summary>
        Public Sub DeleteByComputerUser(pstrComputerUser As String, pbolMailUeberwachungBenutzerSpez As Boolean,
                                        ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try
                Dim dicParamsL As New Dictionary(Of String, Object)
                Dim strSQLL As String = "delete from " & FullTableName
                ' The table name itself is passed as prefix because this delete statement gives
                ' the table no alias, and the column references must use the name the statement
                ' uses.
                strSQLL = strSQLL &
                    " where " & CreateSQLStringComputerUser(pstrComputerUser, pbolMailUeberwachungBenutzerSpez,
                                                        FullTableName, dicParamsL)

                SqlHelper.ExcecuteNonQuery(ConnectionString, strSQLL, dicParamsL)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Returns the first row matching both name and user, or Nothing when none matches or the
        ''' query fails. An empty or Nothing argument also matches rows where that column is null.
        ''' </summary>
        Public Function GetByOrdnerNameComputerUser(pstrOrdnerName As String, pstrComputerUser As String, ByRef prefstrErrMsg As String) As MailOrdner
            Dim entityL As MailOrdner = Nothing
            prefstrErrMsg = ""
            Try

                ' For OrdnerName "Inbox" and ComputerUser "" the text becomes where
                ' (ArchivMailOr.[OrdnerName] = @OrdnerName) and (ArchivMailOr.[ComputerUser] =
                ' @ComputerUser or ArchivMailOr.[ComputerUser] is null).
                Dim strSQLL = "where (" & TableAlias & ".[OrdnerName] = @OrdnerName" & If(String.IsNullOrEmpty(pstrOrdnerName), " or " & TableAlias & ".[OrdnerName] is null)", ")")
                strSQLL &= " and (" & TableAlias & ".[ComputerUser] = @ComputerUser" & If(String.IsNullOrEmpty(pstrComputerUser), " or " & TableAlias & ".[ComputerUser] is null)", ")")
                Dim dicParamsL As New Dictionary(Of String, Object)
                dicParamsL.Add("OrdnerName", pstrOrdnerName)
                dicParamsL.Add("ComputerUser", pstrComputerUser)

                Dim lstEntitiesL As List(Of MailOrdner) = GetList(strSQLL, dicParamsL, prefstrErrMsg)

                ' The select has no order by, so when several rows match, which one comes first is
                ' up to the database.
                If lstEntitiesL.Count > 0 Then
                    entityL = lstEntitiesL(0)
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return entityL
        End Function

        Public Function GetByRecordNr(pintRecordNr As Integer, ByRef prefstrErrMsg As String) As MailOrdner
            Dim entityL As MailOrdner = Nothing
            prefstrErrMsg = ""
            Try
                Dim strSQLL As String = "where " & TableAlias & ".[RecordNr] = @RecordNr"
                Dim dicParamsL As New Dictionary(Of String, Object)
                dicParamsL.Add("RecordNr", pintRecordNr)

                Dim lstEntitiesL As List(Of MailOrdner) = GetList(strSQLL, dicParamsL, prefstrErrMsg)

                If lstEntitiesL.Count > 0 Then
                    entityL = lstEntitiesL(0)
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return entityL
        End Function

        ''' <summary>
        ''' pstrAddSQL is appended after the cached select with one space, so it must be a where
        ''' clause whose columns are unqualified or prefixed with TableAlias. On failure the message
        ''' is set and an empty list is returned, so callers can check Count without a null test.
        ''' </summary>
        Private Function GetList(pstrAddSQL As String, pdicParams As Dictionary(Of String, Object),
                                 ByRef prefstrErrMsg As String) As List(Of MailOrdner)
            Dim lstEntitiesL As New List(Of MailOrdner)
            prefstrErrMsg = ""
            Try

                Dim sqlSelectL = SQLSelectString & " " & pstrAddSQL
                Dim dtL = SqlHelper.ExecuteQuery(ConnectionString, sqlSelectL, pdicParams)

                lstEntitiesL = dtL.Rows.OfType(Of SD.DataRow).Select(AddressOf CreateEntityFromDataRow).ToList

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return lstEntitiesL
        End Function

        ''' <summary>
        ''' Passes TableAlias as prefix so the condition matches the alias in the cached select; the
        ''' message is reset inside GetList rather than here.
        ''' </summary>
        Public Function GetListByComputerUser(pstrComputerUser As String, pbolMailUeberwachungBenutzerSpez As Boolean,
                                              ByRef prefstrErrMsg As String) As List(Of MailOrdner)
            Dim lstEntitiesL As New List(Of MailOrdner)
            Try

                Dim dicParamsL As New Dictionary(Of String, Object)
                Dim strSQLL As String = "where " &
                    CreateSQLStringComputerUser(pstrComputerUser, pbolMailUeberwachungBenutzerSpez, TableAlias,
                                                dicParamsL)

                lstEntitiesL = GetList(strSQLL, dicParamsL, prefstrErrMsg)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return lstEntitiesL
        End Function

        Public Function GetUeberwachungsOrdner(pstrComputerUser As String, pbolMailUeberwachungBenutzerSpez As Boolean,
                                               ByRef prefstrErrMsg As String) As MailOrdner
            Dim entityL As MailOrdner = Nothing
            prefstrErrMsg = ""
            Try
                ' Columns are unqualified here, which works because the select reads from one
                ' table only. With the user-specific setting off, only a monitoring folder stored
                ' without a user is found.
                Dim strSQLL As String = "where UeberwachungsOrdner = @TRUE"
                Dim dicParamsL As New Dictionary(Of String, Object)
                dicParamsL.Add("TRUE", True)
                If pbolMailUeberwachungBenutzerSpez Then
                    strSQLL &= " and ComputerUser = @ComputerUser"
                    dicParamsL.Add("ComputerUser", pstrComputerUser)
                Else
                    strSQLL &= " and (ComputerUser = '' or ComputerUser is null)"
                End If

                Dim lstEntitiesL As List(Of MailOrdner) = GetList(strSQLL, dicParamsL, prefstrErrMsg)

                If lstEntitiesL.Count > 0 Then
                    entityL = lstEntitiesL(0)
                End If

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
            Return entityL
        End Function

        ''' <summary>
        ''' Saves a new row using the cached insert text. The entity's RecordNr is neither sent nor
        ''' updated afterwards, so a caller needing the new number has to read the row again.
        ''' </summary>
        Public Sub Insert(pEntity As MailOrdner, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try

                Dim sqlInsertL = SQLInsertString
                Dim dicParamsL = CreateParamsDictFromEntity(pEntity)
                dicParamsL.Remove("RecordNr")
                SqlHelper.ExcecuteNonQuery(ConnectionString, sqlInsertL, dicParamsL)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

        ''' <summary>
        ''' Writes all eight column values of the entity to the row whose RecordNr equals
        ''' pEntity.RecordNr; when no row has that number the statement changes nothing.
        ''' </summary>
        Public Sub Update(pEntity As MailOrdner, ByRef prefstrErrMsg As String)
            prefstrErrMsg = ""
            Try

                Dim strSQLL = SQLUpdateString
                strSQLL = strSQLL & " where [RecordNr] = @RecordNr"
                Dim dicParamsL = CreateParamsDictFromEntity(pEntity)
                dicParamsL.Remove("RecordNr")

                Dim lstParamsL As New Dictionary(Of String, Object)
                dicParamsL.ToList.ForEach(Sub(ByVal kvp As KeyValuePair(Of String, Object))
                                              lstParamsL.Add(kvp.Key, kvp.Value)
                                          End Sub)

                ' RecordNr is added back last so that it fills the @RecordNr of the where clause
                ' appended above.
                lstParamsL.Add("RecordNr", pEntity.RecordNr)
                SqlHelper.ExcecuteNonQuery(ConnectionString, strSQLL, lstParamsL)

            Catch ex As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            End Try
        End Sub

    End Class

End Namespace
