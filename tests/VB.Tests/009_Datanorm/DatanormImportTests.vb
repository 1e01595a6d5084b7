Imports System.Data
Imports System.IO
Imports System.Text
Imports Classes
Imports Common.VB.Classes
Imports Interfaces
Imports Xunit

''' <summary>
''' 009 DATANORM/DATPREIS import: the chain that the window's Loaded handler runs (MainWindowViewModel →
''' DatanormImporter → parser → processor → DbWriter), against the SQL Server stand-in, on the files in Data/
''' (code page 852, as the suppliers send them).
''' </summary>
Public Class DatanormImportTests
    Implements IClassFixture(Of DatanormImportTests.Databases)

    Public Class Databases
        Inherits [Shared].SqlServerStandIn
        Public Sub New()
            MyBase.New("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql")
        End Sub
    End Class

    Private Shared ReadOnly DataDir As String = Path.Combine([Shared].SqlServerStandIn.RepoRoot, "tests", "VB.Tests", "009_Datanorm", "Data")
    Private ReadOnly _DA As DataAccess

    Public Sub New(pSql As Databases)
        ' What Program.GetAppSettings sets from FirmenNr=1 DBType=sql SQLServer=… SQLUser=… LieferantNr=L100.
        _DA = New DataAccess With {.DBType = DataAccess.EnumDBType.SQL, .Server = pSql.DataSource, .User = Databases.User, .Password = Databases.Password, .FirmenNr = 1}
        AppSettings.DataAccess = _DA
        AppSettings.LieferantNr = "L100"
        AppSettings.LieferantName = "Testgrosshandel"
        AppSettings.DatanormKz = ""
    End Sub

    Private Sub Exec(pstrSql As String)
        _DA.DBNonQuery("SArtik", pstrSql, Nothing)
    End Sub

    Private Function Rows(pstrSql As String) As List(Of String)
        Return _DA.DBSelectDS("SArtik", pstrSql, Nothing).Tables(0).Rows.Cast(Of DataRow)().
            Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) If(TypeOf v Is Double, CDbl(v).ToString("0.00", Globalization.CultureInfo.InvariantCulture), DataAccess.CStr(v))))).ToList()
    End Function

    ''' <summary>Copies a data folder to a temporary Pfad and runs the import as the window does.</summary>
    Private Shared Function RunImport(pstrDataFolder As String, pstrModus As String) As String
        Dim strPfad As String = Path.Combine(Path.GetTempPath(), "datanorm-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strPfad)
        Dim lisDateien As New List(Of String)
        For Each strDatei In Directory.GetFiles(Path.Combine(DataDir, pstrDataFolder))
            File.Copy(strDatei, strPfad & Path.GetFileName(strDatei))
            lisDateien.Add(strPfad & Path.GetFileName(strDatei))
        Next
        Dim vm As New ViewModels.MainWindowViewModel(New DatanormImporter, lisDateien, strPfad, pstrModus)
        vm.ImportAusfuehrenAsync().Wait()
        Assert.False(vm.IsBusy)
        Return strPfad
    End Function

    <Fact>
    Public Sub Datpreis_UpdatesPricesOfArticlesAndSupplierData()
        Exec("DELETE FROM SArtik_Stammdaten")
        Exec("DELETE FROM SArtik_Lieferantendaten")
        Exec("DELETE FROM Firmen_Rabatt")
        Exec("INSERT INTO SArtik_Stammdaten (ArtikelNr, RecordNr, NettoEK, Lagerpreis, Verwaltung, Festpreis) VALUES " &
             "('4711', 1, 100, 100, '', 9), ('4712', 2, 100, 100, '', 0), ('4713', 3, 100, 100, '', 0), ('4714', 4, 40, 40, '1', 0), ('4715', 5, 50, 50, '', 0), ('4716', 6, 10, 10, '', 0)")
        Exec("INSERT INTO SArtik_Lieferantendaten (ArtikelNr, LieferantenNr, NettoEK, Rabatt) VALUES ('4711', 'L100', 1, 0), ('4711', 'L200', 1, 0), ('4713', 'L100', 1, 0)")
        Exec("INSERT INTO Firmen_Rabatt (LieferantNr, Nummer, Gruppe, Rabatt) VALUES ('L100', 1, 'RG1', 25), ('L200', 2, 'RG1', 40)")

        Dim strPfad As String = RunImport("Datpreis", "DATPREIS")

        ' 4711 gross 123.45 with 15.5 % from the record; 4712 net 98; 4713 gross 200 with the supplier's group RG1
        ' (25 %); 4716 gross 200 and net 150 in two records: 25 %. 4714 is excluded (Verwaltung 1), 4715 only "N".
        Assert.Equal({"4711|104.32|104.32|15.50|0.00|DATANORM4 (DATPREIS)|", "4712|98.00|98.00|0.00|0.00|DATANORM4 (DATPREIS)|",
                      "4713|150.00|150.00|25.00|0.00|DATANORM4 (DATPREIS)|", "4714|40.00|40.00||0.00||", "4715|50.00|50.00||0.00||",
                      "4716|150.00|150.00|25.00|0.00|DATANORM4 (DATPREIS)|"},
                     Rows("SELECT ArtikelNr, NettoEK, Lagerpreis, Rabatt, Festpreis, [GeändertWer], DatanormSatzArt FROM SArtik_Stammdaten ORDER BY ArtikelNr"))
        ' The supplier's rows follow the articles; the other supplier's row stays.
        Assert.Equal({"4711|L100|104.32|15.50", "4711|L200|1.00|0.00", "4713|L100|150.00|25.00"},
                     Rows("SELECT ArtikelNr, LieferantenNr, NettoEK, Rabatt FROM SArtik_Lieferantendaten ORDER BY ArtikelNr, LieferantenNr"))
        Dim strProtokoll As String = File.ReadAllText(strPfad & "DatpreisProtokoll.txt")
        Assert.Contains("4714: Artikel bei Preispflege nicht berücksichtigen", strProtokoll)
        Assert.Contains("9999: Preis nicht geändert, da nicht vorhanden", strProtokoll)
        ' The next import appends to the same log and leaves its lines whole.
        Dim lisZeilen As String() = File.ReadAllLines(strPfad & "DatpreisProtokoll.txt")
        Dim vm As New ViewModels.MainWindowViewModel(New DatanormImporter, New List(Of String) From {strPfad & "datpreis.001"}, strPfad, "DATPREIS")
        vm.ImportAusfuehrenAsync().Wait()
        Assert.Equal(lisZeilen, File.ReadAllLines(strPfad & "DatpreisProtokoll.txt").Take(lisZeilen.Length))
    End Sub

    <Fact>
    Public Sub Datanorm_ReplacesTheLongTextsWithThoseOfTheFile()
        Exec("DELETE FROM [SArtik_Einfügetexte]")
        Exec("INSERT INTO [SArtik_Einfügetexte] (TextNr, [Text]) VALUES ('ALT1', 'alter Text')")

        Dim strPfad As String = RunImport("Datanorm4", "DATANORM")

        ' Lines of one text in line-number order, each ending in CRLF; umlauts read from code page 852.
        Assert.Equal({"TXT0001|Kupferrohr für Heizung" & vbCrLf & "weich, in Ringen" & vbCrLf & "Länge 50 m" & vbCrLf & "|T|ADDNEW",
                      "TXT0002|Pressfitting 15 mm" & vbCrLf & "|T|ADDNEW"},
                     Rows("SELECT TextNr, [Text], DatanormSatzArt, ActionInDB FROM [SArtik_Einfügetexte] ORDER BY TextNr"))
        Assert.True(File.Exists(strPfad & "DatanormProtokoll.txt"))
    End Sub

    <Fact>
    Public Sub Datanorm5_ArticleAndPriceFiles_FillLongTextsArticlesAndSupplierData()
        Exec("DELETE FROM [SArtik_Einfügetexte]")
        Exec("DELETE FROM SArtik_Stammdaten")
        Exec("DELETE FROM SArtik_Lieferantendaten")
        Exec("DELETE FROM Firmen_Rabatt")
        Exec("INSERT INTO SArtik_Stammdaten (ArtikelNr, RecordNr, NettoEK, Lagerpreis, Verwaltung, Festpreis) VALUES " &
             "('5711', 1, 100, 100, '', 0), ('5712', 2, 100, 100, '', 0), ('5713', 3, 100, 100, '', 0)")
        Exec("INSERT INTO SArtik_Lieferantendaten (ArtikelNr, LieferantenNr, NettoEK, Rabatt) VALUES ('5711', 'L100', 1, 0)")
        Exec("INSERT INTO Firmen_Rabatt (LieferantNr, Nummer, Gruppe, Rabatt) VALUES ('L100', 1, 'RG1', 25)")

        ' Version 5: header "V;050;…", one text line per T record (number, kind, line, text).
        RunImport("Datanorm5", "DATANORM")
        Assert.Equal({"TX5711|Kupferrohr für Heizung" & vbCrLf & "Länge 25 m" & vbCrLf & "|T|ADDNEW", "TX5712|Pressfitting 18 mm" & vbCrLf & "|T|ADDNEW"},
                     Rows("SELECT TextNr, [Text], DatanormSatzArt, ActionInDB FROM [SArtik_Einfügetexte] ORDER BY TextNr"))

        ' One article per P record: 5711 gross 200 with 15.5 % from the record; 5712 net 98 on a line cut short after
        ' the price; 5713 gross 200 with its discount group in a column of its own (RG1: the supplier's 25 %).
        RunImport("Datpreis5", "DATPREIS")
        Assert.Equal({"5711|169.00|15.50||DATANORM4 (DATPREIS)", "5712|98.00|0.00||DATANORM4 (DATPREIS)", "5713|150.00|25.00|RG1|DATANORM4 (DATPREIS)"},
                     Rows("SELECT ArtikelNr, NettoEK, Rabatt, Rabattgruppe, [GeändertWer] FROM SArtik_Stammdaten ORDER BY ArtikelNr"))
        Assert.Equal({"5711|L100|169.00|15.50"}, Rows("SELECT ArtikelNr, LieferantenNr, NettoEK, Rabatt FROM SArtik_Lieferantendaten"))
    End Sub

    <Fact>
    Public Sub Parser_ReadsTheDatanorm4RecordLayouts()
        Dim strVorlauf As String = File.ReadAllLines(Path.Combine(DataDir, "Datanorm4", "Datanorm.001"), Encoding.GetEncoding(852))(0)
        Dim strDatei As String = Path.GetTempFileName()
        File.WriteAllText(strDatei, strVorlauf & vbCrLf)
        Assert.Equal("Datanorm4", DatanormVersionErmitteln.GetDatanormVersion(strDatei))
        File.WriteAllText(strDatei, "V;050;Lieferant" & vbCrLf)
        Assert.Equal("Datanorm5", DatanormVersionErmitteln.GetDatanormVersion(strDatei))

        Dim parser = New DatanormCsvZeilenParserFactory().CreateParser("Datanorm4")
        ' Three article blocks of nine columns; prices in hundredths; discount kinds 0 group, 1 percent (/100),
        ' 2 multiplier (/1000); a block without price kind is dropped; an empty article number ends the line.
        Dim lisZeilen = parser.CsvZeilenParsen(New List(Of String()) From {
            "P;A;100;1;12345;0;RG7;1;1550;2;1250;101;;500;;;;;;;102;2;990;;;;;;".Split(";"c),
            "P;A;;1;1;;;;;;;103;2;1;;;;;;;;;;;;;;;".Split(";"c),
            "T;N;TX9;;2;0;zwei;1;0;eins".Split(";"c)})
        Dim psatz = DirectCast(lisZeilen(0), DatanormZeilePSatz)
        Assert.Equal({"100", "102"}, psatz.Artikel.Select(Function(a) a.ArtikelNr).ToArray())
        Assert.Equal(PreisKz.Bruttopreis, psatz.Artikel(0).PreisKz)
        Assert.Equal(123.45, psatz.Artikel(0).Preis.Value, 6)
        Assert.Equal(9.9, psatz.Artikel(1).Preis.Value, 6)
        Assert.Equal({"Rabattgruppe:RG7:0", "Rabattsatz::15.5", "Multi::1.25"},
                     psatz.Artikel(0).Rabatte.Select(Function(r) $"{r.RabattKz}:{r.RabattGruppe}:{r.Rabatt.ToString(Globalization.CultureInfo.InvariantCulture)}").ToArray())
        Assert.Empty(DirectCast(lisZeilen(1), DatanormZeilePSatz).Artikel)

        Dim lisObjekte = DatanormZeilenProcessor.DatanormZeilenVerarbeiten(lisZeilen)
        Dim artikel = DirectCast(lisObjekte(0), DatanormObjektArtikel)
        Assert.Equal({"100", "UPDATE", "RG7", "0"}, {artikel.ArtikelNr, artikel.AktionInDb, artikel.RabattGruppe, CStr(artikel.RabattKZ)})
        Dim langtext = DirectCast(lisObjekte.Last(), DatanormObjektLangtext)
        Assert.Equal({"TX9", "ADDNEW", "eins" & vbCrLf & "zwei" & vbCrLf}, {langtext.LangTextNummer, langtext.AktionInDb, langtext.Langtext})
    End Sub

    <Fact>
    Public Sub MalformedPriceLine_StopsTheFileBeforeAnyWrite()
        Exec("DELETE FROM SArtik_Stammdaten")
        Exec("INSERT INTO SArtik_Stammdaten (ArtikelNr, RecordNr, NettoEK) VALUES ('4711', 1, 100)")
        Dim strDatei As String = Path.GetTempFileName()
        Dim strGut As String = "P;A;4711;2;5000" & New String(";"c, 24)

        ' A price kind that is no number, and a line shorter than its three article blocks.
        For Each strSchlecht In {"P;A;4712;X;5000" & New String(";"c, 24), "P;A;4712;2;5000;;"}
            File.WriteAllText(strDatei, "V 141226Test" & vbCrLf & strGut & vbCrLf & strSchlecht & vbCrLf, Encoding.GetEncoding(852))
            Assert.ThrowsAny(Of Exception)(Function() New DatanormImporter().ImportDatanormDatei(strDatei))
            Assert.Equal({"4711|100.00"}, Rows("SELECT ArtikelNr, NettoEK FROM SArtik_Stammdaten"))
        Next
    End Sub

End Class
