' Copies checked SQL Server tables to XML files in a chosen folder and loads them back. On load,
' the server combo is filled from the SQL Server instances visible on the network. A connection
' test with SQL Server login credentials enables the other controls and lists the server's
' databases; choosing a database lists its tables. Export writes each checked table to
' "<table>.xml". Import writes a ".xsd" schema taken from the live table, reads the matching XML
' with it, empties the table and bulk-copies the file's rows in.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.IO

Public Class frmImExport
    Private Sub btnSchließen_Click(sender As Object, e As EventArgs) Handles btnSchließen.Click
        Me.Close()

    End Sub

    ''' <summary>
    ''' Opens a connection to the chosen server with a fixed initial catalog to check the login. On
    ''' success it enables the database, table, folder and action controls and fills the database
    ''' combo; on failure only the exception message is shown.
    ''' </summary>
    Private Sub btnVerbindungtesten_Click(sender As Object, e As EventArgs) Handles btnVerbindungtesten.Click
        'Varibalen und Cursor setzen
        Cursor = Windows.Forms.Cursors.WaitCursor
        'Prüfen ob die Felder richtig befühllt werden.
        If txtbUser.Text = "" Then
            ' The cursor is reset here because the reset at the end of the handler is skipped by
            ' Exit Sub.
            MessageBox.Show("Bitte geben Sie bitte einen Username ein.", "SQLImExport")
            txtbUser.Focus()
            Cursor = Windows.Forms.Cursors.Default
            Exit Sub

        End If
        'Varabiln setzen
        Dim SqlVerbindungstesten As New SqlClient.SqlConnection
        SqlVerbindungstesten.ConnectionString = "Data Source=" & cmbSQLServer.Text & "; Initial catalog ='Velvelor001'; Integrated Security=False; User ID =" & txtbUser.Text & "; Password=" & txtbPasswort.Text
        Try
            SqlVerbindungstesten.Open()
            'Die Weiteren Felde Freischalten
            txtDatenbank.Enabled = True
            cmbDatenbank.Enabled = True
            txtTabellen.Enabled = True
            clsTabellen.Enabled = True
            txtZielordner.Enabled = True
            TxtBZielordner.Enabled = True
            btnZielordner.Enabled = True
            btnExportieren.Enabled = True
            btnImportieren.Enabled = True

            ' DisplayMember is set before binding so the combo shows the database_name column of
            ' the "Databases" schema table.
            cmbDatenbank.DisplayMember = "database_name"
            cmbDatenbank.DataSource = SqlVerbindungstesten.GetSchema("Databases")
            SqlVerbindungstesten.Close()


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        Cursor = Windows.Forms.Cursors.Default
    End Sub


    Private Sub txtbUser_TextChanged(sender As Object, e As EventArgs) Handles txtbUser.TextChanged

    End Sub

    Private Sub txtbPasswort_TextChanged(sender As Object, e As EventArgs) Handles txtbPasswort.TextChanged

    End Sub


    Private Sub btnZielordner_Click(sender As Object, e As EventArgs) Handles btnZielordner.Click

        ' Starts the dialog at the folder already typed, so repeated picks begin where the last
        ' one ended.
        FolderBrowserDialog1.SelectedPath = TxtBZielordner.Text
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TxtBZielordner.Text = FolderBrowserDialog1.SelectedPath
        End If


    End Sub

    ''' <summary>
    ''' The enumerator waits for network replies from SQL Server instances, which can take a while,
    ''' hence the wait cursor.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Retrieve the enumerator instance.
        Dim instance As SqlDataSourceEnumerator = SqlDataSourceEnumerator.Instance
        ' Display available SQL Servers, using GetDataSources.
        Me.Cursor = Windows.Forms.Cursors.WaitCursor
        Dim table As DataTable = instance.GetDataSources()


        Dim row As System.Data.DataRow
        For Each row In table.Rows


            ' A default instance has an empty instance name and is listed by server name alone; a
            ' named instance becomes "Server\Instance".
            If row("Instancename").ToString = "" Then

                cmbSQLServer.Items.Add(row("Servername") + row("Instancename"))

            Else
                cmbSQLServer.Items.Add(row("Servername") + "\" + row("Instancename"))


            End If

        Next
        Me.Cursor = Windows.Forms.Cursors.Default
    End Sub

    Private Sub cmbSQLServer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbSQLServer.SelectedIndexChanged

    End Sub


    ''' <summary>
    ''' Reconnects to the selected database and binds the checked list to its "Tables" schema rows.
    ''' Each list item is then a DataRowView, which export and import cast to read TABLE_NAME.
    ''' </summary>
    Private Sub cmbDatenbank_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDatenbank.SelectedIndexChanged

        Dim SQLDatenbanken As New SqlClient.SqlConnection
        SQLDatenbanken.ConnectionString = "Data Source=" & cmbSQLServer.Text & "; Initial catalog =" & cmbDatenbank.Text & "; Integrated Security=False; User ID =" & txtbUser.Text & "; Password=" & txtbPasswort.Text
        Try
            SQLDatenbanken.Open()
            clsTabellen.DataSource = SQLDatenbanken.GetSchema("Tables")
            clsTabellen.DisplayMember = "TABLE_NAME"
            SQLDatenbanken.Close()


        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try


    End Sub


    Private Sub btnExportieren_Click(sender As Object, e As EventArgs) Handles btnExportieren.Click

        'Varabiln Setzen
        Dim SqlExport As New SqlConnection
        Dim SqlAdaperExport As SqlDataAdapter
        Dim DataSetExport As DataSet
        Dim SqlExportCommand As SqlCommand = SqlExport.CreateCommand

        ' A single connection and command are reused; the connection is opened and closed once per
        ' checked table.
        For Each Elementext In clsTabellen.CheckedItems

            SqlExport.ConnectionString = "Data Source=" & cmbSQLServer.Text & "; Initial catalog =" & cmbDatenbank.Text & "; Integrated Security=False; User ID =" & txtbUser.Text & "; Password=" & txtbPasswort.Text
            Try
                SqlExport.Open()

                Dim SqlTabelle As String = DirectCast(Elementext, DataRowView).Item("Table_name").ToString

                SqlExportCommand.CommandType = CommandType.Text
                ' The name is bracket-quoted and any "]" is doubled, so a name a]b becomes [a]]b].
                SqlExportCommand.CommandText = "SELECT * FROM [" & SqlTabelle.Replace("]", "]]") & "]"
                SqlAdaperExport = New SqlDataAdapter(SqlExportCommand)
                ' Mapping "Table" to the real name gives the filled DataTable that name, so the
                ' XML elements carry it.
                SqlAdaperExport.TableMappings.Add("Table", SqlTabelle)
                DataSetExport = New DataSet
                SqlAdaperExport.Fill(DataSetExport)

                Dim fsExport As FileStream
                ' FileMode.Create overwrites an existing file for the same table.
                fsExport = New FileStream(TxtBZielordner.Text & "\" & SqlTabelle & ".xml", FileMode.Create)
                DataSetExport.WriteXml(fsExport)
                fsExport.Close()
                DataSetExport = Nothing

                SqlExport.Close()

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                ' Closing again in Finally releases the connection after an error; closing an
                ' already closed connection does no harm.
                SqlExport.Close()
            End Try

        Next
        ' Shown once after the loop, whatever per-table errors were reported.
        MessageBox.Show("Erfolgreich Exportiert.", "Exportiert")
    End Sub

    ''' <summary>
    ''' For each checked table, the current table structure is saved as a schema, the XML file is
    ''' read with that schema, all rows are deleted and the file's rows are bulk-inserted.
    ''' </summary>
    Private Sub btnImportieren_Click(sender As Object, e As EventArgs) Handles btnImportieren.Click
        Dim SQLImport As New SqlConnection
        Dim SqlAdaperExport As SqlDataAdapter
        Dim DataSetExport As DataSet
        Dim SqlExportCommand As SqlCommand = SQLImport.CreateCommand
        Dim SQLBulk As SqlBulkCopy
        Dim TableTEMP As DataTable

        For Each Elementext In clsTabellen.CheckedItems

            SQLImport.ConnectionString = "Data Source=" & cmbSQLServer.Text & "; Initial catalog =" & cmbDatenbank.Text & "; Integrated Security=False; User ID =" & txtbUser.Text & "; Password=" & txtbPasswort.Text

            Try
                SQLImport.Open()
                'tabelle aus der Listbox
                Dim SqlTabelle As String = DirectCast(Elementext, DataRowView).Item("Table_name").ToString

                'Prüfen ob die XML Datei dazu Exestiert
                If File.Exists(TxtBZielordner.Text & "\" & SqlTabelle & ".xml") = False Then
                    ' Exit Sub ends the whole import, so later checked tables are not processed
                    ' and the final message is not shown.
                    MessageBox.Show("Diese Tabelle existiert nicht.", "Fehler 01")
                    Exit Sub
                End If

                SqlExportCommand.CommandType = CommandType.Text
                SqlExportCommand.CommandText = "SELECT * FROM [" & SqlTabelle.Replace("]", "]]") & "]"
                SqlAdaperExport = New SqlDataAdapter(SqlExportCommand)
                SqlAdaperExport.TableMappings.Add("Table", SqlTabelle)
                DataSetExport = New DataSet
                SqlAdaperExport.Fill(DataSetExport)
                ' FillSchema with SchemaType.Source adds the server's column types and keys to the
                ' filled table before the schema is written next to the XML file.
                SqlAdaperExport.FillSchema(DataSetExport, SchemaType.Source)
                DataSetExport.WriteXmlSchema(TxtBZielordner.Text & "\" & SqlTabelle & ".xsd")

                TableTEMP = New DataTable(SqlTabelle)
                ' Reading the schema first gives TableTEMP the server's column types, so ReadXml
                ' parses values into them instead of inferring strings.
                TableTEMP.ReadXmlSchema(TxtBZielordner.Text & "\" & SqlTabelle & ".xsd")
                TableTEMP.ReadXml(TxtBZielordner.Text & "\" & SqlTabelle & ".xml")
                ' Deleting every row first makes the table end up holding exactly the rows from
                ' the file.
                SqlExportCommand.CommandText = "Delete From [" & SqlTabelle.Replace("]", "]]") & "]"

                SqlExportCommand.ExecuteNonQuery()

                ' The bulk copy uses the already open connection and by default maps columns by
                ' ordinal, matching the schema's column order.
                SQLBulk = New SqlBulkCopy(SQLImport)
                SQLBulk.DestinationTableName = SqlTabelle
                SQLBulk.WriteToServer(TableTEMP)

                DataSetExport = Nothing
                SQLImport.Close()

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                SQLImport.Close()
            End Try

        Next
        MessageBox.Show("Erfolgreich Importiert.", "Importiert")

    End Sub
End Class
