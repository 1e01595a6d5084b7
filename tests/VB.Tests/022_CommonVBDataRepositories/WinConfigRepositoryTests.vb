' Runs WinConfig's repository adapters against a SQL Server fixture that creates one global
' database and two company databases from scripts. Each test builds a DataAccess with NewDA for a
' company number, wraps a Common.VB repository in the matching WinConfig.Data adapter, and drives
' insert, read, update and delete through the adapter. The fixture is shared by the whole class,
' so rows left by one test are visible to the others, and each test keys its rows by its own
' numbers (100, 200, 300, record 7, record 8) so that its Single lookups find one row. The company
' number decides which database a company repository reaches, and a company without a database
' ends in an exception.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports VB.Tests.Shared
Imports Xunit

Namespace Part022

  ''' <summary>The global database and two company databases with their tables from db/.</summary>
  Public Class VelvelorDatabases
    Inherits SqlServerStandIn

    ''' <summary>
    ''' Each argument pairs a logical database name with its script; both company databases come
    ''' from the same script, so they hold the same tables.
    ''' </summary>
    Public Sub New()
      MyBase.New("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "Velvelor002=db/VelvelorFirma.sql")
    End Sub
  End Class

  ''' <summary>
  ''' The Velvelor repositories (022) as WinConfig joins them: one DataAccess on SQL Server for the
  ''' company of the command line, wrapped by the WinConfig.Data adapters (032).
  ''' </summary>
  Public Class WinConfigRepositoryTests
    Implements IClassFixture(Of VelvelorDatabases)

    Private ReadOnly _Sql As VelvelorDatabases

    Public Sub New(sql As VelvelorDatabases)
      _Sql = sql
    End Sub

    ''' <summary>
    ''' Gives each repository its own DataAccess on the fixture's server; firmenNr defaults to 1,
    ''' which the DataAccess rules turn into the company database Velvelor001.
    ''' </summary>
    Private Function NewDA(Optional firmenNr As Integer = 1) As DataAccess
      Return New DataAccess() With {.Server = _Sql.DataSource, .User = SqlServerStandIn.User, .Password = SqlServerStandIn.Password,
                                    .DBType = DataAccess.EnumDBType.SQLSERVER, .FirmenNr = firmenNr}
    End Function

    <Fact>
    Public Sub WageTypes_InsertReadUpdateDelete()
      ' RecordNr is not set here; the tests take it from the row read back through GetList.
      Dim repo = New WinConfig.Data.VelvelorLohnartRepository(New LohnartRepository(NewDA()))
      repo.Insert(New Lohnart() With {.Nummer = "100", .Bezeichnung = "Stundenlohn", .Faktor = 1.25, .ExportLohn = True, .LohnartTyp = 2, .BRZSymbol = "STD"})

      Dim stored = repo.GetList().Single(Function(l) l.Nummer = "100")
      Assert.Equal("Stundenlohn", stored.Bezeichnung)
      Assert.Equal(1.25, stored.Faktor)
      Assert.True(stored.ExportLohn)
      Assert.Equal(2, stored.LohnartTyp)

      stored.Bezeichnung = "Überstunden"
      repo.Update(stored)
      Assert.Equal("Überstunden", repo.GetById(stored.RecordNr).Bezeichnung)

      repo.Delete(stored.RecordNr)
      ' GetById on a deleted record gives Nothing rather than throwing.
      Assert.Null(repo.GetById(stored.RecordNr))
    End Sub

    <Fact>
    Public Sub Companies_InsertReadUpdateDelete()
      Dim repo = New WinConfig.Data.VelvelorFirmaRepository(New VelvelorFirmaRepository(NewDA()))
      ' Companies are inserted with an explicit RecordNr, and the tests find them again by that
      ' number.
      repo.Insert(New VelvelorFirma() With {.RecordNr = 7, .Firmenname = "Muster Bau GmbH", .Projek = "007"})

      Assert.Equal("Muster Bau GmbH", repo.GetList().Single(Function(f) f.RecordNr = 7).Firmenname)

      Dim firma = repo.GetById(7)
      firma.Firmenname = "Muster Bau AG"
      repo.Update(firma)
      Assert.Equal("Muster Bau AG", repo.GetById(7).Firmenname)
      Assert.Equal("007", repo.GetById(7).Projek)

      repo.Delete(7)
      Assert.DoesNotContain(repo.GetList(), Function(f) f.RecordNr = 7)
    End Sub

    <Fact>
    Public Sub Employees_InsertReadUpdateDelete()
      Dim repo = New WinConfig.Data.VelvelorMitarbeiterRepository(New VelvelorMitarbeiterRepository(NewDA()))
      ' Only M1 sets birthday, holiday total and the plan flag; M2 leaves them at their defaults.
      repo.Insert(New Mitarbeiter() With {.FirmenNr = 1, .Nummer = "M1", .Name1 = "Anna", .Name2 = "Berg", .Geburtstag = #3/4/1990#, .UrlaubGesamt = 30, .AktivInPlanBZP = True})
      repo.Insert(New Mitarbeiter() With {.FirmenNr = 1, .Nummer = "M2", .Name1 = "Ben"})

      Dim anna = repo.GetByNummer("M1")
      Assert.Equal("Berg", anna.Name2)
      Assert.Equal(New Date(1990, 3, 4), anna.Geburtstag.Value)
      Assert.Equal(30.0, anna.UrlaubGesamt)
      Assert.True(anna.AktivInPlanBZP)
      ' An unknown employee number gives Nothing.
      Assert.Null(repo.GetByNummer("M9"))

      anna.Ort = "Köln"
      repo.Update(anna)
      Assert.Equal("Köln", repo.GetById(anna.RecordNr).Ort)

      repo.Delete(anna.RecordNr)
      ' After M1 is deleted, exactly M2 is expected, so no other test may insert employees into
      ' Velvelor001.
      Assert.Equal({"M2"}, repo.GetList().Select(Function(m) m.Nummer).ToArray())
    End Sub

    <Fact>
    Public Sub GlobalViews_InsertReadUpdateDelete()
      Dim repo = New WinConfig.Data.VelvelorXVelvelorGlobalSichtRepository(New XVelvelorGlobalSichtRepository(NewDA()))
      ' FirmenNr 3 is only a column value in the row; the connection still comes from NewDA() with
      ' company 1.
      repo.Insert(New XVelvelorGlobalSicht() With {.FirmenNr = 3, .Firmenname = "Filiale Süd", .SAdres = 1, .Projek = 3, .AbgleichCloud = True})

      Dim sicht = repo.GetList().Single(Function(s) s.FirmenNr = 3)
      Assert.Equal("Filiale Süd", sicht.Firmenname)
      Assert.True(sicht.AbgleichCloud)

      sicht.Projek = 5
      repo.Update(sicht)
      Assert.Equal(5, repo.GetById(sicht.RecordNr).Projek)

      repo.Delete(sicht.RecordNr)
      Assert.Null(repo.GetById(sicht.RecordNr))
    End Sub

    ''' <summary>
    ''' Wage types live in the company database, companies in the global one.
    ''' </summary>
    <Fact>
    Public Sub WageTypesBelongToTheCompany_CompaniesAreGlobal()
      ' The two DataAccess objects differ only in FirmenNr, so 1 reaches Velvelor001 and 2 reaches
      ' Velvelor002.
      Dim lohnarten1 = New WinConfig.Data.VelvelorLohnartRepository(New LohnartRepository(NewDA(1)))
      Dim lohnarten2 = New WinConfig.Data.VelvelorLohnartRepository(New LohnartRepository(NewDA(2)))
      lohnarten1.Insert(New Lohnart() With {.Nummer = "200", .Bezeichnung = "Nur Firma 1"})
      Assert.Contains(lohnarten1.GetList(), Function(l) l.Nummer = "200")
      Assert.DoesNotContain(lohnarten2.GetList(), Function(l) l.Nummer = "200")

      Dim firmen1 = New WinConfig.Data.VelvelorFirmaRepository(New VelvelorFirmaRepository(NewDA(1)))
      Dim firmen2 = New WinConfig.Data.VelvelorFirmaRepository(New VelvelorFirmaRepository(NewDA(2)))
      ' Record 8, written through company 1, is listed through company 2 because the company table
      ' is in the one global database.
      firmen1.Insert(New VelvelorFirma() With {.RecordNr = 8, .Firmenname = "Global"})
      Assert.Contains(firmen2.GetList(), Function(f) f.RecordNr = 8)
    End Sub

    ''' <summary>
    ''' A filter set after a first read and update writes only the filtered columns; clearing it reads all again.
    ''' </summary>
    <Fact>
    Public Sub PropertiesFilter_LimitsTheUpdatedColumns()
      Dim repo = New WinConfig.Data.VelvelorLohnartRepository(New LohnartRepository(NewDA()))
      repo.Insert(New Lohnart() With {.Nummer = "300", .Bezeichnung = "Alt", .Faktor = 1})
      Dim lohnart = repo.GetList().Single(Function(l) l.Nummer = "300")
      ' An unfiltered Update comes first; the filter entries are added only after it.
      repo.Update(lohnart)

      ' The filter names RecordNr and Bezeichnung, leaving out Faktor, so the change of Faktor to
      ' 2 is expected not to reach the database.
      repo.PropertiesFilter.Add(NameOf(Lohnart.RecordNr))
      repo.PropertiesFilter.Add(NameOf(Lohnart.Bezeichnung))
      lohnart.Bezeichnung = "Neu"
      lohnart.Faktor = 2
      repo.Update(lohnart)
      ' Clearing the filter before GetById lets the read return every column again, so Faktor and
      ' Nummer can be checked.
      repo.PropertiesFilter.Clear()

      Dim stored = repo.GetById(lohnart.RecordNr)
      Assert.Equal("Neu", stored.Bezeichnung)
      ' Faktor is still 1 from the insert, since it was outside the filter.
      Assert.Equal(1.0, stored.Faktor)
      Assert.Equal("300", stored.Nummer)
    End Sub

    ''' <summary>
    ''' The adapters throw the repository's error text, e.g. when the company database does not exist.
    ''' </summary>
    <Fact>
    Public Sub DatabaseError_IsThrownWithTheRepositoryMessage()
      ' Company 99 has no database in the fixture; its three-digit name Velvelor099 is expected in
      ' the error text.
      Dim repo = New WinConfig.Data.VelvelorLohnartRepository(New LohnartRepository(NewDA(99)))
      ' Assert.Throws matches the exact type Exception, not a subclass of it.
      Dim ex = Assert.Throws(Of Exception)(Sub() repo.GetList())
      Assert.Contains("Velvelor099", ex.Message)
    End Sub

  End Class

End Namespace
