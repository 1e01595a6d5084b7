' Drives the import/export form end to end against a fixture database: each test fills the
' connection fields, checks tables and clicks buttons, then compares message-box texts and table
' rows. WithForm shows the form and runs the test's action on it. Meanwhile a 50 ms timer records
' and closes every open message box, so modal boxes don't block the action, and exceptions from
' handlers are collected instead of ending the run. Exec and Rows query the database directly to
' set up data and to check it after the clicks. Every test calls Connect before ChooseTables,
' since the database combo stays disabled until a connection test passes.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports SQLXMLImExport
Imports Xunit

''' <summary>132 "SQL Im- und Export über XML": the form against the SQL Server stand-in (needs DISPLAY, e.g. Xvfb).</summary>
Public Class ImExportTests
    Implements IClassFixture(Of ImExportTests.Database)

    ''' <summary>A company database made from db/VelvelorFirma.sql.</summary>
    Public Class Database
        Inherits [Shared].SqlServerStandIn
        Public Sub New()
            MyBase.New("Velvelor001=db/VelvelorFirma.sql")
        End Sub
    End Class

    Private ReadOnly _Sql As Database
    ''' <summary>
    ''' The text of each message box the timer closed, in the order shown; tests compare them as a
    ''' user would have read them.
    ''' </summary>
    Private ReadOnly _Messages As New List(Of String)
    ''' <summary>
    ''' Messages of exceptions raised in the form's event handlers while WithForm runs.
    ''' </summary>
    Private ReadOnly _Errors As New List(Of String)

    Public Sub New(pSql As Database)
        _Sql = pSql
    End Sub

    Private Function Exec(pstrSql As String) As DataTable
        ' A new connection per call; Fill opens and closes it itself, and it runs the several
        ' statements of a setup string as one batch.
        Using con As New SqlConnection(_Sql.ConnectionString("Velvelor001"))
            Dim dt As New DataTable
            Using da As New SqlDataAdapter(pstrSql, con)
                da.Fill(dt)
            End Using
            Return dt
        End Using
    End Function

    Private Function Rows(pstrTable As String) As List(Of String)
        ' Each row as "PrjNr|NachtragNr", sorted so assertions don't depend on row order; PrjNr P1
        ' with NachtragNr 2 becomes "P1|2".
        Return Exec($"SELECT PrjNr, NachtragNr FROM {pstrTable}").Rows.Cast(Of DataRow)().
            Select(Function(r) $"{r(0)}|{r(1)}").OrderBy(Function(s) s).ToList()
    End Function

    Private Shared Function Ctl(Of T As Control)(pfrm As Form, pstrName As String) As T
        ' Finds a control by name among the form's direct children only; an unknown name gives
        ' Nothing.
        Return DirectCast(pfrm.Controls(pstrName), T)
    End Function

    ''' <summary>Shows the form as the program does; message boxes are read and closed, as a user would.</summary>
    Private Sub WithForm(pact As Action(Of Form))
        ' Mono ends a WinForms program on an exception in a handler; the program keeps going (My.Application.UnhandledException).
        Dim hdl As ThreadExceptionEventHandler = Sub(s, e) _Errors.Add(e.Exception.Message)
        AddHandler Application.ThreadException, hdl
        Dim tmr As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 ' The boxes show up as open forms of a type named MessageBoxForm;
                                 ' their text is read from the non-public msgbox_text field by
                                 ' reflection.
                                 For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
                                     _Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                     ' Closing the box ends its modal loop, so the button click
                                     ' that opened it returns and the test action goes on.
                                     f.Close()
                                 Next
                             End Sub
        tmr.Start()
        Try
            Using frm As New frmImExport()
                frm.Show()
                ' Lets the form finish showing and loading before the action touches its controls.
                Application.DoEvents()
                pact(frm)
                frm.Close()
            End Using
        Finally
            ' Timer and handler are removed even when an assertion fails, so they don't act during
            ' later tests.
            tmr.Dispose()
            RemoveHandler Application.ThreadException, hdl
        End Try
    End Sub

    Private Sub Connect(pfrm As Form, pstrUser As String)
        Ctl(Of ComboBox)(pfrm, "cmbSQLServer").Text = _Sql.DataSource
        Ctl(Of TextBox)(pfrm, "txtbUser").Text = pstrUser
        Ctl(Of TextBox)(pfrm, "txtbPasswort").Text = Database.Password
        Ctl(Of Button)(pfrm, "btnVerbindungtesten").PerformClick()
    End Sub

    Private Shared Sub ChooseTables(pfrm As Form, pstrFolder As String, ParamArray pstrTables As String())
        Dim cmb = Ctl(Of ComboBox)(pfrm, "cmbDatenbank")
        ' Picks Velvelor001 by the database_name column of the combo's DataRowView items;
        ' FindIndex gives -1 if it isn't listed.
        cmb.SelectedIndex = cmb.Items.Cast(Of DataRowView)().ToList().FindIndex(Function(r) CStr(r("database_name")) = "Velvelor001")
        Dim cls = Ctl(Of CheckedListBox)(pfrm, "clsTabellen")
        For i As Integer = 0 To cls.Items.Count - 1
            ' Checks only the named tables; names that aren't in the list are ignored.
            If pstrTables.Contains(CStr(DirectCast(cls.Items(i), DataRowView)("TABLE_NAME"))) Then cls.SetItemChecked(i, True)
        Next
        Ctl(Of TextBox)(pfrm, "TxtBZielordner").Text = pstrFolder
    End Sub

    Private Shared Function NewFolder() As String
        ' A fresh folder per call, so the files of different tests never meet.
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "imexport_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    <Fact>
    Public Sub ExportOfTwoCheckedTables_ImportBringsTheExportedRowsBack()
        ' Three rows in one table and one in the other make up the state that the export must
        ' bring back.
        Exec("DELETE FROM Projek_Nachtrag; INSERT INTO Projek_Nachtrag (PrjNr, NachtragNr) VALUES ('P1', 1), ('P1', 2), ('P2', 1)")
        Exec("DELETE FROM Projek_Druckparameter2; INSERT INTO Projek_Druckparameter2 (PrjNr, VariantenNr) VALUES ('P1', 0)")
        Dim strFolder As String = NewFolder()

        WithForm(Sub(frm)
                     Connect(frm, Database.User)
                     ChooseTables(frm, strFolder, "Projek_Nachtrag", "Projek_Druckparameter2")
                     Ctl(Of Button)(frm, "btnExportieren").PerformClick()

                     ' The collected messages become the failure text, so a failed export shows
                     ' why.
                     Assert.True(File.Exists(strFolder & "\Projek_Nachtrag.xml"), String.Join(vbLf, _Messages))
                     Assert.Contains("<NachtragNr>2</NachtragNr>", File.ReadAllText(strFolder & "\Projek_Nachtrag.xml"))
                     Assert.True(File.Exists(strFolder & "\Projek_Druckparameter2.xml"))

                     ' Between export and import the data changes: P1/2 is deleted, P2 becomes P9
                     ' and the second table is emptied; after the import only the exported rows
                     ' are there, with no P9.
                     Exec("DELETE FROM Projek_Nachtrag WHERE NachtragNr = 2; UPDATE Projek_Nachtrag SET PrjNr = 'P9' WHERE PrjNr = 'P2'; DELETE FROM Projek_Druckparameter2")
                     Ctl(Of Button)(frm, "btnImportieren").PerformClick()
                 End Sub)

        ' One message per button click, even with two tables checked.
        Assert.Equal({"Erfolgreich Exportiert.", "Erfolgreich Importiert."}, _Messages)
        Assert.Equal({"P1|1", "P1|2", "P2|1"}, Rows("Projek_Nachtrag"))
        Assert.Equal(1, Exec("SELECT PrjNr FROM Projek_Druckparameter2 WHERE VariantenNr = 0").Rows.Count)
    End Sub

    <Fact>
    Public Sub Export_IntoAMissingFolder_ReportsEachCheckedTable()
        ' The subfolder "fehlt" is never created, so each checked table fails to export.
        Dim strFolder As String = Path.Combine(NewFolder(), "fehlt")

        WithForm(Sub(frm)
                     Connect(frm, Database.User)
                     ChooseTables(frm, strFolder, "Projek_Nachtrag", "Projek_Druckparameter2")
                     Ctl(Of Button)(frm, "btnExportieren").PerformClick()
                 End Sub)

        ' Two tables checked, so two messages name the missing folder.
        Assert.Equal(2, _Messages.Where(Function(m) m.Contains("fehlt")).Count())
    End Sub

    <Fact>
    Public Sub Import_WithoutTheTablesXmlFile_StopsAndLeavesTheTableAlone()
        ' Nothing is ever written to the fresh folder used below, so the import finds no XML file.
        Exec("DELETE FROM Projek_Nachtrag; INSERT INTO Projek_Nachtrag (PrjNr, NachtragNr) VALUES ('P1', 1)")

        WithForm(Sub(frm)
                     Connect(frm, Database.User)
                     ChooseTables(frm, NewFolder(), "Projek_Nachtrag")
                     Ctl(Of Button)(frm, "btnImportieren").PerformClick()
                 End Sub)

        Assert.Equal({"Diese Tabelle existiert nicht."}, _Messages)
        ' The row is unchanged: the import stopped before it touched the table.
        Assert.Equal({"P1|1"}, Rows("Projek_Nachtrag"))
    End Sub

    <Fact>
    Public Sub ConnectionTest_WithoutUser_AsksForIt_AndUnlocksNothing()
        WithForm(Sub(frm)
                     ' An empty user makes the connection test ask for a name and leaves the
                     ' database list disabled.
                     Connect(frm, "")
                     Assert.False(Ctl(Of ComboBox)(frm, "cmbDatenbank").Enabled)
                 End Sub)

        Assert.Equal({"Bitte geben Sie bitte einen Username ein."}, _Messages)
    End Sub

End Class
