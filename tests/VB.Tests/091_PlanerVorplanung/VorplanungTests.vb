Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports PlanerVorplanung
Imports VB.Tests.Shared
Imports Xunit
Imports ZedGraph

Namespace Part091

    ''' <summary>
    ''' Company 001 of the planner: eight shown employees, two projects and an absence; project 2001 this week and next
    ''' week Monday to Friday with four employees, 2002 next week and the one after with one employee and two
    ''' pre-planned places (MA_INDEX 3998), employee 6 absent this Wednesday to Friday. Settings as the host installs
    ''' them: HKLM\Software\Codex\Pfade "Velvelor" → calsavex.ini.
    ''' </summary>
    Public Class VorplanungDatabase
        Inherits SqlServerStandIn

        Public ReadOnly Montag As Date = Date.Today.AddDays(-((CInt(Date.Today.DayOfWeek) + 6) Mod 7))

        Public Sub New()
            MyBase.New("Velvelor001=db/VelvelorFirma.sql")
            Dim ordner = Path.Combine(DataFolder, "velvelor")
            Directory.CreateDirectory(ordner)
            File.WriteAllText(Path.Combine(ordner, "calsavex.ini"), "[Version]" & vbCrLf & "SQLServer=" & DataSource & vbCrLf & "SQLUser=" & User & vbCrLf &
                              "SQLPasswort=" & Password & vbCrLf & "[Letzte_Firma]" & vbCrLf & "Firma=1" & vbCrLf)
            RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey("Software\Codex\Pfade").SetValue("Velvelor", ordner)
            Using con As New SqlConnection(ConnectionString("Velvelor001"))
                con.Open()
                For ma = 1 To 8
                    Execute(con, "INSERT INTO Plan_Mitarbeiter (MA_INDEX, Bezeichnung, Anzeigen) VALUES (@a, @b, 1)", ma, "Mitarbeiter " & ma)
                Next
                Execute(con, "INSERT INTO Plan_Projekte (PR_INDEX, PR_NUMMER, BEZEICHNUNG) VALUES (@a, @b, 'Neubau Schulstraße')", 2001, "P-2001")
                Execute(con, "INSERT INTO Plan_Projekte (PR_INDEX, PR_NUMMER, BEZEICHNUNG) VALUES (@a, @b, '')", 2002, "P-2002")
                Execute(con, "INSERT INTO Plan_Projekte (PR_INDEX, PR_NUMMER, BEZEICHNUNG) VALUES (@a, @b, 'Urlaub')", 1001, "U")
                For tag = 0 To 18
                    Dim datum = Montag.AddDays(tag)
                    If datum.DayOfWeek = DayOfWeek.Saturday OrElse datum.DayOfWeek = DayOfWeek.Sunday Then Continue For
                    For Each ma In If(tag < 12, {1, 2, 3, 4}, {})
                        Execute(con, "INSERT INTO Plan_Planung_Mitarbeiter (PR_INDEX, MA_INDEX, DATUM) VALUES (2001, @a, @b)", ma, datum)
                    Next
                    For Each ma In If(tag >= 7, {5, 3998, 3998}, {})
                        Execute(con, "INSERT INTO Plan_Planung_Mitarbeiter (PR_INDEX, MA_INDEX, DATUM) VALUES (2002, @a, @b)", ma, datum)
                    Next
                    If tag >= 2 AndAlso tag <= 4 Then Execute(con, "INSERT INTO Plan_Planung_Mitarbeiter (PR_INDEX, MA_INDEX, DATUM) VALUES (1001, 6, @b)", 0, datum)
                Next
            End Using
        End Sub

        Private Shared Sub Execute(con As SqlConnection, sql As String, a As Object, b As Object)
            Using cmd As New SqlCommand(sql, con)
                cmd.Parameters.AddWithValue("@a", a)
                cmd.Parameters.AddWithValue("@b", b)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' The pre-planning window as its COM host shows it (ShowMe), behind the licence check: the key (mscdpl.dll) is not
    ''' here, so SecurityClass is given the answer of a SQL Server installation. Needs DISPLAY (Xvfb).
    ''' </summary>
    Public Class VorplanungTests
        Implements IClassFixture(Of VorplanungDatabase)

        Private Const Privat As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Private ReadOnly _Sql As VorplanungDatabase

        Public Sub New(sql As VorplanungDatabase)
            _Sql = sql
        End Sub

        Private Shared Function Feld(Of T)(obj As Object, name As String) As T
            Return CType(obj.GetType().GetField(name, Privat).GetValue(obj), T)
        End Function

        <Fact>
        Public Sub ShowMe_PlannedEmployeesPerDay_DoubleClickOnDay_SelectDate()
            Dim frm As New Vorplanung
            Dim security = Feld(Of SecurityClass)(frm, "MySecurity")
            GetType(SecurityClass).GetField("DBType", Privat).SetValue(security, SecurityClass.eDatabaseType.SQL)
            Dim sched = Feld(Of AxSCHEDOCX2Lib.AxSchedOCX)(frm, "_schedVorplan")
            Dim graph = Feld(Of ZedGraphControl)(frm, "_zedGraph")
            Dim selected As New List(Of Date)
            AddHandler frm.SelectDate, Sub(d) selected.Add(d)
            Dim kurven As Dictionary(Of String, Double()) = Nothing
            Dim ticks = 0
            Dim poll As New Timer With {.Interval = 200}
            AddHandler poll.Tick,
                Sub()
                    ticks += 1
                    ' the chart is made once the form's timer has stopped
                    If Not Feld(Of Timer)(frm, "_Timer").Enabled AndAlso kurven Is Nothing Then
                        kurven = graph.GraphPane.CurveList.ToDictionary(Function(c) c.Label.Text, Function(c) Enumerable.Range(0, c.Points.Count).Select(Function(i) c.Points(i).Y).ToArray())
                        ' double-click on the day row of the time scale, on the second Wednesday
                        Dim x = AxSCHEDOCX2Lib.AxSchedOCX.ResourceWidth + 9 * AxSCHEDOCX2Lib.AxSchedOCX.DayWidth + 5
                        GetType(Control).GetMethod("OnMouseDoubleClick", Privat).Invoke(sched, {New MouseEventArgs(MouseButtons.Left, 2, x, AxSCHEDOCX2Lib.AxSchedOCX.ScaleRowHeight + 5, 0)})
                    ElseIf ticks > 150 Then
                        frm.CloseMe()
                    End If
                End Sub
            poll.Start()
            frm.ShowMe()
            poll.Stop()

            Assert.NotNull(kurven)
            ' per day from this Monday: planned employees (2001 and 2002's own), pre-planned places, absent ones
            Assert.Equal({4.0, 4, 4, 4, 4, 0, 0, 5, 5, 5, 5, 5, 0, 0, 1, 1, 1, 1, 1, 0}, kurven("Verplante Mitarbeiter").Take(20))
            Assert.Equal({0.0, 0, 0, 0, 0, 0, 0, 2, 2, 2, 2, 2, 0, 0, 2, 2, 2, 2, 2, 0}, kurven("Vorplanung").Take(20))
            Assert.Equal({0.0, 0, 1, 1, 1, 0, 0, 0}, kurven("Abwesend").Take(8))
            Assert.Equal({8.0, 8}, kurven("Anzahl Mitarbeiter"))
            ' Gantt: one row per project (the absence none, 2002 by its number), a bar per run of days without a weekend gap
            Assert.Equal(2, sched.ResMax)
            Assert.Equal(4, sched.TBMax)
            Assert.Equal({"5 Days", "5 Days", "5 Days", "5 Days"}, Enumerable.Range(0, 4).Select(Function(i) sched.TBDur(CShort(i))))
            ' the picked day, then Nothing as the form closes (it is only hidden)
            Assert.Equal({_Sql.Montag.AddDays(9), Nothing}, selected)
            Assert.False(frm.Visible)
        End Sub

        <Fact>
        Public Sub DatabaseType_WithoutLicenceKey_Refused()
            ' the key's library (mscdpl.dll) is not here: the check stays in force and names no database type
            Assert.Throws(Of DllNotFoundException)(Function() New SecurityClass().DatabaseType)
        End Sub

    End Class

End Namespace
