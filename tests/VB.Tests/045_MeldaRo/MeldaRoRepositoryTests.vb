' Runs 045's repositories against the company database of the VelvelorFirmaDb fixture, and each
' repository gets its own WDDBConnection from Verbindung. The first test seeds services with a
' plain DataAccess, stores one user's order and a commodity group through their repositories, then
' reads the group's services back in that order. The second writes project positions for two
' projects and reads those of one back. The third shows that a failed login comes back as an empty
' list plus error text rather than an exception.
Imports MeldaRo
Imports MeldaRo.Entities
Imports MeldaRo.Repositories
Imports Xunit

Namespace MeldaRoRepositories

    ''' <summary>
    ''' 045's repositories as the project assistant (066) opens them: one WDDBConnection (DBType=sql) on the SQL Server
    ''' stand-in, the services of a commodity group in the user's order, the positions of a project variant, a refused login.
    ''' </summary>
    Public Class MeldaRoRepositoryTests
        Implements IClassFixture(Of CommonLibrary.VelvelorFirmaDb)

        Private ReadOnly _Sql As CommonLibrary.VelvelorFirmaDb

        Public Sub New(sql As CommonLibrary.VelvelorFirmaDb)
            _Sql = sql
        End Sub

        ''' <summary>
        ''' The password is the only argument that varies, which lets a test open a connection whose
        ''' login fails; all other arguments are the same for every connection.
        ''' </summary>
        Private Function Verbindung(pstrPasswort As String) As WDDBConnection
            Return New WDDBConnection(DBType.MSSQL, _Sql.DataSource, [Shared].SqlServerStandIn.User, pstrPasswort, "", 1, 10)
        End Function

        <Fact>
        Public Sub Leistungen_EinerWarengruppe_InBenutzerReihenfolge()
            Dim strErr As String = ""
            Dim objDA As New Global.Common.Classes.DataAccess With {.Server = _Sql.DataSource, .User = [Shared].SqlServerStandIn.User,
                .Password = [Shared].SqlServerStandIn.Password, .FirmenNr = 1, .DBType = Global.Common.Classes.DataAccess.EnumDBType.SQL}
            ' L-300 goes to group "999", so it must not appear among the DACH services read below.
            For Each strNr In {"L-100", "L-200", "L-300"}
                objDA.DBNonQuery("SLeist", "INSERT INTO SLeist_Stammdaten (LeistNr, Kurztext, Mengeneinheit, Warengruppe) VALUES (@Nr, @Text, 'm', @Gruppe)",
                                 New Dictionary(Of String, Object) From {{"Nr", strNr}, {"Text", "Dachrinne " & strNr}, {"Gruppe", If(strNr = "L-300", "999", "DACH")}})
            Next
            ' User 104 gets L-200 at position 1 and L-100 at position 2, the reverse of their
            ' numbers, so the expected order can only come from these rows.
            Dim repoReihenfolge As New LeistungReihenfolgeRepository(Verbindung([Shared].SqlServerStandIn.Password))
            repoReihenfolge.Insert(New LeistungReihenfolge With {.LeistNr = "L-200", .BenutzerNr = 104, .ReihenfolgeNr = 1}, strErr)
            repoReihenfolge.Insert(New LeistungReihenfolge With {.LeistNr = "L-100", .BenutzerNr = 104, .ReihenfolgeNr = 2}, strErr)
            ' strErr is checked once, after both inserts.
            Assert.True(strErr = "", strErr)
            ' the columns that 066's start reads
            Dim repoLeistung As New LeistungRepository(Verbindung([Shared].SqlServerStandIn.Password))
            For Each strSpalte In {"RecordNr", "LeistNr", "Kurztext", "Langtext", "Mengeneinheit", "Festpreis", "Fremdkosten", "Lohnminuten", "MatKosten", "Lohngruppe", "Materialgruppe", "Fremdgruppe"}
                repoLeistung.PropertiesFilter.Add(strSpalte)
            Next

            ' the group the assistant starts on, then the services of the group picked below it
            Dim repoGruppe As New WLGruppeRepository(Verbindung([Shared].SqlServerStandIn.Password))
            repoGruppe.Insert(New WLGruppe With {.Zaehler = 1, .Gruppe = "DACH", .Bezeichnung = "Dacharbeiten", .Hauptgruppe = ""}, strErr)
            Assert.True(strErr = "", strErr)
            ' The lookup with "dach" must find the group stored as "DACH", so the test expects
            ' GetByGruppe to match regardless of case.
            Assert.Equal("Dacharbeiten", repoGruppe.GetByGruppe("dach", strErr).Bezeichnung)
            Dim lisLeistungen = repoLeistung.GetListByWarengruppe("DACH", True, 104, strErr)

            Assert.True(strErr = "", strErr)
            ' L-300 is left out, and L-200 comes before L-100 because of user 104's order.
            ' Assert.Equal compares the two sequences element by element in order.
            Assert.Equal({"L-200", "L-100"}, lisLeistungen.Select(Function(l) l.LeistNr))
            ' The first result's Kurztext shows that the columns named in PropertiesFilter are
            ' filled, not only LeistNr.
            Assert.Equal("Dachrinne L-200", lisLeistungen(0).Kurztext)
        End Sub

        <Fact>
        Public Sub ProjektPositionen_EinerVariante()
            Dim strErr As String = ""
            Dim repoPos As New ProjektPositionRepository(Verbindung([Shared].SqlServerStandIn.Password))
            repoPos.Insert(New ProjektPosition With {.PrjNr = "1001", .LfdNr = 1, .Nr = "L-100", .Bezeichnung = "Dachrinne", .SollMenge = 12.5}, strErr)
            repoPos.Insert(New ProjektPosition With {.PrjNr = "1001", .LfdNr = 2, .Nr = "L-200", .Bezeichnung = "Fallrohr", .SollMenge = 3}, strErr)
            ' This position belongs to project 1002, which the query for 1001 must leave out. It
            ' is also the only one without a SollMenge.
            repoPos.Insert(New ProjektPosition With {.PrjNr = "1002", .LfdNr = 1, .Nr = "L-300", .Bezeichnung = "Anderes Projekt"}, strErr)
            Assert.True(strErr = "", strErr)

            Dim lisPos = repoPos.GetListByPrjNr("1001", 0, strErr)

            Assert.True(strErr = "", strErr)
            ' Only the two positions of 1001 come back, in LfdNr order. The next line checks that
            ' the decimal 12.5 survives the round trip.
            Assert.Equal({"Dachrinne", "Fallrohr"}, lisPos.Select(Function(p) p.Bezeichnung))
            Assert.Equal(12.5, lisPos(0).SollMenge)
        End Sub

        <Fact>
        Public Sub FalschesPasswort_FehlertextStattListe()
            Dim strErr As String = ""
            ' The password "falsch" makes the login fail, and the call must still return a list
            ' rather than throw.
            Dim lisLeistungen = New LeistungRepository(Verbindung("falsch")).GetListByWarengruppe("DACH", False, 0, strErr)
            Assert.Empty(lisLeistungen)
            ' The error text only has to contain "Login", in any letter case.
            Assert.Contains("Login", strErr, StringComparison.OrdinalIgnoreCase)
        End Sub
    End Class
End Namespace
