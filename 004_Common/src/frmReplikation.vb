' Lets a user who has passed a login dialog pick a SQL Server instance and a database, shows that
' database's dbo tables and views in a tree, and rebuilds the merge publication named like the
' database from the checked nodes. Load fills the server list, and the connection test fills the
' database list. Each change of database calls TabellenReplikationEinlesen, which refills
' ListeTabellen and ListeSichten from sp_helpmergearticle and rebuilds the tree with the current
' articles checked. The rebuild button drops every listed article, re-adds every checked object
' whose drop did not fail, and starts a snapshot only if no step failed; otherwise the errors are
' listed in lstFehler. Every helper opens its own SqlConnection from the server, database, user
' and password controls, so those controls are the state all steps share.
Imports System.Data.SqlClient
Imports Common.Classes
Imports Common.Classes.Logging
Imports Common.Dialogs
Imports System.Data.Sql
Imports System.Windows


Public Class frmReplikation

    ''' <summary>
    ''' Names of the views that are articles of the publication, as last read by
    ''' TabellenReplikationEinlesen; DropAllTableFromReplication drops exactly these names.
    ''' </summary>
    Private _lisSichten As List(Of String)
    ''' <summary>
    ''' Names of the tables that are articles of the publication, filled and used in the same way as
    ''' _lisSichten.
    ''' </summary>
    Private _lisTabellen As List(Of String)
    ''' <summary>
    ''' The getter creates the list on first access, so callers never receive Nothing; assigning
    ''' Nothing only makes the next read start again with an empty list.
    ''' </summary>
    Public Property ListeSichten() As List(Of String)
        Get
            If IsNothing(_lisSichten) Then
                _lisSichten = New List(Of String)
            End If
            Return _lisSichten
        End Get
        Set(value As List(Of String))
            _lisSichten = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy creation as ListeSichten; TabellenReplikationEinlesen clears this list and refills
    ''' it on every read.
    ''' </summary>
    Public Property ListeTabellen() As List(Of String)
        Get
            If IsNothing(_lisTabellen) Then
                _lisTabellen = New List(Of String)
            End If
            Return _lisTabellen
        End Get
        Set(value As List(Of String))
            _lisTabellen = value
        End Set
    End Property

    Private _LoginUsers As List(Of LoginUser)
    ''' <summary>
    ''' Built once, on first read, with a single entry; Load passes it to the login dialog. The
    ''' property is read-only, but the list it returns can still be changed by callers.
    ''' </summary>
    Public ReadOnly Property LoginUsers() As List(Of LoginUser)
        Get
            If IsNothing(_LoginUsers) Then
                _LoginUsers = New List(Of LoginUser)
                Dim neuerUser As New LoginUser
                neuerUser.ID = "1"
                neuerUser.Name = "Admin"
                neuerUser.Password = "1"
                _LoginUsers.Add(neuerUser)
            End If
            Return _LoginUsers
        End Get
    End Property


