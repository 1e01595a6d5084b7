' Drives the InfoDB grid view model directly against one company database. AddField inserts a
' mandatory field definition for a Bereich through InfoDBKonfigRepository, and NewVM sets the
' connection properties and the record (Bereich, Nr). EingabeWerteEinlesen then loads one value
' per configured field, and EingabeWerteÜbernehmen writes them back only when BearbeitenErlaubt is
' set. A stored value is told apart by its non-zero RecordNr.
Imports Common.VB.Classes
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports VB.Tests.Shared
Imports Xunit

Namespace Part036

    Public Class InfoDBDatabase
        Inherits SqlServerStandIn

        Public Sub New()
            MyBase.New("Velvelor001=db/VelvelorFirma.sql")
        End Sub
    End Class

    ''' <summary>
    ''' The InfoDBGrid ActiveX control's view model as the control drives it for its host (the control itself hosts WPF,
    ''' which does not run here): connection and record set by properties, EingabeWerteEinlesen / EingabeWerteÜbernehmen.
    ''' </summary>
    Public Class InfoDBGridTests
        Implements IClassFixture(Of InfoDBDatabase)

        Private ReadOnly _Sql As InfoDBDatabase

        Public Sub New(sql As InfoDBDatabase)
            _Sql = sql
        End Sub

        Private Function NewVM(bereich As String, nr As String) As Global.InfoDB.ViewModels.InfoDBGridViewModel
            Return New Global.InfoDB.ViewModels.InfoDBGridViewModel With {.DBProvider = "SQL", .SQLServer = _Sql.DataSource,
                .SQLUser = SqlServerStandIn.User, .SQLPassword = SqlServerStandIn.Password, .FirmenNr = 1, .Bereich = bereich, .Nr = nr}
        End Function

        ''' <summary>
        ''' Each call inserts a new configuration row; because the fixture is shared, each test uses
        ''' its own Bereich so that the field lists don't mix.
        ''' </summary>
        Private Sub AddField(bereich As String, datenfeld As String, reihenfolge As Integer)
            Dim konfig As New InfoDBKonfig With {.Bereich = bereich, .Datenfeld = datenfeld, .Pflichtfeld = True, .ReihenfolgeNr = reihenfolge}
            Dim errMsg = ""
            Dim da As New DataAccess With {.DBType = DataAccess.EnumDBType.SQL, .Server = _Sql.DataSource, .User = SqlServerStandIn.User,
                                           .Password = SqlServerStandIn.Password, .FirmenNr = 1}
            ' Insert reports failure through errMsg, so an empty text means the field was stored.
            Call New InfoDBKonfigRepository(da).Insert(konfig, errMsg)
            Assert.Equal("", errMsg)
        End Sub

        <Fact>
        Public Sub EingabeWerte_ReadWithMandatoryFields_SavedAndReadBack()
            AddField("Projekte", "Bauherr", 1)
            AddField("Projekte", "Baubeginn", 2)
            Dim vm = NewVM("Projekte", "1001")
            vm.EingabeWerteEinlesen()
            ' Fields come back in ReihenfolgeNr order, and with nothing saved yet every RecordNr
            ' is 0.
            Assert.Equal({"Bauherr", "Baubeginn"}, vm.EingabeWerte.Select(Function(w) w.Konfig.Datenfeld))
            Assert.All(vm.EingabeWerte, Sub(w) Assert.Equal(0, w.RecordNr))

            vm.BearbeitenErlaubt = True
            vm.EingabeWerte(0).Wert = "Müller"
            vm.EingabeWerte(1).Wert = "01.03.2027"
            ' The first save inserts both values; the second, after a change, has to update the
            ' same rows, as the count of two distinct RecordNr values below shows.
            vm.EingabeWerteÜbernehmen()
            vm.EingabeWerte(0).Wert = "Müller & Sohn"
            vm.EingabeWerteÜbernehmen()

            ' A second view model reads from the database, not from vm's values in memory.
            Dim other = NewVM("Projekte", "1001")
            other.EingabeWerteEinlesen()
            Assert.Equal({"Müller & Sohn", "01.03.2027"}, other.EingabeWerte.Select(Function(w) w.Wert))
            Assert.Equal(2, other.EingabeWerte.Where(Function(w) w.RecordNr <> 0).Select(Function(w) w.RecordNr).Distinct().Count())
        End Sub

        <Fact>
        Public Sub EingabeWerte_NotSavedUnlessEditingAllowed_ErrorsThrown()
            AddField("Architekten", "Statiker", 3)
            Dim vm = NewVM("Architekten", "2002")
            vm.EingabeWerteEinlesen()
            vm.EingabeWerte.Single(Function(w) w.Konfig.Datenfeld = "Statiker").Wert = "Schmidt"
            ' BearbeitenErlaubt is left False, so nothing is written and the read that follows
            ' still finds RecordNr 0.
            vm.EingabeWerteÜbernehmen()
            vm.EingabeWerteEinlesen()
            Assert.All(vm.EingabeWerte, Sub(w) Assert.Equal(0, w.RecordNr))

            ' Company 9 has no database, so reading throws.
            vm.FirmenNr = 9
            Assert.ThrowsAny(Of Exception)(Sub() vm.EingabeWerteEinlesen())
        End Sub

    End Class

End Namespace
