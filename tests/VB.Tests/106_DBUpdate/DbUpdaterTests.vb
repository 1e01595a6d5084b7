' Runs the database update over every company listed in the global Velvelor_Firma table and checks
' the columns and measurement tables it builds from the position texts. xUnit creates the class
' afresh for each test, so every test gets new databases, which Dispose removes. The constructor
' brings both companies to their state before the update. Execute and Rows give direct SQL access.
' Update runs the updater and fails the test with the updater's error message if it reports
' failure.
Imports System.Data
Imports System.Data.SqlClient
Imports DBUpdate
Imports Xunit

''' <summary>
''' 106 "VelveLor DB-Update": DbUpdater.PerformDBUpdate, as the window's worker runs it, over every company of
''' Velvelor_Firma. Both companies are of before the update (no measurement tables); Velvelor002's Projek_Position2 also
''' lacks the four new columns.
''' </summary>
Public Class DBUpdateTests
    Implements IDisposable

    Private ReadOnly _Sql As New [Shared].SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "Velvelor002=db/VelvelorFirma.sql")

    ' »Raum| starts the next line's Bezeichnung; "Fertigstellung 50,0 %" is the completion; text after the last | is not read
    Private Const MENGEN As String = "»Wohnzimmer|3,5*2,5|4*2|Fertigstellung 50,0 %|Rest"

    Public Sub New()
        Execute("Velvelor", "INSERT INTO Velvelor_Firma (RecordNr, Firmenname) VALUES (1, 'Dach GmbH'), (2, 'Holz KG')")
        Execute("Velvelor002", "DROP TABLE Projek_Position2")
        ' The table is rebuilt with only five columns, so the update has to add the remaining ones
        ' to this company's table.
        Execute("Velvelor002", "CREATE TABLE Projek_Position2 (RecordNr int NULL, PrjNr nvarchar(8) NULL, Schluessel nvarchar(32) NULL, IstMengenText nvarchar(255) NULL, ZuAbschlagBerücksichtigen bit NULL)")
        For Each strDb In {"Velvelor001", "Velvelor002"}
            Execute(strDb, "DROP TABLE Projek_Aufmass")
            Execute(strDb, "DROP TABLE Projek_AufmassPositionen")
            ' Each company gets three positions: one with the full measurement text, one with no
            ' text, and one whose text is the single line '12|'.
            Execute(strDb, "INSERT INTO Projek_Position2 (RecordNr, PrjNr, Schluessel, IstMengenText) VALUES (1, 'P1', '01.001', @m), (2, 'P1', '01.002', NULL), (3, 'P2', '01.001', '12|')",
                    New SqlParameter("@m", MENGEN))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Sql.Dispose()
    End Sub

    Private Sub Execute(pstrDb As String, pstrSql As String, ParamArray pParams As SqlParameter())
        Using con As New SqlConnection(_Sql.ConnectionString(pstrDb)), cmd As New SqlCommand(pstrSql, con)
            cmd.Parameters.AddRange(pParams)
            con.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Function Rows(pstrDb As String, pstrSql As String) As String()
        Using da As New SqlDataAdapter(pstrSql, _Sql.ConnectionString(pstrDb))
            Dim dt As New DataTable
            da.Fill(dt)
            ' NULL reads back as an empty string, so a NULL column shows as an empty field between
            ' pipes; the invariant culture keeps number formatting independent of the machine's
            ' settings.
            Return dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture)))).ToArray()
        End Using
    End Function

    Private Function Update(pbolRepair As Boolean) As DbUpdater
        Dim updater As New DbUpdater
        ' pbolRepair is passed on to PerformDBUpdate; the second test shows that True rebuilds the
        ' measurements from the texts.
        Dim ok = updater.PerformDBUpdate(New DbSettings With {.Server = _Sql.DataSource, .User = [Shared].SqlServerStandIn.User, .Password = [Shared].SqlServerStandIn.Password, .InitialDb = "Velvelor"}, pbolRepair)
        Assert.True(ok, updater.ErrMsg)
        Return updater
    End Function

    <Fact>
    Public Sub EveryCompany_GetsTheNewColumns_AndTheMeasurementTablesFromItsPositionTexts()
        Dim updater = Update(False)

        Assert.Equal("Datenbank-Aktualisierung beendet.", updater.ProgressMsg1)
        For Each strDb In {"Velvelor001", "Velvelor002"}
            ' Each project with a measurement text gets one measurement numbered 1; position
            ' 01.002, which has no text, adds no lines.
            Assert.Equal({"P1|1|Aufmaß 1", "P2|1|Aufmaß 1"}, Rows(strDb, "SELECT PrjNr, AufmassNr, Bezeichnung FROM Projek_Aufmass ORDER BY PrjNr"))
            Assert.Equal({"P1|01.001|1|Wohnzimmer|3,5*2,5|Update", "P1|01.001|2||4*2|Update", "P2|01.001|1||12|Update"},
                         Rows(strDb, "SELECT PrjNr, Schluessel, Zeile, Bezeichnung, Berechnung, Benutzer FROM Projek_AufmassPositionen ORDER BY PrjNr, Zeile"))
            ' ZuAbschlagBerücksichtigen ends up True in every row, including rows inserted without
            ' a value for it.
            Assert.Equal({"01.001|50|True", "01.002||True", "01.001||True"},
                         Rows(strDb, "SELECT Schluessel, Fertigstellungsgrad, ZuAbschlagBerücksichtigen FROM Projek_Position2 ORDER BY RecordNr"))
        Next
        ' The columns added to Velvelor002's rebuilt table are left empty.
        Assert.Equal({"||"}, Rows("Velvelor002", "SELECT Rapport, DatumVon, DatumBis FROM Projek_Position2 WHERE RecordNr = 1"))
    End Sub

    <Fact>
    Public Sub SecondRun_KeepsTheMeasurements_RepairRebuildsThemFromTheTexts()
        Update(False)
        ' A hand-made line found in no text: a plain second run keeps it, and a repair run removes
        ' it.
        Execute("Velvelor001", "INSERT INTO Projek_AufmassPositionen (PrjNr, AufmassNr, Zeile, Berechnung) VALUES ('P1', 1, 9, 'von Hand')")
        Dim strSql = "SELECT Zeile, Berechnung FROM Projek_AufmassPositionen WHERE PrjNr = 'P1' ORDER BY Zeile"

        Update(False)
        Assert.Equal({"1|3,5*2,5", "2|4*2", "9|von Hand"}, Rows("Velvelor001", strSql))

        Update(True)
        Assert.Equal({"1|3,5*2,5", "2|4*2"}, Rows("Velvelor001", strSql))
    End Sub

    <Fact>
    Public Sub MissingCompanyDatabase_Fails_WithItsName_EarlierCompaniesStayUpdated()
        Execute("Velvelor", "INSERT INTO Velvelor_Firma (RecordNr, Firmenname) VALUES (3, 'Ohne Datenbank')")
        ' Company 2 becomes number 4, so it comes after company 3, which has no database; the
        ' checks show that company 1 was updated and company 4 was never reached.
        Execute("Velvelor", "UPDATE Velvelor_Firma SET RecordNr = 4 WHERE RecordNr = 2")
        Dim updater As New DbUpdater

        Dim ok = updater.PerformDBUpdate(New DbSettings With {.Server = _Sql.DataSource, .User = [Shared].SqlServerStandIn.User, .Password = [Shared].SqlServerStandIn.Password, .InitialDb = "Velvelor"}, False)

        Assert.False(ok)
        ' The error names the missing database in lower case.
        Assert.Contains("'velvelor003'", updater.ErrMsg)
        Assert.Equal(2, Rows("Velvelor001", "SELECT * FROM Projek_Aufmass").Length)
        Assert.Equal(0, Rows("Velvelor002", "SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'Projek_Aufmass'").Length)
    End Sub
End Class
