' Reads and writes image records for one address type in the table "Bilder", inside a database
' chosen by that address type. Each instance is bound to a DataAccess object and an EnumAdressArt.
' DBName, TableName and TableAlias together shape the insert, select and update SQL, which each
' instance builds once and caches. The shared DBColumns order drives the SQL text, the parameter
' order and the reader mapping, so these three must stay in step. Every public operation catches
' its exceptions and returns the message through a ByRef string, so callers must check that string
' instead of expecting a throw.
Imports System.Text
Imports Common.VB.Classes

Namespace Classes.Repositories
    ''' <summary>
    ''' Repository class for KundenBild entities
    ''' </summary>
    ''' <remarks>
    ''' Note that this class performs standard CRUD operations and does
    ''' not commit any changes to the database
    ''' </remarks>
    Public Class KundenBildRepository

        ''' <summary>
        ''' Fixed at construction; it decides DBName and, through it, the cached SQL and the alias,
        ''' so one instance never switches databases.
        ''' </summary>
        Private ReadOnly _AdressArt As EnumAdressArt
        Private ReadOnly Property AdressArt As EnumAdressArt
            Get
                Return _AdressArt
            End Get
        End Property


        ''' <summary>
        ''' Owned by the caller; every query and command goes through it, passing DBName() as the
        ''' target database.
        ''' </summary>
        Private ReadOnly _DA As DataAccess
        Private ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        ''' <summary>
        ''' Create a new instance of the repository class
        ''' </summary>
        ''' <param name="pDA">Database access object to be used</param>
        ''' <param name="penuAdressArt">Flag to indicate the address type the image corresponds to</param>
        ''' <remarks></remarks>
        Public Sub New(
            pDA As DataAccess,
            penuAdressArt As EnumAdressArt
        )
            _DA = pDA
            _AdressArt = penuAdressArt
        End Sub

        ' list of table columns, in same order as fields in CreateEntityFromDataReader()
        Public Shared ReadOnly Property DBColumns As List(Of String)
            Get
                ' Shared by all instances and built on first access; the same list object is
                ' returned each time, so callers copy it before removing entries.
                Static s_DBColumns As List(Of String) = Nothing

                If IsNothing(s_DBColumns) Then
                    ' initial setup of list
                    s_DBColumns = New List(Of String)
                    With s_DBColumns
                        .Add("RecordNr")    ' primary key
                        .Add("Kundennr")
                        .Add("Baustellennr")
                        .Add("Ansprechnr")
                        .Add("Dateiname")
                        .Add("Notizen")
                        .Add("Datum")
                    End With
                End If

                Return s_DBColumns
            End Get
        End Property

        ''' <summary>
        ''' Create a new instance of the entity class from a DataAccess.DBSelect result set
        ''' </summary>
        ''' <param name="pDataReader">Result record as an IDataReader object</param>
        ''' <returns>New entity object</returns>
        ''' <remarks></remarks>
        Friend Function CreateEntityFromDataReader(
            pDataReader As System.Data.IDataReader
        ) As Classes.Entities.KundenBild
            ' Columns are read by the aliased names produced in SQLSelectString, such as
            ' "SKundeBilderRecordNr" for AdressArt Kunde, so a column read here must also be
            ' listed in DBColumns.
            Return New Classes.Entities.KundenBild() With {
                .RecordNr = DataAccess.CInt(pDataReader(Me.TableAlias & "RecordNr")),
                .Kundennr = DataAccess.CStr(pDataReader(Me.TableAlias & "Kundennr")),
                .Baustellennr = DataAccess.CInt(pDataReader(Me.TableAlias & "Baustellennr")),
                .Ansprechnr = DataAccess.CInt(pDataReader(Me.TableAlias & "Ansprechnr")),
                .Dateiname = DataAccess.CStr(pDataReader(Me.TableAlias & "Dateiname")),
                .Notizen = DataAccess.CStr(pDataReader(Me.TableAlias & "Notizen")),
                .Datum = DataAccess.CStr(pDataReader(Me.TableAlias & "Datum"))
            }
        End Function

        ''' <summary>
        ''' Create a dictionary for passing parameters to the database
        ''' </summary>
        ''' <param name="pEntity">Source entity object</param>
        ''' <returns>Filled parameter dictionary</returns>
        ''' <remarks></remarks>
        Private Function CreateParamsDictFromEntity(
            pEntity As Classes.Entities.KundenBild
        ) As Dictionary(Of String, Object)
            ' Keys match the @parameter names in the cached SQL, and they are added in DBColumns
            ' order so that the parameter order follows the order the placeholders appear in.
            Dim objParams As New Dictionary(Of String, Object)
            objParams.Add("RecordNr", pEntity.RecordNr)
            objParams.Add("Kundennr", pEntity.Kundennr)
            objParams.Add("Baustellennr", pEntity.Baustellennr)
            objParams.Add("Ansprechnr", pEntity.Ansprechnr)
            objParams.Add("Dateiname", pEntity.Dateiname)
            objParams.Add("Notizen", pEntity.Notizen)
            objParams.Add("Datum", pEntity.Datum)
            Return objParams
        End Function

        ''' <summary>
        ''' Table name in the entity database
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared ReadOnly Property TableName As String
            Get
                Return "Bilder"
            End Get
        End Property
        Public Function DBName() As String
            Dim strDBName As String = ""

            ' Manuell or any unlisted value gives an empty name, which then flows into
            ' GetTableName, the SQL and the alias.
            Select Case Me.AdressArt
                Case EnumAdressArt.Kunde
                    strDBName = "SKunde"
                Case EnumAdressArt.Interessent
                    strDBName = "SInter"
                Case EnumAdressArt.Lieferant
                    strDBName = "SLiefe"
                Case EnumAdressArt.Architekt
                    strDBName = "SArchi"
                Case EnumAdressArt.Sonstige
                    strDBName = "SAdres"
                Case Else
                    strDBName = ""
            End Select

            Return strDBName
        End Function
        ''' <summary>
        ''' SQL insert statement
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private ReadOnly Property SQLInsertString As String
            Get
                ' A Static local in an instance property is kept per instance, so each repository
                ' builds its insert text once from its own DBName.
                Static s_Sql As String = ""

                If String.IsNullOrEmpty(s_Sql) Then
                    Dim objNewColumns As New List(Of String)
                    Dim objSQL As New StringBuilder

                    ' Works on a copy so that removing RecordNr does not change the shared
                    ' DBColumns list.
                    objNewColumns.AddRange(Me.DBColumns)
                    objNewColumns.Remove("RecordNr")

                    Dim objParamList As New List(Of String)()
                    ' Parameter names cannot hold spaces or hyphens, so these become underscores;
                    ' none of the current columns contain them, so each name equals its column
                    ' name and its dictionary key.
                    objNewColumns.ForEach(Sub(col) objParamList.Add(col.Replace(" ", "_").Replace("-", "_")))

                    objSQL.Append("insert into " & Me.DA.GetTableName(DBName(), Me.TableName))
                    objSQL.Append(" ([" & String.Join("], [", objNewColumns) & "])")
                    ' Yields, for example, "([Kundennr], [Baustellennr], ...) values (@Kundennr,
                    ' @Baustellennr, ...)", with RecordNr left out of both lists.
                    objSQL.Append(" values (@" & String.Join(", @", objParamList) & ")")

                    s_Sql = objSQL.ToString
                End If

                Return s_Sql
            End Get
        End Property

        ''' <summary>
        ''' SQL select statement for all columns
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private ReadOnly Property SQLSelectString As String
            Get
                Static s_Sql As String = ""

                If String.IsNullOrEmpty(s_Sql) Then
                    Dim objSQL As New StringBuilder

                    objSQL.Append("select ")
                    ' Every column is qualified by the alias and renamed to alias plus column,
                    ' e.g. "SKundeBilder.[Datum] as [SKundeBilderDatum]", which keeps the names
                    ' distinct when other tables join in.
                    Me.DBColumns.ForEach(Sub(strCol As String)
                                             objSQL.Append(Me.TableAlias & ".[" & strCol & "] as [" & Me.TableAlias & strCol & "], ")
                                         End Sub)
                    ' Drops the ", " left after the last column.
                    objSQL.Remove(objSQL.Length - 2, 2)

                    ' No where clause is added here; GetList appends one after a space.
                    objSQL.Append(" from " & Me.DA.GetTableName(DBName(), Me.TableName) & " as " & Me.TableAlias)

                    s_Sql = objSQL.ToString
                End If

                Return s_Sql
            End Get
        End Property

        Private ReadOnly Property SQLUpdateString As String
            Get
                ' Cached per instance like the insert text; it holds only the "set" list, and
                ' Update appends the where clause on each call.
                Static s_Sql As String = ""

                If String.IsNullOrEmpty(s_Sql) Then
                    Dim objSQL As New StringBuilder
                    Dim objNewColumns As New List(Of String)

                    ' Copies the list and removes RecordNr so the key is never overwritten; it is
                    ' used only in the where clause.
                    objNewColumns.AddRange(Me.DBColumns)
                    objNewColumns.Remove("RecordNr")

                    objSQL.Append("update " & Me.DA.GetTableName(DBName(), Me.TableName) & " set ")
                    objNewColumns.ForEach(Sub(strColName As String)
                                              objSQL.Append("[" & strColName & "]=@" & strColName.Replace(" ", "_").Replace("-", "_") & ", ")
                                          End Sub)
                    ' Removes the trailing ", " left by the loop.
                    objSQL.Remove(objSQL.Length - 2, 2)

                    s_Sql = objSQL.ToString
                End If

                Return s_Sql
            End Get
        End Property


        Friend ReadOnly Property TableAlias As String
            ' The Table Alias is a unique identifier for the current entity


            Get
                ' Takes up to six characters of each name, e.g. "SKunde" & "Bilder" =
                ' "SKundeBilder"; with Manuell the alias is just "Bilder".
                Return Strings.Left(Me.DBName, 6) & Strings.Left(Me.TableName, 6)
            End Get
        End Property
        ''' <summary>
        ''' Delete records from a database table, for a given Kundennr, Baustellennr and Dateiname
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Delete(
            pstrKundennr As String,
            pintBaustellennr As Integer,
            pstrDateiname As String,
            ByRef prefstrErrMsg As String
        )
            Dim strSQL As String
            Dim dicParams As Dictionary(Of String, Object)

            prefstrErrMsg = ""
            Try
                strSQL = "delete from " & Me.DA.GetTableName(DBName(), Me.TableName)
                ' An empty Kundennr also matches NULL rows, so a blank key deletes both stored
                ' empty strings and NULLs.
                strSQL &= " where ([Kundennr] = @Kundennr" & If(String.IsNullOrEmpty(pstrKundennr), " or [Kundennr] is null)", ")")
                ' A Baustellennr of 0 is treated as "no site" and also matches NULL.
                strSQL &= " and ([Baustellennr] = @Baustellennr" & If(pintBaustellennr = 0, " or [Baustellennr] is null)", ")")
                strSQL &= " and ([Dateiname] = @Dateiname" & If(String.IsNullOrEmpty(pstrDateiname), " or [Dateiname] is null)", ")")

                dicParams = New Dictionary(Of String, Object)
                dicParams.Add("Kundennr", pstrKundennr)
                dicParams.Add("Baustellennr", pintBaustellennr)
                dicParams.Add("Dateiname", pstrDateiname)
                ' Every matching row is removed, not just one; failures land in prefstrErrMsg.
                Me.DA.DBNonQuery(DBName(), strSQL, dicParams)
            Catch e As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(e, True)
            End Try
        End Sub

        ''' <summary>
        ''' Retrieve one record from a database table, for a given Kundennr, Baustellennr and Dateiname
        ''' </summary>
        ''' <remarks></remarks>
        Public Function GetByKundennrBaustellennrDateiname(
            pstrKundennr As String,
            pintBaustellennr As Integer,
            pstrDateiname As String,
            ByRef prefstrErrMsg As String
        ) As Classes.Entities.KundenBild
            Dim objReturnEntity As Classes.Entities.KundenBild = Nothing
            Dim strSQLWhere As String
            Dim objEntities As List(Of Classes.Entities.KundenBild)
            Dim dicParams As Dictionary(Of String, Object)

            prefstrErrMsg = ""
            Try
                ' Uses the same empty-or-NULL rules as Delete, but with alias-qualified columns
                ' because the text is appended to SQLSelectString.
                strSQLWhere = "where (" & Me.TableAlias & ".[Kundennr] = @Kundennr" & If(String.IsNullOrEmpty(pstrKundennr), " or " & Me.TableAlias & ".[Kundennr] is null)", ")")
                strSQLWhere &= " and (" & Me.TableAlias & ".[Baustellennr] = @Baustellennr" & If(pintBaustellennr = 0, " or " & Me.TableAlias & ".[Baustellennr] is null)", ")")
                strSQLWhere &= " and ("
                ' The file name comparison ignores its first two characters on both sides; SQL
                ' Server needs substring with an explicit length (1000 here), while the other
                ' engine's mid takes the rest of the string.
                If DA.DBType = DataAccess.EnumDBType.SQL Then
                    strSQLWhere &= "substring(" & Me.TableAlias & ".[Dateiname], 3, 1000) = @Dateiname"
                Else
                    strSQLWhere &= "mid(" & Me.TableAlias & ".[Dateiname], 3) = @Dateiname"
                End If
                strSQLWhere &= If(String.IsNullOrEmpty(pstrDateiname), " or " & Me.TableAlias & ".[Dateiname] is null)", ")")

                dicParams = New Dictionary(Of String, Object)
                dicParams.Add("Kundennr", pstrKundennr)
                dicParams.Add("Baustellennr", pintBaustellennr)
                ' The parameter gets the same two characters removed, so "ab12.jpg" stored and
                ' "xy12.jpg" passed both compare as "12.jpg".
                dicParams.Add("Dateiname", Mid(pstrDateiname, 3))
                ' GetList returns an empty list on error and sets prefstrErrMsg, so the Count
                ' check stays valid; when several rows match, the first one returned is used.
                objEntities = GetList(strSQLWhere, dicParams, prefstrErrMsg)
                If objEntities.Count > 0 Then
                    objReturnEntity = objEntities(0)
                End If
            Catch e As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(e, True)
            End Try

            Return objReturnEntity
        End Function
        ''' <summary>
        ''' Retrieve one record from a database table, for a given RecordNr
        ''' </summary>
        ''' <param name="pintRecordNr"></param>
        ''' <param name="prefstrErrMsg"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetByRecordNr(
            pintRecordNr As Integer,
            ByRef prefstrErrMsg As String
        ) As Classes.Entities.KundenBild
            Dim objReturnEntity As Classes.Entities.KundenBild = Nothing
            Dim strSQLWhere As String
            Dim objEntities As List(Of Classes.Entities.KundenBild)
            Dim dicParams As Dictionary(Of String, Object)

            prefstrErrMsg = ""
            Try
                ' When no row matches, Nothing is returned and prefstrErrMsg stays empty, so
                ' callers must test for Nothing as well as for an error message.
                strSQLWhere = "where " & Me.TableAlias & ".[RecordNr] = @RecordNr"

                dicParams = New Dictionary(Of String, Object)
                dicParams.Add("RecordNr", pintRecordNr)

                objEntities = GetList(strSQLWhere, dicParams, prefstrErrMsg)
                If objEntities.Count > 0 Then
                    objReturnEntity = objEntities(0)
                End If
            Catch e As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(e, True)
            End Try

            Return objReturnEntity
        End Function

        ''' <summary>
        ''' Retrieve a list of KundenBild records as entity objects
        ''' </summary>
        ''' <param name="pstrAddSQL">Additional SQL directive (e.g. "where Kundennr = @Kundennr")</param>
        ''' <param name="pdicParams">Parameters to be passed to the database query</param>
        ''' <returns>List of KundenBild entity objects</returns>
        ''' <remarks></remarks>
        Private Function GetList(
            pstrAddSQL As String,
            pdicParams As Dictionary(Of String, Object),
            ByRef prefstrErrMsg As String
        ) As List(Of Classes.Entities.KundenBild)
            Dim listEntities As New List(Of Classes.Entities.KundenBild)
            Dim strSQL As String

            prefstrErrMsg = ""
            Try
                ' The extra clause is appended after a space; an empty clause selects all rows.
                strSQL = Me.SQLSelectString & " " & pstrAddSQL

                ' Rows are mapped by CreateEntityFromDataReader; OfType keeps only KundenBild
                ' objects. If the call throws, the empty list made above is returned.
                listEntities = Me.DA.DBSelect(
                    DBName(),
                    strSQL,
                    pdicParams,
                    AddressOf Me.CreateEntityFromDataReader,
                    Nothing
                ).OfType(Of Classes.Entities.KundenBild).ToList
            Catch e As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(e, True)
            End Try

            Return listEntities
        End Function

        ''' <summary>
        ''' Retrieve a list of all KundenBild records as entity objects
        ''' </summary>
        ''' <returns>List of KundenBild entity objects</returns>
        ''' <remarks></remarks>
        Public Function GetList(
            ByRef prefstrErrMsg As String
        ) As List(Of Classes.Entities.KundenBild)
            Dim listEntities As List(Of Classes.Entities.KundenBild)

            ' Passes no where clause and no parameters, so every image row in this address type's
            ' database is loaded.
            listEntities = GetList("", Nothing, prefstrErrMsg)

            Return listEntities
        End Function

        ''' <summary>
        ''' Create a new record in the database for an entity object
        ''' </summary>
        ''' <param name="pEntity">New entity object</param>
        ''' <remarks></remarks>
        Public Sub Insert(
            pEntity As Classes.Entities.KundenBild,
            ByRef prefstrErrMsg As String
        )
            Dim strSQL As String
            Dim objParams As Dictionary(Of String, Object)

            prefstrErrMsg = ""
            Try
                strSQL = Me.SQLInsertString
                objParams = CreateParamsDictFromEntity(pEntity)
                ' RecordNr is not in the insert column list, so its parameter is removed to keep
                ' the dictionary in line with the placeholders.
                objParams.Remove("RecordNr")
                Me.DA.DBNonQuery(DBName(), strSQL, objParams)
            Catch e As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(e, True)
            End Try
        End Sub

        ''' <summary>
        ''' Update an existing database record from an entity object
        ''' </summary>
        ''' <param name="pEntity">Entity object</param>
        ''' <remarks></remarks>
        Public Sub Update(
            pEntity As Classes.Entities.KundenBild,
            ByRef prefstrErrMsg As String
        )
            Dim strSQL As String
            Dim objParams As Dictionary(Of String, Object)
            Dim objUpdateParams As Dictionary(Of String, Object)

            prefstrErrMsg = ""
            Try
                strSQL = Me.SQLUpdateString
                ' Without this clause the cached update would change every row in the table.
                strSQL &= " where [RecordNr] = @RecordNr"

                objParams = CreateParamsDictFromEntity(pEntity)
                objParams.Remove("RecordNr")

                objUpdateParams = New Dictionary(Of String, Object)
                objParams.ToList.ForEach(Sub(kvp) objUpdateParams.Add(kvp.Key, kvp.Value))
                ' RecordNr is added after the set values so that the dictionary order follows the
                ' order the placeholders appear in the statement.
                objUpdateParams.Add("RecordNr", pEntity.RecordNr)

                Me.DA.DBNonQuery(DBName(), strSQL, objUpdateParams)
            Catch e As Exception
                prefstrErrMsg = ErrorHelper.GetErrMsg(e, True)
            End Try
        End Sub

    End Class
End Namespace
