' Drives the phone-book search form end to end. The constructor points the TFD_PHONEBOOK
' environment variable at a directory text file in the repository. WithForm shows a real frmSuche
' and runs a test body against it, while Ctl and Rows look up controls by name and flatten the
' result grid into comparable strings. A timer running beside the form reads and closes each
' message box that appears, so modal prompts do not block the clicks. It records their texts in
' _Messages, which is asserted after the form has closed.
Imports System.IO
Imports System.Windows.Forms
Imports Common.Classes
Imports Xunit

''' <summary>078 CalvarioTelefonbuchCD: frmSuche searching the directory file of the Tfd.dll stand-in (stubs/Tfd,
''' libTfd.so beside the tests; needs DISPLAY, e.g. Xvfb).</summary>
Public Class TelefonbuchSucheTests

    ''' <summary>
    ''' Texts of the message boxes closed by the timer in WithForm, in the order they appeared;
    ''' xUnit builds a new instance per test, so each test starts with an empty list.
    ''' </summary>
    Private ReadOnly _Messages As New List(Of String)

    Public Sub New()
        ' Set before any form is created so the search reads the test directory file; environment
        ' variables are process-wide, so every test in the process sees this path.
        Environment.SetEnvironmentVariable("TFD_PHONEBOOK", Path.Combine([Shared].SqlServerStandIn.RepoRoot, "stubs", "Tfd", "Telefonbuch.txt"))
    End Sub

    Private Shared Function Ctl(Of T As Control)(pfrm As Form, pstrName As String) As T
        ' Find searches nested containers too (the True argument); indexing (0) throws if no
        ' control has that name and DirectCast throws on another type, so a renamed control fails
        ' the test at once.
        Return DirectCast(pfrm.Controls.Find(pstrName, True)(0), T)
    End Function

    ''' <summary>The grid's rows as "name | street | place | numbers".</summary>
    Private Shared Function Rows(pfrm As Form) As List(Of String)
        ' Multi-line cells are joined with ", ", e.g. an entry with three numbers becomes
        ' "0511/123456, Fax 0511/123457, Mobil 0171/9876543".
        Return Ctl(Of DataGridView)(pfrm, "grdAdressen").Rows.Cast(Of DataGridViewRow)().
            Select(Function(r) String.Join(" | ", r.Cells.Cast(Of DataGridViewCell)().Select(Function(c) CStr(c.Value).Replace(vbNewLine, ", ")))).ToList()
    End Function

    ''' <summary>Shows the form as the program does; message boxes are read and closed, as a user would.</summary>
    Private Sub WithForm(pact As Action(Of Form))
        ' A message box is modal, so PerformClick does not return until it is closed; the timer's
        ' Tick still runs inside the modal message loop and closes it.
        Dim tmr As New Timer With {.Interval = 50}
        AddHandler tmr.Tick, Sub()
                                 ' Boxes are matched by an internal form type name and read
                                 ' through a private field, so this depends on the Windows Forms
                                 ' implementation in use; ToList copies the open forms before
                                 ' Close changes that collection.
                                 For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
                                     _Messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                     f.Close()
                                 Next
                             End Sub
        tmr.Start()
        Try
            Using frm As New frmSuche()
                frm.Show()
                ' Lets the form's load and first paint run before the test body touches its
                ' controls.
                Application.DoEvents()
                pact(frm)
                frm.Close()
            End Using
        Finally
            ' Disposed in Finally so a failed assertion does not leave a timer closing the next
            ' test's forms.
            tmr.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub NameAndPlace_ReverseLookup_AndRadius_FillTheGrid()
        WithForm(Sub(frm)
                     Ctl(Of TextBox)(frm, "txtName").Text = "mayer"
                     Ctl(Of TextBox)(frm, "txtOrt").Text = "Hann"
                     Ctl(Of Button)(frm, "btnSearch").PerformClick()
                     Assert.Equal({"Mayer Hans, Dachdeckermeister | Hauptstr. 12 | 30159 Hannover | 0511/123456, Fax 0511/123457, Mobil 0171/9876543",
                                   "Mayer Petra Dr., Ärztin | Lindenallee 3 | 30175 Hannover | 0511/884422"}, Rows(frm))
                     Assert.Equal("2 Einträge gefunden", Ctl(Of Label)(frm, "lblFehler").Text)
                     Assert.True(Ctl(Of Button)(frm, "btnOK").Enabled)

                     ' reverse lookup: the whole number, also a second number of the entry
                     Ctl(Of TextBox)(frm, "txtTelNr").Text = "040 8899002"
                     ' The typed "040 8899002" with a space matches the stored second number
                     ' 040/8899002, and the reverse lookup clears the name field.
                     Ctl(Of Button)(frm, "btnRufnummer").PerformClick()
                     Assert.Equal({"Schulz Bernd, Bauunternehmung, und Schulz Maria | Elbchaussee 55 | 22763 Hamburg | 040/8899001, 040/8899002"}, Rows(frm))
                     Assert.Equal("", Ctl(Of TextBox)(frm, "txtName").Text)

                     ' radius: 3 km around Hauptstr. 30159 holds both Hannover entries and no other
                     Ctl(Of TextBox)(frm, "txtUmkreisStrasse").Text = "Hauptstrasse"
                     Ctl(Of TextBox)(frm, "txtUmkreisPLZ").Text = "30159"
                     Ctl(Of TextBox)(frm, "txtUmkreisKM").Text = "3"
                     Ctl(Of Button)(frm, "btnUmkreis").PerformClick()
                     ' The radius search writes the street back as the directory stores it,
                     ' replacing the typed "Hauptstrasse".
                     Assert.Equal("Hauptstr.", Ctl(Of TextBox)(frm, "txtUmkreisStrasse").Text)
                     ' Only the text before the first comma is compared, the name without the
                     ' occupation.
                     Assert.Equal({"Mayer Hans", "Mayer Petra Dr."}, Rows(frm).Select(Function(r) r.Split(","c)(0)))

                     ' a radius search whose street is not found leaves no rows of the last one to pick
                     Ctl(Of TextBox)(frm, "txtUmkreisStrasse").Text = "Nirgendwo"
                     Ctl(Of Button)(frm, "btnUmkreis").PerformClick()
                     ' The grid is emptied rather than keeping the previous radius hits; the
                     ' message box this raises is checked after the form closes.
                     Assert.Empty(Rows(frm))
                 End Sub)
        ' One box in the whole run: the successful searches raise none.
        Assert.Equal({"Die Strasse/PLZ für die Umkreissuche konnte nicht gefunden werden. Bitte korrigieren Sie die Eingaben."}, _Messages)
    End Sub

    <Fact>
    Public Sub SearchErrors_NoCriteriaAndUnknownStreet_ShowTheLibrarysText_RegionTypeGoesToTheLabel()
        WithForm(Sub(frm)
                     Ctl(Of Button)(frm, "btnSearch").PerformClick()
                     ' An empty search reports through a message box (see the final assertion) and
                     ' the label, and btnOK stays disabled.
                     Assert.Equal("Bitte geben Sie einen Suchbegriff ein.", Ctl(Of Label)(frm, "lblFehler").Text)
                     Assert.False(Ctl(Of Button)(frm, "btnOK").Enabled)

                     Ctl(Of TextBox)(frm, "txtUmkreisStrasse").Text = "Nirgendwo"
                     Ctl(Of TextBox)(frm, "txtUmkreisPLZ").Text = "30159"
                     Ctl(Of Button)(frm, "btnUmkreis").PerformClick()

                     Ctl(Of Button)(frm, "btnExpand").PerformClick()
                     Ctl(Of ComboBox)(frm, "cmbPLZ").SelectedIndex = 1
                     Ctl(Of TextBox)(frm, "txtPLZ2").Text = "Niedersachsen"
                     Ctl(Of Button)(frm, "btnErweitertSearch").PerformClick()
                     ' Index 1 with a region name makes the library return an error, whose code
                     ' and text go to the label and not to a message box, as the final list shows.
                     Assert.Equal("Fehler während der Suche: rc=4294967294 Gebietsart 1 ist im Telefonbuch nicht enthalten.", Ctl(Of Label)(frm, "lblFehler").Text)
                 End Sub)
        Assert.Equal({"Bitte geben Sie einen Suchbegriff ein.",
                      "Die Strasse/PLZ für die Umkreissuche konnte nicht gefunden werden. Bitte korrigieren Sie die Eingaben."}, _Messages)
    End Sub

End Class
