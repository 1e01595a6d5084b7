' Tests the module licence check from loading to result: LizenzierungLaden reaches the Friend
' loader in Common.VB by reflection, and each test then calls ModulRegistrieren and reads its
' return code and LastError. The codes seen here are -1 for an unknown module number, -2 for no
' licence and -3 for an expired trial, while unreadable licence data is only checked to be
' negative. Most tests share one global database with no licence rows; the expired-trial test
' builds its own database, so its inserted row stays out of the shared one.
Imports System.IO
Imports System.Reflection
Imports LIC_Check_Interfaces
Imports VB.Tests.Shared
Imports Xunit

Namespace LICCheck

    Public Class VelvelorDatenbank
        Inherits SqlServerStandIn

        Public Sub New()
            MyBase.New("Velvelor=db/Velvelor.sql")
        End Sub
    End Class

    ''' <summary>
    ''' The module licence check as the programs run it: LIC_Check.dll loaded by name through the loader
    ''' Common.VB.Classes.Lizenzierung.LizenzierungLaden (Friend in Common.VB, so called by reflection), then
    ''' ModulRegistrieren and LastError as LizenzPruefung reads them.
    ''' </summary>
    Public Class LizenzierungTests
        Implements IClassFixture(Of VelvelorDatenbank)

        Private ReadOnly _Sql As VelvelorDatenbank

        Public Sub New(sql As VelvelorDatenbank)
            _Sql = sql
        End Sub

        ''' <summary>
        ''' The last parameter is the ByRef error text; reflection writes ByRef results back into
        ''' the argument array, so the text is read from args(5) after Invoke.
        ''' </summary>
        Private Shared Function LizenzierungLaden(pstrLicCheckDir As String, pstrJetDbDir As String, pstrServer As String, ByRef prefstrErrMsg As String) As ILizenzierung
            Dim loaderType As Type = GetType(Common.VB.Classes.DataAccess).Assembly.GetType("Common.VB.Classes.Lizenzierung", True)
            ' Argument order: LIC_Check folder, Jet database folder, server, user, password and
            ' the error text.
            Dim args() As Object = {pstrLicCheckDir, pstrJetDbDir, pstrServer, SqlServerStandIn.User, SqlServerStandIn.Password, ""}
            Dim result As Object = loaderType.GetMethod("LizenzierungLaden", BindingFlags.Public Or BindingFlags.Static).Invoke(Nothing, args)
            prefstrErrMsg = CStr(args(5))
            Return CType(result, ILizenzierung)
        End Function

        ''' <summary>
        ''' The load directory is the test assembly's own folder, where LIC_Check.dll is looked for.
        ''' </summary>
        Private Shared ReadOnly Property LicCheckDir As String = Path.GetDirectoryName(GetType(LizenzierungTests).Assembly.Location)

        ''' <summary>
        ''' A new empty temporary folder: as the LIC_Check folder it makes loading fail, and as the
        ''' Jet folder it holds no licence data.
        ''' </summary>
        Private Shared Function LeeresVerzeichnis() As String
            Dim strDir As String = Path.Combine(Path.GetTempPath(), "lic-test-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(strDir)
            Return strDir
        End Function

        <Fact>
        Public Sub ModulStart_KeineLizenz_NichtLizenziert()
            Dim strErr As String = Nothing
            ' An empty Jet folder plus the fixture's server; a successful load leaves strErr
            ' empty.
            Dim lic As ILizenzierung = LizenzierungLaden(LicCheckDir, "", _Sql.DataSource, strErr)
            Assert.Equal("", strErr)

            Dim intResult As Integer = lic.ModulRegistrieren(1500)
            Assert.Equal("Für das Modul 1500 (WinArchivDMS) ist keine Lizenz vorhanden.", lic.LastError)
            Assert.Equal(-2, intResult)

            ' LizenzenEinlesen fills Lizenzen; with no rows it stays empty and module 1500 is not
            ' active.
            lic.LizenzenEinlesen()
            Assert.False(lic.IstModulAktiviert(1500))
            Assert.Empty(lic.Lizenzen)
        End Sub

        <Fact>
        Public Sub ModulStart_TestversionAbgelaufen_NichtLizenziert()
            ' A private database, disposed by the Using block, so the inserted licence row never
            ' reaches the shared fixture.
            Using sql As New VelvelorDatenbank()
                ' An expired trial of module 1400 (it ends today, so it no longer counts).
                Using con As New System.Data.SqlClient.SqlConnection(sql.ConnectionString("Velvelor"))
                    con.Open()
                    Using cmd As New System.Data.SqlClient.SqlCommand("INSERT INTO Velvelor_LIC (RecordNr, LicData) VALUES (1, @LicData)", con)
                        ' The stored date is today (yyyy-MM-dd); the expected message (dd.MM.yyyy)
                        ' shows that a trial ending today already counts as expired.
                        cmd.Parameters.AddWithValue("@LicData", "DB=SQL|Schule=0|Ermittlung=|M=1400;0;" & Date.Today.ToString("yyyy-MM-dd") & ";")
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
                Dim strErr As String = Nothing
                Dim lic As ILizenzierung = LizenzierungLaden(LicCheckDir, "", sql.DataSource, strErr)

                Dim intResult As Integer = lic.ModulRegistrieren(1400)
                Assert.Equal("Die Testversion des Moduls 1400 (WinTelefonie+) ist am " & Date.Today.ToString("dd.MM.yyyy") & " abgelaufen.", lic.LastError)
                Assert.Equal(-3, intResult)

                lic.LizenzenEinlesen()
                ' After reading, module 1400 still counts as a trial version but is not activated.
                Assert.True(lic.IstTestVersion(1400))
                Assert.False(lic.IstModulAktiviert(1400))
            End Using
        End Sub

        <Fact>
        Public Sub ModulStart_OhneLizenzDatenbank_NichtLizenziert()
            Dim strErr As String = Nothing
            ' No server and an empty Jet folder leave nothing to read the licences from.
            Dim lic As ILizenzierung = LizenzierungLaden(LicCheckDir, LeeresVerzeichnis(), "", strErr)

            Assert.True(lic.ModulRegistrieren(1500) < 0)
            Assert.Equal("Die Lizenz-Informationen konnten nicht gelesen werden.", lic.LastError)
        End Sub

        <Fact>
        Public Sub ModulStart_UnbekanntesModul_Fehler()
            Dim strErr As String = Nothing
            Dim lic As ILizenzierung = LizenzierungLaden(LicCheckDir, "", _Sql.DataSource, strErr)

            ' A number outside the known modules gives -1.
            Assert.Equal(-1, lic.ModulRegistrieren(99999))
            Assert.Contains("Ungültige Modul-Nr.: 99999", lic.LastError)
        End Sub

        <Fact>
        Public Sub Laden_OhneLicCheckDll_Fehler()
            Dim strErr As String = Nothing

            ' Without LIC_Check.dll the loader returns Nothing and puts the not-found text in the
            ' ByRef error.
            Assert.Null(LizenzierungLaden(LeeresVerzeichnis(), "", _Sql.DataSource, strErr))
            Assert.Contains("Lizenz-Modul nicht gefunden.", strErr)
        End Sub

    End Class

End Namespace
