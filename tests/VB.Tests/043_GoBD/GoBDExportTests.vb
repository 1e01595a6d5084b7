' Checks the files of the GoBD export that frmMain writes, using rows seeded into the databases of
' the Databases fixture. The constructor builds a Ninject kernel with a singleton configuration
' and the SQL repositories, resolves frmMain from it and reseeds the customer, supplier, tax
' group, booking and company tables before every test. Export reads each repository's GetAll and
' hands the arrays to frmMain's non-public WriteObjectToFile through Write. It then lets
' CreateIndexFile describe the folder and copies the embedded DTD next to the files. One test
' reads the tab-separated files under the de-DE culture, and the other reads index.xml and
' validates it against that DTD.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Xml
Imports Common.VB.Classes
Imports Logic.Repository.Contracts
Imports Ninject
Imports Xunit

''' <summary>
''' 043 GoBD export behind its licence check: the kernel bound as Program.Main binds it for SQL Server, the
''' repositories against the SQL Server stand-in, and frmMain's writers (WriteObjectToFile, CreateIndexFile) in the
''' order of btnExport. The click handler itself can't run under Mono: its error branch calls the WPF message box,
''' whose signature Mono can't load.
''' </summary>
Public Class GoBDExportTests
    Implements IClassFixture(Of GoBDExportTests.Databases)

    ''' <summary>
    ''' Both tests share this fixture through IClassFixture, so the databases are made once per test
    ''' class, while the constructor below runs again for each test.
    ''' </summary>
    Public Class Databases
        Inherits [Shared].SqlServerStandIn
        Public Sub New()
            MyBase.New("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql")
        End Sub
    End Class

    ''' <summary>
    ''' The kernel holds the bindings for one test instance. Only the configuration and the database
    ''' are bound in singleton scope, so each Get of a repository returns a new instance.
    ''' </summary>
    Private ReadOnly _Kernel As StandardKernel
    Private ReadOnly _Form As UI.Forms.frmMain

    Public Sub New(pSql As Databases)
        _Kernel = New StandardKernel()
        ' Singleton scope makes every later resolution of IConfiguration return the object fetched
        ' on the next line, so the values set below are the ones seen by anything the kernel
        ' resolves afterwards.
        _Kernel.Bind(Of Logic.Configuration.IConfiguration).To(Of Logic.Configuration.Configuration).InSingletonScope()
        Dim cfg = _Kernel.Get(Of Logic.Configuration.IConfiguration)()
        ' What Main reads from calsavex.ini [Version] and the arguments BenutzerNr=1 FirmenNr=1.
        cfg.SQLServerName = pSql.DataSource
        cfg.SQLUserName = Databases.User
        cfg.SQLPassword = Databases.Password
        cfg.DBType = DataAccess.EnumDBType.SQL
        cfg.BenutzerNr = 1
        cfg.FirmenNr = 1
        _Kernel.Bind(Of Logic.Database.IDatabase).To(Of Logic.Database.SQLDatabase).InSingletonScope()
        _Kernel.Bind(Of ICreditNoteRepository).To(Of Logic.Repository.CreditNoteSQLRepository)()
        _Kernel.Bind(Of ICompanyRepository).To(Of Logic.Repository.CompanySQLRepository)()
        _Kernel.Bind(Of ICustomerRepository).To(Of Logic.Repository.CustomerSQLRepository)()
        _Kernel.Bind(Of IInvoiceRepository).To(Of Logic.Repository.InvoiceSQLRepository)()
        _Kernel.Bind(Of ISupplierRepository).To(Of Logic.Repository.SupplierSQLRepository)()
        _Kernel.Bind(Of ITaxGroupRepository).To(Of Logic.Repository.TaxGroupSQLRepository)()
        _Kernel.Bind(Of UI.Forms.frmMain).To(Of UI.Forms.frmMain)()
        ' frmMain is resolved only after all bindings and configuration values are in place, so
        ' its constructor dependencies come from them.
        _Form = _Kernel.Get(Of UI.Forms.frmMain)()

        Dim da As DataAccess = cfg.DataAccess
        ' the supplier's name stands on two lines in the database; its file keeps one record a line
        For Each strSql In {"DELETE FROM SKunde_Adressen", "DELETE FROM SLiefe_Adressen", "DELETE FROM Firmen_MWSt", "DELETE FROM Rechaus_Buchungen",
                            "INSERT INTO SKunde_Adressen (KundenNr, Name1, [Straße], PLZ1, Ort, UStID) VALUES ('K1', 'Müller', 'Hauptstr. 1', '80331', 'München', 'DE123'), ('K2', 'Schmidt', NULL, '10115', 'Berlin', NULL)",
                            "INSERT INTO SLiefe_Adressen (KundenNr, Name1, [Straße], PLZ1, Ort, UStID) VALUES ('L1', 'Baustoffe" & vbCrLf & "AG', 'Ring 5', '50667', 'Köln', 'DE999')",
                            "INSERT INTO Firmen_MWSt (Nummer, MWSt) VALUES (1, 19), (2, 7)",
                            "INSERT INTO Rechaus_Buchungen (Transaktionsnummer, Belegart, Belegnummer, Buchungsdatum, Konto, Betrag, Steuer) VALUES " &
                            "(1, 'Rechnung', 'R-1', '2025-03-15 10:30:00', '8400', 1190.5, 190.5), (2, 'Gutschrift', 'G-1', '2025-04-01', '8400', -119, -19), " &
                            "(3, 'Rechnung', 'R-2', '2025-12-31', '8300', 107, 7)"}
            ' Each table is emptied before its INSERT. Because the constructor runs for every test
            ' against the same fixture database, this keeps the rows from piling up: each test
            ' starts from 2 customers, 1 supplier, 2 tax groups and 3 bookings.
            da.DBNonQuery("SKunde", strSql, Nothing)
        Next
        ' The companies are reseeded the same way, so Export's lookup of RecordNr 1 finds one row,
        ' named Muster Bau GmbH.
        da.DBNonQuery("Velvelor", "DELETE FROM Velvelor_Firma", Nothing)
        ' a company without a name (NULL) must not stop the loading of the companies
        da.DBNonQuery("Velvelor", "INSERT INTO Velvelor_Firma (RecordNr, Firmenname) VALUES (1, 'Muster Bau GmbH'), (2, 'Andere GmbH'), (3, NULL)", Nothing)
    End Sub

    ''' <summary>
    ''' Calls frmMain's non-public generic WriteObjectToFile with T closed over the element type of
    ''' the array that GetAll returns. If the name or binding flags stop matching, GetMethod returns
    ''' Nothing and this line throws NullReferenceException. An exception inside the writer arrives
    ''' wrapped in TargetInvocationException.
    ''' </summary>
    Private Sub Write(Of T)(pList As T(), pstrFile As String)
        GetType(UI.Forms.frmMain).GetMethod("WriteObjectToFile", BindingFlags.Instance Or BindingFlags.NonPublic).
            MakeGenericMethod(GetType(T)).Invoke(_Form, New Object() {pList, pstrFile})
    End Sub

    ''' <summary>btnExport's steps: company folder, the five tables, index.xml and the DTD.</summary>
    Private Function Export() As String
        ' FirstOrDefault gives Nothing when there is no company 1, and the next line would then
        ' throw. With the seeded rows, Firmenname is "Muster Bau GmbH".
        Dim company = _Kernel.Get(Of ICompanyRepository).GetAll.Where(Function(c) c.RecordNr = 1).FirstOrDefault
        ' A new GUID folder per call keeps the two tests, which each call Export, out of each
        ' other's files. The company name becomes a path segment, for example temp\gobd-<32 hex
        ' digits>\Muster Bau GmbH\Übergabe Ergebnisse.
        Dim dest As String = Path.Combine(Path.GetTempPath(), "gobd-" & Guid.NewGuid().ToString("N"), company.Firmenname, "Übergabe Ergebnisse")
        Directory.CreateDirectory(dest)
        ' The numbered file names are the ones the second test expects in index.xml's URL
        ' elements, in this order.
        Write(_Kernel.Get(Of ICustomerRepository).GetAll, Path.Combine(dest, "01_GDPDU_Abfrage_Kundendaten.csv"))
        Write(_Kernel.Get(Of ISupplierRepository).GetAll, Path.Combine(dest, "02_GDPDU_Abfrage_Lieferantendaten.csv"))
        Write(_Kernel.Get(Of ITaxGroupRepository).GetAll, Path.Combine(dest, "03_GDPDU_Abfrage_Steuergruppendetails.csv"))
        Write(_Kernel.Get(Of IInvoiceRepository).GetAll, Path.Combine(dest, "04_GDPDU_Abfrage_Ausgangsrechnungen.csv"))
        Write(_Kernel.Get(Of ICreditNoteRepository).GetAll, Path.Combine(dest, "05_GDPDU_Abfrage_Ausgangsgutschriften.csv"))
        ' CreateIndexFile gets the target folder and the three strings that the second test reads
        ' back, in this order, as the children of DataSupplier.
        GetType(UI.Forms.frmMain).GetMethod("CreateIndexFile", BindingFlags.Instance Or BindingFlags.NonPublic).
            Invoke(_Form, New Object() {dest, "Muster Bau GmbH", "80331 München", "Prüfung 2025"})
        ' Copies the DTD from frmMain's assembly resources into the export folder, where the
        ' validating reader of the second test finds it next to index.xml.
        ' GetManifestResourceStream returns Nothing for an unknown name, so CopyTo would then
        ' fail.
        Using fs = File.Create(Path.Combine(dest, "gdpdu-01-09-2004.dtd"))
            GetType(UI.Forms.frmMain).Assembly.GetManifestResourceStream("gdpdu-01-09-2004.dtd").CopyTo(fs)
        End Using
        Return dest
    End Function

    <Fact>
    Public Sub Export_WritesTheTablesOfTheCompanyAsTabSeparatedFiles()
        ' The expected dates and amounts use German formats, so this thread's culture is set to
        ' de-DE and restored in Finally, even when an assertion throws.
        Dim oldCulture = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim dest As String = Export()

            ' The folder name comes from the Velvelor_Firma row, not from the string passed to
            ' CreateIndexFile. In the customer file below, the expected columns run
            ' alphabetically. K2's NULL Straße and NULL UStID leave empty fields, so its line ends
            ' with two tabs. The fourth line read is empty, so the file ends with a blank line
            ' after its last record.
            Assert.EndsWith(Path.Combine("Muster Bau GmbH", "Übergabe Ergebnisse"), dest)
            ' A running number first, the properties in declaration order, NULL as an empty field.
            Assert.Equal({"#" & vbTab & "KundenNr" & vbTab & "Name1" & vbTab & "Ort" & vbTab & "PLZ1" & vbTab & "Straße" & vbTab & "UStID",
                          "1" & vbTab & "K1" & vbTab & "Müller" & vbTab & "München" & vbTab & "80331" & vbTab & "Hauptstr. 1" & vbTab & "DE123",
                          "2" & vbTab & "K2" & vbTab & "Schmidt" & vbTab & "Berlin" & vbTab & "10115" & vbTab & vbTab, ""},
                         File.ReadAllLines(Path.Combine(dest, "01_GDPDU_Abfrage_Kundendaten.csv")).Take(4).ToArray())
            ' The supplier's Name1 is stored as "Baustoffe", CRLF, "AG", and its line must read
            ' "Baustoffe AG", with the line break turned into one space. Index 1 skips the header.
            Assert.Equal("1" & vbTab & "L1" & vbTab & "Baustoffe AG" & vbTab & "Köln" & vbTab & "50667" & vbTab & "Ring 5" & vbTab & "DE999",
                         File.ReadAllLines(Path.Combine(dest, "02_GDPDU_Abfrage_Lieferantendaten.csv"))(1))
            ' Each tax group row holds the running number, MWSt and Nummer. For example, Nummer 2
            ' with MWSt 7 becomes 2, tab, 7, tab, 2. Skip(1) drops the header.
            Assert.Equal({"1" & vbTab & "19" & vbTab & "1", "2" & vbTab & "7" & vbTab & "2"},
                         File.ReadAllLines(Path.Combine(dest, "03_GDPDU_Abfrage_Steuergruppendetails.csv")).Skip(1).Take(2).ToArray())
            ' Invoices and credit notes apart; dates as dd.MM.yyyy without the time, amounts with the decimal comma.
            Assert.Equal({"#" & vbTab & "Belegart" & vbTab & "Belegnummer" & vbTab & "Betrag" & vbTab & "Buchungsdatum" & vbTab & "Konto" & vbTab & "Steuer" & vbTab & "Transaktionsnummer",
                          "1" & vbTab & "Rechnung" & vbTab & "R-1" & vbTab & "1190,5" & vbTab & "15.03.2025" & vbTab & "8400" & vbTab & "190,5" & vbTab & "1",
                          "2" & vbTab & "Rechnung" & vbTab & "R-2" & vbTab & "107" & vbTab & "31.12.2025" & vbTab & "8300" & vbTab & "7" & vbTab & "3", ""},
                         File.ReadAllLines(Path.Combine(dest, "04_GDPDU_Abfrage_Ausgangsrechnungen.csv")))
            ' The Gutschrift booking, Transaktionsnummer 2, is the only row in the credit note
            ' file and gets running number 1. R-2, Transaktionsnummer 3, gets 2 in the invoice
            ' file, so the count restarts in each file. The date 2025-04-01 becomes 01.04.2025.
            Assert.Equal("1" & vbTab & "Gutschrift" & vbTab & "G-1" & vbTab & "-119" & vbTab & "01.04.2025" & vbTab & "8400" & vbTab & "-19" & vbTab & "2",
                         File.ReadAllLines(Path.Combine(dest, "05_GDPDU_Abfrage_Ausgangsgutschriften.csv"))(1))
        Finally
            Thread.CurrentThread.CurrentCulture = oldCulture
        End Try
    End Sub

    <Fact>
    Public Sub IndexXml_DescribesEachFileAndIsValidAgainstTheDtd()
        Dim dest As String = Export()
        ' PreserveWhitespace keeps text nodes made only of whitespace. Without it, a
        ' ColumnDelimiter holding just a tab could load with an empty Value and fail the check
        ' further down.
        Dim xDoc = XDocument.Load(Path.Combine(dest, "index.xml"), LoadOptions.PreserveWhitespace)

        ' The DataSupplier children must appear in the same order as the arguments given to
        ' CreateIndexFile in Export.
        Assert.Equal({"Muster Bau GmbH", "80331 München", "Prüfung 2025"}, xDoc.Root.Element("DataSupplier").Elements().Select(Function(e) e.Value).ToArray())
        ' Range/To counts the header too: 2 customers give 3, the one credit note 2.
        Assert.Equal({"01_GDPDU_Abfrage_Kundendaten.csv:3", "02_GDPDU_Abfrage_Lieferantendaten.csv:2", "03_GDPDU_Abfrage_Steuergruppendetails.csv:3",
                      "04_GDPDU_Abfrage_Ausgangsrechnungen.csv:3", "05_GDPDU_Abfrage_Ausgangsgutschriften.csv:2"},
                     xDoc.Descendants("Table").Select(Function(t) t.Element("URL").Value & ":" & t.Element("Range").Element("To").Value).ToArray())
        ' Every table must declare the tab as its column delimiter, matching the files checked in
        ' the first test.
        Assert.All(xDoc.Descendants("ColumnDelimiter"), Sub(e) Assert.Equal(vbTab, e.Value))

        ' DtdProcessing.Parse lets a DOCTYPE in index.xml be processed, ValidationType.DTD
        ' validates the elements against it, and the XmlUrlResolver loads the DTD file that Export
        ' copied beside index.xml.
        Dim settings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Parse, .ValidationType = ValidationType.DTD, .XmlResolver = New XmlUrlResolver()}
        Dim lisErrors As New List(Of String)
        ' With a handler attached, validation errors are collected instead of thrown, so the final
        ' assertion reports every message at once.
        AddHandler settings.ValidationEventHandler, Sub(s, e) lisErrors.Add(e.Message)
        Using reader = XmlReader.Create(Path.Combine(dest, "index.xml"), settings)
            ' The empty loop only drives the reader to the end of the document, because validation
            ' happens as the nodes are read.
            While reader.Read()
            End While
        End Using
        Assert.Empty(lisErrors)
    End Sub

End Class
