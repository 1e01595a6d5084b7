' Wraps SQL Server merge-replication system procedures and schema queries for one database, always
' passing the database name as the publication name. Each public method takes server, user,
' password and database, builds a SQL-authentication connection string from them, opens its own
' connection, runs one call and then disposes of the connection, so the only state shared between
' calls is the injected logger. Failures are logged and turned into False, an empty list or a
' silent return. TabelleInReplikationEinfuegen first asks TableHasIdentityColumn, which unlike the
' other methods rethrows, and uses its answer to choose how sp_addmergearticle manages identity
' ranges.
Imports System.Data.SqlClient
Imports Microsoft.Extensions.Logging


Namespace Classes
Public Class Replikation

    Private ReadOnly _logger As ILogger

    Sub New(logger As ILogger)
        _logger = logger
    End Sub

    Public Function ReplikationEingerichtet(pstrServer As String, pstrUser As String, pstrPasswort As String, pstrDatenbank As String) As Boolean

        ' The result stays False when the call fails, when no rows come back, or when no
        ' publication name equals the database name.
        ReplikationEingerichtet = False

        Try

            Dim mvarConnection As New SqlConnection
            mvarConnection.ConnectionString = "Data Source=" & pstrServer & "; Initial catalog =" & pstrDatenbank & "; Integrated Security=False; User ID =" & pstrUser & "; Password=" & pstrPasswort

            ' The bare procedure name is sent as command text; SQL Server runs a procedure name
            ' that stands alone at the start of a batch.
            Dim strSQL As String = "sp_helpmergepublication"

            Using mvarConnection

                Dim mvarCommand As New SqlCommand(strSQL, mvarConnection)
                mvarConnection.Open()

                Dim mvarReader As SqlDataReader = mvarCommand.ExecuteReader()

                If mvarReader.HasRows Then

                    While mvarReader.Read()

                        ' A publication counts only when its name equals the database name. The
                        ' loop keeps reading after a match, and once the result is True nothing
                        ' sets it back to False.
                        If pstrDatenbank = (CType(mvarReader("Name"), String)) Then

                            ReplikationEingerichtet = True

                        End If

                    End While
                End If

                mvarReader.Close()

            End Using

        Catch ex As Exception
            ' Connection and procedure errors are only logged, so the caller gets False, exactly
            ' as if no publication existed.
            _logger.LogError(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False))
        End Try
    End Function

    Public Function GetTabellenRepliziert(pstrServer As String, pstrUser As String, pstrPasswort As String, pstrDatenbank As String) As List(Of String)

        Try

            Dim mvarListe As List(Of String) = New List(Of String)()

            Dim mvarConnection As New SqlConnection
            mvarConnection.ConnectionString = "Data Source=" & pstrServer & "; Initial catalog =" & pstrDatenbank & "; Integrated Security=False; User ID =" & pstrUser & "; Password=" & pstrPasswort

            Using mvarConnection
            Dim strSQL As String = "sp_helpmergearticle"

            Dim mvarCommand As New SqlCommand(strSQL, mvarConnection)

            mvarConnection.Open()

            Using mvarReader As SqlDataReader = mvarCommand.ExecuteReader()


                If mvarReader.HasRows Then

                    While mvarReader.Read()
                        ' Only rows whose Type column reads "10" are collected as table names;
                        ' "64" and every other value fall through without adding anything.
                        Select Case mvarReader("Type").ToString()
                            Case "10"
                                mvarListe.Add(mvarReader("Name").ToString())
                            Case "64"
                        End Select

                    End While
                End If

            End Using

            mvarConnection.Close()
            End Using
            ' The result is assigned only after the reader and the connection are disposed. On
            ' error the Catch returns a fresh empty list, which callers cannot tell apart from a
            ' publication that has no articles.
            GetTabellenRepliziert = mvarListe

        Catch ex As Exception

            _logger.LogError(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False))
            GetTabellenRepliziert = New List(Of String)
        End Try


    End Function

    Public Function GetAlleTabellenInDB(pstrServer As String, pstrUser As String, pstrPasswort As String, pstrDatenbank As String) As List(Of String)

        Try

            Dim mvarConnection As New SqlConnection()
            mvarConnection.ConnectionString = "Data Source=" & pstrServer & "; Initial catalog =" & pstrDatenbank & "; Integrated Security=False; User ID =" & pstrUser & "; Password=" & pstrPasswort

            Dim mvarCommand As New SqlCommand
            mvarCommand.Connection = mvarConnection

            Using mvarConnection
            mvarConnection.Open()

            ' The "Tables" schema restrictions are catalog, owner, table name and table type, in
            ' that order. Index 2 stays Nothing so every name matches, which leaves only dbo base
            ' tables of this database.
            Dim mvarRestrictions(3) As String
            mvarRestrictions(0) = pstrDatenbank
            mvarRestrictions(1) = "dbo"
            mvarRestrictions(3) = "BASE TABLE"

            Dim mvarListe As List(Of String) = New List(Of String)

            For Each row As DataRow In mvarConnection.GetSchema("Tables", mvarRestrictions).Rows

                Dim mvarTabelle As String = row("TABLE_NAME").ToString()

                ' Replication and system tables are dropped by prefix after upper-casing.
                ' "MSmerge_contents" becomes "MSMERGE_CONTENTS" and is skipped, and so is a user
                ' table such as "SystemLog", because "SYSTEMLOG" starts with "SYS". Or evaluates
                ' all four tests every time.
                If mvarTabelle.ToUpper().StartsWith("MSMERGE") = True _
                    Or mvarTabelle.ToUpper().StartsWith("MSDYN") = True _
                    Or mvarTabelle.ToUpper().StartsWith("SYS") = True _
                    Or mvarTabelle.ToUpper().StartsWith("MSREPL") = True _
                 Then Continue For

                mvarListe.Add(mvarTabelle)
            Next

            mvarConnection.Close()
            GetAlleTabellenInDB = mvarListe
            End Using
        Catch ex As Exception


            _logger.LogError(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False))
            ' Any failure yields an empty list, the same result as a database without tables.
            GetAlleTabellenInDB = New List(Of String)
        End Try

    End Function

    Public Function GetAlleSichtenInDB(pstrServer As String, pstrUser As String, pstrPasswort As String, pstrDatenbank As String) As List(Of String)

        Try

            Dim mvarConnection As New SqlConnection()
            mvarConnection.ConnectionString = "Data Source=" & pstrServer & "; Initial catalog =" & pstrDatenbank & "; Integrated Security=False; User ID =" & pstrUser & "; Password=" & pstrPasswort

            Dim mvarCommand As New SqlCommand
            mvarCommand.Connection = mvarConnection

            Using mvarConnection
            mvarConnection.Open()

            ' Uses the same restriction layout as GetAlleTabellenInDB, but with type "VIEW", so
            ' only dbo views of this database are listed.
            Dim mvarRestrictions(3) As String
            mvarRestrictions(0) = pstrDatenbank
            mvarRestrictions(1) = "dbo"
            mvarRestrictions(3) = "VIEW"

            Dim mvarListe As List(Of String) = New List(Of String)

            For Each row As DataRow In mvarConnection.GetSchema("Tables", mvarRestrictions).Rows

                Dim mvarSicht As String = row("TABLE_NAME").ToString()

                ' Applies the same prefix filter as for tables, so a view named "sysReport" is
                ' skipped as well.
                If mvarSicht.ToUpper().StartsWith("MSMERGE") = True _
                    Or mvarSicht.ToUpper().StartsWith("MSDYN") = True _
                    Or mvarSicht.ToUpper().StartsWith("SYS") = True _
                    Or mvarSicht.ToUpper().StartsWith("MSREPL") = True _
                 Then Continue For

                mvarListe.Add(mvarSicht)
            Next

            mvarConnection.Close()
            GetAlleSichtenInDB = mvarListe
            End Using
        Catch ex As Exception

            _logger.LogError(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False))

            ' Any failure yields an empty list, just like a database without views.
            GetAlleSichtenInDB = New List(Of String)
        End Try


    End Function

    Public Function ErzeugeNeuenSnapshot(pstrServer As String, pstrUser As String, pstrPasswort As String, pstrDatenbank As String) As Boolean

        Try

            ErzeugeNeuenSnapshot = False

            Dim mvarConnection As New SqlConnection

            mvarConnection.ConnectionString = "Data Source=" & pstrServer & "; Initial catalog =" & pstrDatenbank & "; Integrated Security=False; User ID =" & pstrUser & "; Password=" & pstrPasswort
            Using mvarConnection
            mvarConnection.Open()

            'Snapshot erzeugen
            Dim strSql As String = "exec sp_startpublication_snapshot @publication=@publication"

            Using mvarcommand As New SqlCommand(strSql, mvarConnection)

                mvarcommand.CommandType = CommandType.Text
                ' The publication name is the database name; a Nothing database name is sent as an
                ' empty string.
                mvarcommand.Parameters.AddWithValue("@publication", If(pstrDatenbank, String.Empty))
                mvarcommand.ExecuteNonQuery()

            End Using

            mvarConnection.Close()
            End Using
            ' True only means the procedure call returned without error; it does not say when the
            ' snapshot finishes.
            ErzeugeNeuenSnapshot = True

        Catch ex As Exception

            _logger.LogError(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False))
            ErzeugeNeuenSnapshot = False

        End Try

    End Function

    Public Sub TabelleAusReplikationEntfernen(pstrServer As String, pstrUser As String, pstrPasswort As String, pstrDatenbank As String, pstrTabelle As String)

        Try

            Dim mvarConnection As New SqlConnection
            mvarConnection.ConnectionString = "Data Source=" & pstrServer & "; Initial catalog =" & pstrDatenbank & "; Integrated Security=False; User ID =" & pstrUser & "; Password=" & pstrPasswort
            Using mvarConnection
            mvarConnection.Open()

            ' Both force flags are 1, so the article is dropped even when that invalidates the
            ' current snapshot or requires subscriptions to be reinitialized.
            Dim strSql As String = "exec sp_dropmergearticle @publication = @publication, @article = @article, @force_invalidate_snapshot = 1, @force_reinit_subscription = 1"

            Using mvarCommand As New SqlCommand(strSql, mvarConnection)

                mvarCommand.CommandType = CommandType.Text
                mvarCommand.Parameters.AddWithValue("@publication", If(pstrDatenbank, String.Empty))
                mvarCommand.Parameters.AddWithValue("@article", If(pstrTabelle, String.Empty))
                mvarCommand.ExecuteNonQuery()

            End Using
            End Using

        Catch ex As Exception

            ' Errors are only logged; the caller gets no sign of whether the article was removed.
            _logger.LogError(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False))

        End Try

    End Sub

    Public Sub TabelleInReplikationEinfuegen(pstrServer As String, pstrUser As String, pstrPasswort As String, pstrDatenbank As String, pstrTabelle As String)

        Dim mvarConnection As New SqlConnection
        Dim mvarConnectionString As String = "Data Source=" & pstrServer & "; Initial catalog =" & pstrDatenbank & "; Integrated Security=False; User ID =" & pstrUser & "; Password=" & pstrPasswort
        mvarConnection.ConnectionString = mvarConnectionString
        ' The connection is opened outside any Try, so a failure to connect reaches the caller
        ' without being logged, unlike in the other methods.
        mvarConnection.Open()

        Dim strSql As String = String.Empty
        ' The check runs on a second connection with the same string. If it fails the error is
        ' logged there and the table is not added.
        Dim blnIdentity As Boolean
        Try
            blnIdentity = TableHasIdentityColumn(mvarConnectionString, pstrTabelle)
        Catch
            mvarConnection.Close()
            Return
        End Try
        ' The two statements differ only in identity handling. With an identity column, the range
        ' option is 'Auto' and a publisher range of 100000, a subscriber range of 10000 and a
        ' threshold of 80 are passed. Without one, the option is 'Manual' and none of those three
        ' values are passed.
        If blnIdentity Then
            strSql = "exec sp_addmergearticle @publication = @publication, @article = @article, @source_owner = 'dbo', @source_object = @article, @type = 'table', @description = null, @creation_script = null, @pre_creation_cmd = 'drop', @schema_option = 0x000000000C034FD1, @identityrangemanagementoption = 'Auto', @destination_owner = 'dbo', @force_invalidate_snapshot = '1', @force_reinit_subscription = 1, @column_tracking = 'false', @subset_filterclause = null, @vertical_partition = 'false', @verify_resolver_signature = 1, @allow_interactive_resolver = 'false', @fast_multicol_updateproc = 'true', @check_permissions = 0, @subscriber_upload_options = 0, @delete_tracking = 'true', @compensate_for_errors = 'false', @stream_blob_columns = 'false', @partition_options = 0, @pub_identity_range = 100000, @identity_range = 10000, @threshold = 80"
        Else
            strSql = "exec sp_addmergearticle @publication = @publication, @article = @article, @source_owner = 'dbo', @source_object = @article, @type = 'table', @description = null, @creation_script = null, @pre_creation_cmd = 'drop', @schema_option = 0x000000000C034FD1, @identityrangemanagementoption = 'Manual', @destination_owner = 'dbo', @force_invalidate_snapshot = '1', @force_reinit_subscription = 1, @column_tracking = 'false', @subset_filterclause = null, @vertical_partition = 'false', @verify_resolver_signature = 1, @allow_interactive_resolver = 'false', @fast_multicol_updateproc = 'true', @check_permissions = 0, @subscriber_upload_options = 0, @delete_tracking = 'true', @compensate_for_errors = 'false', @stream_blob_columns = 'false', @partition_options = 0"
        End If

        Try

            Using mvarCommand As New SqlCommand(strSql, mvarConnection)

                mvarCommand.CommandType = CommandType.Text
                mvarCommand.Parameters.AddWithValue("@publication", If(pstrDatenbank, String.Empty))
                mvarCommand.Parameters.AddWithValue("@article", If(pstrTabelle, String.Empty))
                mvarCommand.ExecuteNonQuery()

            End Using

        Catch ex As Exception

            ' The table name is placed in front of the logged error. Close still runs afterwards
            ' because it follows the Try block.
            _logger.LogError("Fehler Tabelle: " & pstrTabelle & " konnte nicht in die Replikation aufgenommen werden" & vbNewLine & vbNewLine & Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False))

        End Try
        mvarConnection.Close()

    End Sub

    ''' <summary>
    ''' True when any column of the table reports an identity type. Errors are logged and
    ''' passed on to the caller.
    ''' </summary>
    Private Function TableHasIdentityColumn(pstrConnectionString As String, pstrTableName As String) As Boolean

        ' Stays False when the table has no columns, when sp_columns finds no table by that name,
        ' or when no column type mentions identity.
        TableHasIdentityColumn = False

        Dim mvarConnection As New SqlConnection
        mvarConnection.ConnectionString = pstrConnectionString

        Try
            Dim strSQL As String = "sp_columns @table_name=@table_name"

            Dim mvarCmd As New SqlCommand(strSQL, mvarConnection)
            mvarCmd.Parameters.AddWithValue("@table_name", If(pstrTableName, String.Empty))
            mvarConnection.Open()

            Using mvarReader As SqlDataReader = mvarCmd.ExecuteReader()

                If mvarReader.HasRows Then

                    While mvarReader.Read()

                        ' For an identity column the reported type name carries the word: "int
                        ' identity" upper-cased is "INT IDENTITY", where InStr finds "IDENTITY" at
                        ' position 5. The search stops at the first such column.
                        If InStr((mvarReader("TYPE_NAME").ToString().ToUpper()), "IDENTITY") > 0 Then

                            TableHasIdentityColumn = True
                            Exit While

                        End If

                    End While
                End If
            End Using

            mvarConnection.Close()

        Catch ex As Exception

            _logger.LogError(Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False))
            ' Rethrowing keeps the original exception, so the Catch in
            ' TabelleInReplikationEinfuegen can abandon the add.
            Throw
        Finally
            ' Closes the connection on the error path too; on success Close has already run, and
            ' closing a closed SqlConnection has no effect.
            mvarConnection.Close()
        End Try

    End Function

End Class
End Namespace