#Region " Events "

    ''' <summary>
    ''' Removes the whole replication from the selected database through sp_removedbreplication,
    ''' after a warning. DefaultButton2 makes No the default, so pressing Enter does not remove
    ''' anything.
    ''' </summary>
    Private Sub Evt_btnReplikationLoeschen_Click(sender As System.Object, e As System.EventArgs) Handles btnReplikationLoeschen.Click

        Try
            Dim answer As MsgBoxResult = MsgBox("ACHTUNG! Hiermit entfernen Sie die komplette Veröffentlichung der Replikation. " _
            & "Eine Neuanlage ist nur im SQL-Server-Management-Studio möglich", MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2, "Replikation entfernen")

            If answer = MsgBoxResult.Yes Then
                ' The wait cursor is reset in the outer Finally, which also runs when the user
                ' answers No.
                Me.Cursor = Cursors.WaitCursor

                Dim conDB As New SqlConnection
                conDB.ConnectionString = "Data Source=" & cmbSQLServer.Text & "" _
                     & "; Initial catalog =" & cmbDatenbank.Text & "; Integrated Security=False;" _
                     & " User ID =" & txtbUser.Text & "" _
                     & "; Password=" & txtbPasswort.Text & ""


                Dim strSQL As String = "sp_removedbreplication"
                Dim comm As New SqlCommand(strSQL, conDB)
                Dim cmd As SqlCommand
                ' An exception from Open skips the inner Try and goes straight to the outer Catch,
                ' which shows it.
                conDB.Open()

                ' Ein SqlCommand Objekt aus der Connection instanzieren
                cmd = New SqlCommand(strSQL, conDB)

                Try
                    ' setzt den CommandType auf Stored Procedure
                    cmd.CommandType = CommandType.StoredProcedure

                    ' Stored Procedure ausführen
                    cmd.ExecuteNonQuery()
                Finally
                    If cmd IsNot Nothing Then cmd.Dispose()
                    conDB.Close()
                End Try
                ' Reached only when the procedure succeeded; the tree is rebuilt so the check
                ' marks no longer show the removed articles.
                TabellenReplikationEinlesen()
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the publication: drop all current articles, re-add the checked ones, then start a
    ''' snapshot or list the errors. Any exception that escapes is logged and shown, and the tree
    ''' refresh and the final message are skipped.
    ''' </summary>
    Private Sub Evt_btnReplikation_Click(sender As System.Object, e As System.EventArgs) Handles btnReplikation.Click
        Try
            ' ReplikationEingerichtet shows its own error and returns False when it cannot
            ' connect, so a connection failure also ends in the "Keine Replikation!!!" message.
            Dim blnReplikationEingerichtet As Boolean = ReplikationEingerichtet()

            If blnReplikationEingerichtet Then
                Dim strSQL As String = ""

                ' Meldung
                MsgBox("Replikation eingerichtet...Geduld, weitere Aktionen folgen.")
                Me.Cursor = Cursors.WaitCursor

                ' Listen deklarieren
                Dim dicDropErrorTables As New Dictionary(Of String, String)
                ' Each error dictionary maps an object name to the exception message; entries are
                ' written by indexer, so a repeated name keeps only its latest message.
                Dim dicDropErrorViews As New Dictionary(Of String, String)
                Dim dicAddErrorTables As New Dictionary(Of String, String)
                Dim dicAddErrorViews As New Dictionary(Of String, String)
                'Tabellen aus der Replikation entfernen
                DropAllTableFromReplication(dicDropErrorTables, dicDropErrorViews)
                'Tabellen in die Replikation neu aufnehmen
                AddTableToReplication(dicDropErrorTables, dicDropErrorViews, dicAddErrorTables, dicAddErrorViews)
                'Snapshot erzeugen

                If dicDropErrorTables.Count = 0 And dicAddErrorTables.Count = 0 And dicDropErrorViews.Count = 0 And dicAddErrorViews.Count = 0 Then
                    ' A snapshot is started only when all four dictionaries are empty. An
                    ' exception from it reaches the outer Catch, so the tree is not refreshed in
                    ' that case.
                    ErzeugeNeuenSnapshot()
                Else
                    Dim str As String = ""
                    ' The report is assembled in lstFehler.Text, section by section, and split
                    ' into list items at the end.
                    lstFehler.Items.Clear()
                    lstFehler.Text = "" 'Fehlerliste leeren

                    ' Tabellen entfernen
                    If dicDropErrorTables.Count > 0 Then
                        lstFehler.Text = "Folgende Tabellen konnten nicht aus der Replikation entfernt werden:" & vbNewLine

                        For Each errItem As KeyValuePair(Of String, String) In dicDropErrorTables
                            ' Each line reads "Tabelle:" plus name, a space and the message; for
                            ' example, key Kunde with message X becomes "Tabelle:Kunde X".
                            str = str & "" & "Tabelle:" & errItem.Key & " " & errItem.Value.ToString & vbNewLine
                        Next

                        lstFehler.Text = lstFehler.Text & str & vbNewLine
                    End If

                    ' Sichten entfernen
                    If dicDropErrorViews.Count > 0 Then
                        ' str is reset here because it may still hold the lines of the previous
                        ' section, which were already appended.
                        str = ""
                        lstFehler.Text = lstFehler.Text & "Folgende Sichten konnten nicht aus der Replikation entfernt werden:" & vbNewLine

                        For Each errItem As KeyValuePair(Of String, String) In dicDropErrorViews
                            str = str & "" & "Tabelle:" & errItem.Key & " " & errItem.Value.ToString & vbNewLine
                        Next

                        lstFehler.Text = lstFehler.Text & str & vbNewLine
                    End If

                    ' Tabellen hinzufügen
                    If dicAddErrorTables.Count > 0 Then
                        str = ""
                        lstFehler.Text = lstFehler.Text & "Folgende Tabellen konnten nicht in die Replikation eingefügt werden:" & vbNewLine

                        For Each errItem As KeyValuePair(Of String, String) In dicAddErrorTables
                            str = str & "" & "Tabelle:" & errItem.Key & " " & errItem.Value.ToString & vbNewLine
                        Next

                        lstFehler.Text = lstFehler.Text & str & vbNewLine
                    End If

                    ' Sichten hinzufügen
                    If dicAddErrorViews.Count > 0 Then
                        str = ""
                        lstFehler.Text = lstFehler.Text & "Folgende Sichten konnten nicht in die Replikation eingefügt werden:" & vbNewLine

                        For Each errItem As KeyValuePair(Of String, String) In dicAddErrorViews
                            str = str & "" & "Tabelle:" & errItem.Key & " " & errItem.Value.ToString & vbNewLine
                        Next

                        lstFehler.Text = lstFehler.Text & str & vbNewLine
                    End If

                    ' Splitting on line breaks with RemoveEmptyEntries turns each heading and each
                    ' error line into one item and drops the blank separator lines.
                    lstFehler.Items.AddRange(lstFehler.Text.Split(New String() {vbNewLine}, StringSplitOptions.RemoveEmptyEntries))
                End If

                ' Treeview aktuallisieren...nochmals mit sp_helpmergearticle nehmen...
                TabellenReplikationEinlesen()

                ' Meldung
                MsgBox("Fertig...")
            Else
                MsgBox("Keine Replikation!!!")
            End If

        Catch ex As Exception
            ' The error is logged before it is shown, so it stays in the log after the message box
            ' is closed.
            Logger.WriteEntry("Fehler: Replikation erneuern:" & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Checks the credentials by connecting to the catalog Velvelor on the selected server; on
    ''' success it enables the database controls and offers the matching database names.
    ''' </summary>
    Private Sub Evt_btnVerbindungtesten_Click(sender As System.Object, e As System.EventArgs) Handles btnVerbindungtesten.Click
        Dim conDB As New SqlConnection
        Dim lstDatenbank As List(Of String)
        Dim dtSQLServer As DataTable


        Me.Cursor = Cursors.WaitCursor

        ' The handler has no Finally, so this early exit must restore the cursor itself.
        If txtbUser.Text = "" Then
            System.Windows.Forms.MessageBox.Show("Bitte geben Sie einen Username ein.", "SQLImExport")
            txtbUser.Focus()
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        'Connection aufbauen
        conDB.ConnectionString = "Data Source=" & cmbSQLServer.Text & "; Initial catalog ='Velvelor'; Integrated Security=False;" _
             & " User ID =" & txtbUser.Text & "" _
             & "; Password=" & txtbPasswort.Text & ""

        Try
            ' If Open fails, the database controls keep their previous state and only the error is
            ' shown.
            conDB.Open()

            ' Buttons aktivieren
            txtDatenbank.Enabled = True
            cmbDatenbank.Enabled = True
            txtTabellen.Enabled = True
            treTabellen.Enabled = True

            cmbDatenbank.DisplayMember = "database_name"
            lstDatenbank = New List(Of String)

            ' Only databases whose names start with VELVELOR are offered; the comparison ignores
            ' case.
            dtSQLServer = conDB.GetSchema("Databases")
            For Each rowDatenbank As DataRow In dtSQLServer.Rows
                'Datenbanken in Liste einfügen
                If rowDatenbank("database_name").ToString.ToUpper.StartsWith("VELVELOR") Then lstDatenbank.Add(rowDatenbank("database_name").ToString)
                'Falls mal mehrere Tabellen existieren, sollten jedoch nur die weitergeleitet werden, die starten mit "VELVELOR"
            Next

            ' When the list is not empty, binding selects its first entry, which raises
            ' SelectedIndexChanged and so loads the tree for that database.
            cmbDatenbank.DataSource = lstDatenbank

            conDB.Close()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Every change of the selected database reads the articles and the objects again from the
    ''' server, using the current credentials.
    ''' </summary>
    Private Sub Evt_cmbDatenbank_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDatenbank.SelectedIndexChanged
        TabellenReplikationEinlesen()
    End Sub


    ''' <summary>
    ''' The login dialog runs before anything else; the server scan happens only after a successful
    ''' login.
    ''' </summary>
    Private Sub Evt_frmReplikation_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' SqlDataSourceEnumerator asks the network for visible SQL Server instances, so filling
        ' the list can take noticeable time.
        Dim instanz As SqlDataSourceEnumerator = SqlDataSourceEnumerator.Instance
        Dim dt As DataTable

        'LoginRoutine aufrufen
        Dim myLoginDialog As New LoginDialog
        ' Make sure we are the parent window of the open dialog
        VB.Classes.WindowHelper.SetParentWindow(Me.Handle, myLoginDialog)
        myLoginDialog.SetLoginUsers(LoginUsers)
        ' A dialog result of False closes the form, and Exit Sub skips the server scan.
        If myLoginDialog.ShowDialog <> True Then
            Me.Close()

            Exit Sub
        End If


        Me.Cursor = Cursors.WaitCursor
        'SQLServerInstanzen in Combobox laden, nur für Servername, local oder SQLNative 
        dt = instanz.GetDataSources
        For Each row As DataRow In dt.Rows
            ' A default instance is listed by server name alone, and a named instance as
            ' server\instance, for example SRV01 and SQLEXPRESS give SRV01\SQLEXPRESS.
            If row("Instancename").ToString = "" Then
                cmbSQLServer.Items.Add(row("Servername").ToString & row("Instancename").ToString)
            Else
                cmbSQLServer.Items.Add(row("Servername").ToString & "\" & row("Instancename").ToString)
            End If

        Next

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Cascades a check on a root node to all its children. Only user actions have an Action other
    ''' than Unknown; the programmatic checks set in CheckAllChildNodes and
    ''' TabellenReplikationEinlesen have Action Unknown and do not cascade again.
    ''' </summary>
    Private Sub Evt_treTabellen_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles treTabellen.AfterCheck
        Try
            If e.Action <> TreeViewAction.Unknown Then
                If e.Node.Nodes.Count > 0 Then
                    'Tabellen oder Sichten selektiert, Unterknoten auch selektieren
                    CheckAllChildNodes(e.Node, e.Node.Checked)
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region


#Region " Methods "

    ''' <summary>
    ''' Adds each checked table and view as a merge article of the publication named like the
    ''' selected database. The drop error dictionaries are only read, and each failure is written to
    ''' the matching add error dictionary and logged, so one failed object does not stop the others.
    ''' </summary>
    Private Sub AddTableToReplication(pdicDropErrorTables As Dictionary(Of String, String),
                                      pdicDropErrorViews As Dictionary(Of String, String),
                                      ByRef pdicAddErrorTables As Dictionary(Of String, String),
                                      ByRef pdicAddErrorViews As Dictionary(Of String, String))

        Dim conDB As New SqlConnection
        conDB.ConnectionString = "Data Source=" & cmbSQLServer.Text & ";Initial catalog =" & cmbDatenbank.Text & "; Integrated Security=False;" _
             & " User ID =" & txtbUser.Text & "" _
             & "; Password=" & txtbPasswort.Text & ""

        ' One connection serves all sp_addmergearticle calls; TableHasIdentityColumn opens a
        ' separate connection of its own for each object.
        conDB.Open()

        ' Alle Knoten nach Tabellen durchsuchen und Auswahl lesen
        Dim treTable As TreeNode
        Dim strTableCreateSQL As String

        ' Only the children of the root with key "Table" are read; the check mark on the root
        ' itself does not matter here.
        For Each treTable In treTabellen.Nodes("Table").Nodes
            If treTable.Checked = True Then
                ' An object whose drop failed is not added again.
                If Not pdicDropErrorTables.Keys.Contains(treTable.Name) Then
                    strTableCreateSQL = ""

                    Dim blnIdentity As Boolean
                    Try
                        ' If the identity check throws, its message is recorded and the object is
                        ' skipped without calling sp_addmergearticle.
                        blnIdentity = TableHasIdentityColumn(treTable.Name)
                    Catch tn1ex As Exception
                        pdicAddErrorTables(treTable.Name) = tn1ex.Message
                        Continue For
                    End Try
                    ' The two statements differ only in identity handling: tables with an identity
                    ' column get Auto range management with a publisher range of 100000, a
                    ' subscriber range of 10000 and a threshold of 80, the others get Manual.
                    If blnIdentity Then
                        ' @publication and @article are passed as command parameters, and
                        ' @source_object reuses @article, so each article is named like its source
                        ' object in schema dbo.
                        strTableCreateSQL = "exec sp_addmergearticle @publication = @publication" _
                              & ", @article = @article" _
                              & ", @source_owner = 'dbo'" _
                              & ", @source_object = @article" _
                              & ", @type = 'table'" _
                              & ", @description = null" _
                              & ", @creation_script = null" _
                              & ", @pre_creation_cmd = 'drop'" _
                              & ", @schema_option = 0x000000000C034FD1" _
                              & ", @identityrangemanagementoption = 'Auto'" _
                              & ", @destination_owner = 'dbo'" _
                              & ", @force_invalidate_snapshot = '1'" _
                              & ", @force_reinit_subscription = 1" _
                              & ", @column_tracking = 'false'" _
                              & ", @subset_filterclause = null" _
                              & ", @vertical_partition = 'false'" _
                              & ", @verify_resolver_signature = 1" _
                              & ", @allow_interactive_resolver = 'false'" _
                              & ", @fast_multicol_updateproc = 'true'" _
                              & ", @check_permissions = 0" _
                              & ", @subscriber_upload_options = 0" _
                              & ", @delete_tracking = 'true'" _
                              & ", @compensate_for_errors = 'false'" _
                              & ", @stream_blob_columns = 'false'" _
                              & ", @partition_options = 0" _
                              & ", @pub_identity_range = 100000" _
                              & ", @identity_range = 10000" _
                              & ", @threshold = 80"
                    Else
                        strTableCreateSQL = "exec sp_addmergearticle @publication = @publication" _
                              & ", @article = @article" _
                              & ", @source_owner = 'dbo'" _
                              & ", @source_object = @article" _
                              & ", @type = 'table'" _
                              & ", @description = null" _
                              & ", @creation_script = null" _
                              & ", @pre_creation_cmd = 'drop'" _
                              & ", @schema_option = 0x000000000C034FD1" _
                              & ", @identityrangemanagementoption = 'Manual'" _
                              & ", @destination_owner = 'dbo'" _
                              & ", @force_invalidate_snapshot = '1'" _
                              & ", @force_reinit_subscription = 1" _
                              & ", @column_tracking = 'false'" _
                              & ", @subset_filterclause = null" _
                              & ", @vertical_partition = 'false'" _
                              & ", @verify_resolver_signature = 1" _
                              & ", @allow_interactive_resolver = 'false'" _
                              & ", @fast_multicol_updateproc = 'true'" _
                              & ", @check_permissions = 0" _
                              & ", @subscriber_upload_options = 0" _
                              & ", @delete_tracking = 'true'" _
                              & ", @compensate_for_errors = 'false'" _
                              & ", @stream_blob_columns = 'false'" _
                              & ", @partition_options = 0"
                    End If

                    Dim comm As SqlCommand

                    ' Ein SqlCommand Objekt aus der Connection instanzieren
                    comm = New SqlCommand(strTableCreateSQL, conDB)
                    ' The publication name is the selected database name, the same name
                    ' ReplikationEingerichtet looks for.
                    comm.Parameters.AddWithValue("@publication", cmbDatenbank.Text)
                    comm.Parameters.AddWithValue("@article", treTable.Name)

                    Try
                        comm.CommandType = CommandType.Text

                        ' Stored Procedure ausführen
                        comm.ExecuteNonQuery()
                    Catch tn1ex As Exception
                        ' The failure is recorded and the loop goes on with the next table.
                        pdicAddErrorTables(treTable.Name) = tn1ex.Message.ToString
                        Logger.WriteEntry("Fehler Tabelle: " & treTable.Name & " konnte nicht in die Replikation aufgenommen werden" & vbNewLine & vbNewLine & ErrorHelper.GetErrMsg(tn1ex, False), TraceEventType.Error, "")
                    Finally
                        comm.Dispose()
                    End Try
                End If
            End If
        Next

        ' Views go through the same steps as tables, but with the type 'view schema only'; the
        ' identity check is still run on them through sp_columns.
        For Each treView As TreeNode In treTabellen.Nodes("View").Nodes
            If treView.Checked Then
                ' As with tables, a view whose drop failed is skipped.
                If Not pdicDropErrorViews.Keys.Contains(treView.Name) Then
                    Dim strSQL As String = ""
                    Dim blnIdentity As Boolean
                    Try
                        blnIdentity = TableHasIdentityColumn(treView.Name)
                    Catch tn1ex As Exception
                        pdicAddErrorViews(treView.Name) = tn1ex.Message
                        Continue For
                    End Try
                    ' Identity range options are chosen exactly as for tables.
                    If blnIdentity Then
                        strSQL = "exec sp_addmergearticle @publication = @publication" _
                              & ", @article = @article" _
                              & ", @source_owner = 'dbo'" _
                              & ", @source_object = @article" _
                              & ", @type = 'view schema only'" _
                              & ", @description = null" _
                              & ", @creation_script = null" _
                              & ", @pre_creation_cmd = 'drop'" _
                              & ", @schema_option = 0x000000000C034FD1" _
                              & ", @identityrangemanagementoption = 'Auto'" _
                              & ", @destination_owner = 'dbo'" _
                              & ", @force_invalidate_snapshot = '1'" _
                              & ", @force_reinit_subscription = 1" _
                              & ", @column_tracking = 'false'" _
                              & ", @subset_filterclause = null" _
                              & ", @vertical_partition = 'false'" _
                              & ", @verify_resolver_signature = 1" _
                              & ", @allow_interactive_resolver = 'false'" _
                              & ", @fast_multicol_updateproc = 'true'" _
                              & ", @check_permissions = 0" _
                              & ", @subscriber_upload_options = 0" _
                              & ", @delete_tracking = 'true'" _
                              & ", @compensate_for_errors = 'false'" _
                              & ", @stream_blob_columns = 'false'" _
                              & ", @partition_options = 0" _
                              & ", @pub_identity_range = 100000" _
                              & ", @identity_range = 10000" _
                              & ", @threshold = 80"
                    Else
                        strSQL = "exec sp_addmergearticle @publication = @publication" _
                              & ", @article = @article" _
                              & ", @source_owner = 'dbo'" _
                              & ", @source_object = @article" _
                              & ", @type = 'view schema only'" _
                              & ", @description = null" _
                              & ", @creation_script = null" _
                              & ", @pre_creation_cmd = 'drop'" _
                              & ", @schema_option = 0x000000000C034FD1" _
                              & ", @identityrangemanagementoption = 'Manual'" _
                              & ", @destination_owner = 'dbo'" _
                              & ", @force_invalidate_snapshot = '1'" _
                              & ", @force_reinit_subscription = 1" _
                              & ", @column_tracking = 'false'" _
                              & ", @subset_filterclause = null" _
                              & ", @vertical_partition = 'false'" _
                              & ", @verify_resolver_signature = 1" _
                              & ", @allow_interactive_resolver = 'false'" _
                              & ", @fast_multicol_updateproc = 'true'" _
                              & ", @check_permissions = 0" _
                              & ", @subscriber_upload_options = 0" _
                              & ", @delete_tracking = 'true'" _
                              & ", @compensate_for_errors = 'false'" _
                              & ", @stream_blob_columns = 'false'" _
                              & ", @partition_options = 0"
                    End If

                    Dim comm As SqlCommand

                    ' Ein SqlCommand Objekt aus der Connection instanzieren
                    comm = New SqlCommand(strSQL, conDB)
                    comm.Parameters.AddWithValue("@publication", cmbDatenbank.Text)
                    comm.Parameters.AddWithValue("@article", treView.Name)

                    Try
                        comm.CommandType = CommandType.Text

                        ' Stored Procedure ausführen
                        comm.ExecuteNonQuery()
                    Catch tn1ex As Exception
                        ' The failure is recorded and the loop goes on with the next view.
                        pdicAddErrorViews(treView.Name) = tn1ex.Message.ToString
                        Logger.WriteEntry("Fehler Sicht: " & treView.Name & " konnte nicht in die Replikation aufgenommen werden" & vbNewLine & vbNewLine & ErrorHelper.GetErrMsg(tn1ex, False), TraceEventType.Error, "")
                    Finally
                        comm.Dispose()
                    End Try
                End If
            End If
        Next

        ' Exceptions of single objects are caught inside the loops, so this Close is reached
        ' unless Open or a tree lookup throws.
        conDB.Close()
    End Sub

    ''' <summary>
    ''' Returns True when every direct child of the node is checked. Only the direct children's
    ''' Checked values decide the result, because the value returned by the nested call is not used.
    ''' With no children the loop never assigns the result, so the function returns False. For
    ''' example, children A (checked) and B (unchecked) give True after A, then False and an exit at
    ''' B.
    ''' </summary>
    Private Function AllChildNodesChecked(ByVal ptreeNode As TreeNode) As Boolean
        Dim treeNode As TreeNode
        For Each treeNode In ptreeNode.Nodes
            AllChildNodesChecked = True
            If treeNode.Nodes.Count > 0 Then AllChildNodesChecked(treeNode)
            If treeNode.Checked = False Then
                AllChildNodesChecked = False
                Exit For
            End If
        Next
    End Function


    ''' <summary>
    ''' Sets the given checked state on every descendant, depth first, by recursing into each child
    ''' that has its own children.
    ''' </summary>
    Private Sub CheckAllChildNodes(ByVal ptreeNode As TreeNode, pNodeChecked As Boolean)
        For Each treeNode As TreeNode In ptreeNode.Nodes
            treeNode.Checked = pNodeChecked
            If treeNode.Nodes.Count > 0 Then CheckAllChildNodes(treeNode, pNodeChecked)
        Next
    End Sub

    ''' <summary>
    ''' Drops every article in ListeTabellen and ListeSichten from the publication, whatever the
    ''' tree's check marks show, and collects the failures by name in the two dictionaries.
    ''' </summary>
    Private Sub DropAllTableFromReplication(ByRef pdicErrorTables As Dictionary(Of String, String), ByRef pdicErrorViews As Dictionary(Of String, String))
        Dim conDB As New SqlConnection
        conDB.ConnectionString = "Data Source=" & cmbSQLServer.Text & ";Initial catalog =" & cmbDatenbank.Text & "; Integrated Security=False;" _
             & " User ID =" & txtbUser.Text & "" _
             & "; Password=" & txtbPasswort.Text & ""

        ' An exception from Open is not caught here; it reaches the rebuild handler's Catch before
        ' anything is dropped or added.
        conDB.Open()

        Dim strTablename As String = ""
        Dim strViewname As String = ""
        Dim strDropSql As String

        For Each strTablename In ListeTabellen
            strDropSql = "exec sp_dropmergearticle @publication = @publication, @article = @article , @force_invalidate_snapshot=1"

            Dim comm As SqlCommand

            ' Ein SqlCommand Objekt aus der Connection instanzieren
            comm = New SqlCommand(strDropSql, conDB)
            comm.Parameters.AddWithValue("@publication", cmbDatenbank.Text)
            comm.Parameters.AddWithValue("@article", strTablename)

            Try
                comm.CommandType = CommandType.Text

                ' Stored Procedure ausführen
                comm.ExecuteNonQuery()
            Catch tn1ex As Exception
                ' The name recorded here later makes AddTableToReplication skip this table.
                pdicErrorTables(strTablename.ToString) = tn1ex.Message.ToString
                Logger.WriteEntry("Fehler Tabelle: " & strTablename & " konnte nicht aus der Replikation entfernt werden" & vbNewLine & vbNewLine & ErrorHelper.GetErrMsg(tn1ex, False), TraceEventType.Error, "")
            Finally
                comm.Dispose()
            End Try
        Next

        For Each strViewname In ListeSichten
            strDropSql = "exec sp_dropmergearticle @publication = @publication, @article = @article , @force_invalidate_snapshot=1"

            Dim comm As SqlCommand

            ' Ein SqlCommand Objekt aus der Connection instanzieren
            comm = New SqlCommand(strDropSql, conDB)
            comm.Parameters.AddWithValue("@publication", cmbDatenbank.Text)
            comm.Parameters.AddWithValue("@article", strViewname)

            Try
                comm.CommandType = CommandType.Text

                ' Stored Procedure ausführen
                comm.ExecuteNonQuery()
            Catch tn1ex As Exception
                ' The name recorded here later makes AddTableToReplication skip this view.
                pdicErrorViews(strViewname.ToString) = tn1ex.Message.ToString
                Logger.WriteEntry("Fehler Sicht: " & strViewname & " konnte nicht aus der Replikation entfernt werden" & vbNewLine & vbNewLine & ErrorHelper.GetErrMsg(tn1ex, False), TraceEventType.Error, "")
            Finally
                comm.Dispose()
            End Try
        Next


        conDB.Close()
    End Sub

    ''' <summary>
    ''' Starts the snapshot for the publication named like the selected database. There is no Catch,
    ''' so an error reaches the caller and the function never returns False.
    ''' </summary>
    Private Function ErzeugeNeuenSnapshot() As Boolean
        Dim blnReturn As Boolean = False
        Dim conDB As New SqlConnection
        conDB.ConnectionString = "Data Source=" & cmbSQLServer.Text & ";Initial catalog =" & cmbDatenbank.Text & "; Integrated Security=False;" _
             & " User ID =" & txtbUser.Text & "" _
             & "; Password=" & txtbPasswort.Text & ""

        conDB.Open()

        Dim strSQL As String = "exec sp_startpublication_snapshot @publication=@publication"

        Dim cmd As SqlCommand

        ' Ein SqlCommand Objekt aus der Connection instanzieren
        cmd = New SqlCommand(strSQL, conDB)
        cmd.Parameters.AddWithValue("@publication", cmbDatenbank.Text)

        Try
            cmd.CommandType = CommandType.Text

            ' Stored Procedure ausführen
            cmd.ExecuteNonQuery()
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            conDB.Close()
        End Try

        blnReturn = True

        Return blnReturn
    End Function

    ''' <summary>
    ''' Returns True when sp_helpmergepublication lists a publication whose Name equals the selected
    ''' database name. Any error is shown here and results in False.
    ''' </summary>
    Private Function ReplikationEingerichtet() As Boolean
        Dim blnReturn As Boolean = False
        Dim conDB As SqlConnection
        Dim strDbName As String
        Dim comm As SqlCommand
        Dim cmdReader As SqlDataReader

        Try
            ' Connection aufbauen
            conDB = New SqlConnection
            conDB.ConnectionString = "Data Source=" & cmbSQLServer.Text & "; Initial catalog =" & cmbDatenbank.Text & "; Integrated Security=False;" _
             & " User ID =" & txtbUser.Text & "" _
             & "; Password=" & txtbPasswort.Text & ""

            ' Sql zusammenbasteln
            strDbName = "sp_helpmergepublication"

            ' The Using block disposes the connection even when ExecuteReader or the row loop
            ' throws.
            Using conDB
                comm = New SqlCommand(strDbName, conDB)

                conDB.Open()
                ' Connection und SqlCommand ausführen
                cmdReader = comm.ExecuteReader()

                If cmdReader.HasRows Then
                    Do While (cmdReader.Read())
                        ' All rows are read, so one matching row anywhere in the result is enough.
                        If cmbDatenbank.Text = CStr(cmdReader("Name")) Then
                            blnReturn = True
                        End If
                    Loop
                End If

                cmdReader.Close()
            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

        Return blnReturn
    End Function


    ''' <summary>
    ''' Reads the current merge articles into ListeTabellen and ListeSichten, then rebuilds the tree
    ''' from the dbo tables and views of the selected database, with existing articles checked.
    ''' Errors close the connection and are shown, and the tree is left in whatever state it had
    ''' reached.
    ''' </summary>
    Private Sub TabellenReplikationEinlesen()
        Dim conDB As New SqlConnection

        conDB.ConnectionString = "Data Source=" & cmbSQLServer.Text & "; Initial catalog =" & cmbDatenbank.Text & "; Integrated Security=False;" _
             & " User ID =" & txtbUser.Text & "" _
             & "; Password=" & txtbPasswort.Text & ""


        Dim strSQL As String
        Dim comm As SqlCommand
        Dim cmdReader As SqlDataReader
        Dim strContent As String
        Dim rowTabelle As DataRow
        Dim node1, node2 As TreeNode
        Dim szTable As String

        Try
            strSQL = "sp_helpmergearticle"
            comm = New SqlCommand(strSQL, conDB)

            conDB.Open()
            ' Listen leeren
            ListeTabellen.Clear()
            ListeSichten.Clear()
            ' Connection und SqlCommand ausführen
            cmdReader = comm.ExecuteReader()
            Using cmdReader
                If cmdReader.HasRows Then
                    Do While (cmdReader.Read())
                        'Falls gereplikate Tabellen vorhanden sind, hier die Tabellen in die Liste aufnehmen
                        strContent = cmdReader("Type").ToString
                        ' The Type column is compared as text: rows with 10 go to the table list,
                        ' rows with 64 go to the view list, and all other rows are ignored.
                        If strContent = "10" Then
                            ListeTabellen.Add(cmdReader("Name").ToString)
                        ElseIf strContent = "64" Then
                            ListeSichten.Add(cmdReader("Name").ToString)
                        End If
                    Loop
                End If
            End Using

            ' Datensätze einlesen
            treTabellen.Nodes.Clear()
            treTabellen.Nodes.Add("Table", "1. Tabellen")
            treTabellen.Nodes.Add("View", "2. Sichten")
            node1 = treTabellen.Nodes("Table")
            node2 = treTabellen.Nodes("View")

            ' Parameter mit Einschränkungen setzen
            Dim restrictions(3) As String
            restrictions(0) = cmbDatenbank.Text
            restrictions(1) = "dbo"

            For Each rowTabelle In conDB.GetSchema("Tables", restrictions).Rows
                szTable = rowTabelle("TABLE_NAME").ToString

                ' Names starting with MSMERGE, MSDYN, SYS or MSREPL in any letter case are left
                ' out; this prefix test also hides a user object such as SystemConfig.
                If Not (szTable.ToUpper.StartsWith("MSMERGE") Or szTable.ToUpper.StartsWith("MSDYN") Or szTable.ToUpper.StartsWith("SYS") Or szTable.ToUpper.StartsWith("MSREPL")) Then

                    ' Rows with TABLE_TYPE "VIEW" go under the view root, and every other type
                    ' goes under the table root.
                    If rowTabelle("TABLE_TYPE").ToString = "VIEW" Then
                        ' Each node uses the object name both as key and as text, so the following
                        ' Nodes(szTable) lookup finds the node just added.
                        node2.Nodes.Add(szTable, szTable)
                        If ListeSichten.Contains(szTable) Then
                            ' Setting Checked in code raises AfterCheck with Action Unknown, so no
                            ' cascade follows.
                            node2.Nodes(szTable).Checked = True
                        End If
                    Else
                        node1.Nodes.Add(szTable, szTable)
                        If ListeTabellen.Contains(szTable) Then
                            node1.Nodes(szTable).Checked = True
                        End If
                    End If
                End If
            Next

            conDB.Close()

            'Sortiert Tabellen nach Namen
            treTabellen.Sort()

            'Knoten "Tabellen" überprüfen, ob alle Child-Knoten aktiviert sind. Falls ja, Parent-Knoten aktivieren
            If AllChildNodesChecked(treTabellen.Nodes("Table")) Then treTabellen.Nodes("Table").Checked = True

            'Knoten "Sichten" überprüfen, ob alle Child-Knoten aktiviert sind. Falls ja, Parent-Knoten aktivieren
            If AllChildNodesChecked(treTabellen.Nodes("View")) Then treTabellen.Nodes("View").Checked = True

        Catch ex As Exception
            ' Close is called here because the try block may have opened the connection before
            ' failing; closing an already closed SqlConnection raises no error.
            conDB.Close()
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' True if sp_columns reports a column whose TYPE_NAME contains IDENTITY, for example "int
    ''' identity". An error reaches the caller, which lists the object under the add errors.
    ''' </summary>
    Private Function TableHasIdentityColumn(pstrTableName As String) As Boolean
        Dim blnReturn As Boolean = False
        Dim strSQL As String
        Dim comm As SqlCommand
        Dim cmdReader As SqlDataReader
        Dim conDB As New SqlConnection

        conDB.ConnectionString = "Data Source=" & cmbSQLServer.Text & "; Initial catalog =" & cmbDatenbank.Text & "; Integrated Security=False;" _
             & " User ID =" & txtbUser.Text & "" _
             & "; Password=" & txtbPasswort.Text & ""

        Try
            ' sp_columns is called with the table name only; views return their columns through it
            ' as well.
            strSQL = "sp_columns @table_name=@table_name"
            comm = New SqlCommand(strSQL, conDB)
            comm.Parameters.AddWithValue("@table_name", pstrTableName)

            conDB.Open()
            ' Connection und SqlCommand ausführen
            cmdReader = comm.ExecuteReader()
            Using cmdReader
                If cmdReader.HasRows Then
                    Do While (cmdReader.Read())
                        ' InStr returns a 1-based position and 0 when the text is missing, and
                        ' ToUpper makes the test ignore letter case; the loop stops at the first
                        ' identity column found.
                        If InStr(cmdReader("TYPE_NAME").ToString.ToUpper, "IDENTITY") > 0 Then
                            blnReturn = True
                            Exit Do
                        End If
                    Loop
                End If
            End Using
        Finally
            ' There is no Catch, so the connection is closed here and the error still reaches the
            ' caller.
            conDB.Close()
        End Try

        Return blnReturn
    End Function
#End Region

End Class
