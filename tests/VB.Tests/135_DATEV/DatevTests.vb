Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports Microsoft.VisualBasic.FileIO
Imports Xunit

Namespace DATEV

    ''' <summary>Velvelor001 with the customers, suppliers, open items and payment terms of Buchungsdaten.sql.</summary>
    Public Class DatevDb
        Inherits [Shared].SqlServerStandIn

        Public Sub New()
            MyBase.New("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "Dokumentenmanagement=db/Dokumentenmanagement.sql")
            ' Runs after the base constructor has created the three databases; the whole script
            ' goes to Velvelor001 as one command.
            Execute(File.ReadAllText(Path.Combine(RepoRoot, "tests/VB.Tests/135_DATEV/Buchungsdaten.sql")))
            ' the Codex customer number that the DMS (018's receipts) needs to start
            Dim strFehler = ""
            ' A separate data access object for the repository, built from the same server and
            ' login as the fixture.
            Dim da As New Common.VB.Classes.DataAccess With {.DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL, .Server = DataSource, .User = User, .Password = Password}
            Call New Common.VB.Data.Repositories.VelvelorTransmitRepository(da).Insert(New Common.VB.Data.Entities.VelvelorTransmit With {.Kunde = "12345"}, strFehler)
        End Sub

        Public Sub Execute(pstrSQL As String, ParamArray pParams As SqlParameter())
            Using con As New SqlConnection(ConnectionString("Velvelor001")), cmd As New SqlCommand(pstrSQL, con)
                ' Parameters let callers pass values such as dates as typed values instead of
                ' formatting them into the SQL text.
                cmd.Parameters.AddRange(pParams)
                con.Open()
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    ''' <summary>The DATEV exports as a user starts them: DATEVImportExport.exe Name=Value … (German culture, as on the customer's PC).</summary>
    Public Class DatevExportTests
        Implements IClassFixture(Of DatevDb)

        Private ReadOnly _db As DatevDb

        Public Sub New(db As DatevDb)
            _db = db
        End Sub

        ''' <summary>Runs the program with the given and the common arguments; returns what it wrote to standard error and output.</summary>
        Private Function Run(pstrDatei As String, ParamArray pArgs As String()) As String
            ' Test arguments come first, then the common ones; BeraterNr 1001, MandantenNr 42,
            ' WJ_Beginn and account length 4 reappear in each header line that the tests check.
            Dim lstArgs As New List(Of String)(pArgs) From {
                "Modus=export", "DateiFormat=DATEV_2018", "DateiPfad=" & pstrDatei, "BeraterNr=1001", "MandantenNr=42",
                "WJ_Beginn=20260101", "Sachkontenlaenge=4", "KundenNrNachSachkonto=1", "KundenNrSachkontoAuffuellen=0",
                "FirmenNr=1", "DBType=sql", "SQLServer=" & _db.DataSource, "SQLUser=" & DatevDb.User, "SQLPassword=" & DatevDb.Password}
            Dim exe = Path.Combine(Path.GetDirectoryName(GetType(DatevExportTests).Assembly.Location), "DATEVImportExport.exe")
            ' Each argument is wrapped in double quotes, so values with blanks or slashes, such as
            ' Debitoren/Kreditoren, reach the program as one argument.
            Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & String.Join(" ", lstArgs.Select(Function(a) """" & a & """"))) With {
                .UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True}
            ' A German locale, so amounts come out with decimal commas such as 1234,50 and the
            ' dd.MM.yyyy dates of the arguments parse.
            psi.EnvironmentVariables("LANG") = "de_DE.UTF-8"
            Using p = Process.Start(psi)
                ' Error text comes first in the returned string, then the output; both are read
                ' before WaitForExit.
                Dim strAusgabe = p.StandardError.ReadToEnd() & p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Return strAusgabe
            End Using
        End Function

        ''' <summary>Runs the program and returns the lines of the file it wrote (header, column names, rows).</summary>
        Private Function Export(ParamArray pArgs As String()) As String()
            ' A unique name per call; the file is deleted after reading, so repeated exports never
            ' see earlier ones.
            Dim strDatei = Path.Combine(Path.GetTempPath(), "datev-" & Guid.NewGuid().ToString("N") & ".csv")
            Dim strFehler = Run(strDatei, pArgs)
            ' The program's own text becomes the failure message, so a rejected argument shows in
            ' the test report.
            Assert.True(File.Exists(strDatei), "no file written: " & strFehler)
            Dim strText = File.ReadAllText(strDatei)
            File.Delete(strDatei)
            ' The lengths the tests assert count the header, the column line and one element per
            ' record, so the file ends without a trailing CRLF.
            Return strText.Split({vbCrLf}, StringSplitOptions.None)
        End Function

        <Fact>
        Public Sub Zahlungsbedingungen_Category46_SkontoAsAmount_TextCutTo40()
            Dim z = Export("Tabelle=Zahlungsbedingungen")

            ' The header starts with the EXTF tag, category 46 and the table name.
            Assert.StartsWith("""EXTF"";700;46;""Zahlungsbedingungen"";2;", z(0))
            Assert.Contains(";1001;42;20260101;4;", z(0))
            Assert.StartsWith("Nummer;Bezeichnung;Fälligkeitstyp;", z(1))
            Assert.Equal(4, z.Length)
            ' The percentage is written with a decimal comma, 2,00; this description is under 40
            ' characters and stays whole.
            Assert.StartsWith("10;""10 Tage 2 % Skonto, 30 Tage netto"";1;2,00;10;;;30;", z(2))
            ' The description is cut to its first 40 characters, which ends mid-word at "vi".
            Assert.StartsWith("11;""sofort netto ohne Abzug innerhalb von vi"";1;0,00;0;;;14;", z(3))
        End Sub

        <Fact>
        Public Sub Debitoren_AccountFromCustomerNr_TextsCleaned_UStIdSplit()
            ' With AdressenNurGeänderte=0 every customer is exported; the data holds two.
            Dim z = Export("Tabelle=Debitoren/Kreditoren", "AdressArt=Kunde", "AdressenNurGeänderte=0")

            Assert.StartsWith("""EXTF"";700;16;""Debitoren/Kreditoren"";5;", z(0))
            Assert.Equal(4, z.Length)
            ' A plain split on semicolons works because none of the fields checked holds a
            ' semicolon; the second customer's name has lost its own.
            Dim k1 = z(2).Split(";"c), k2 = z(3).Split(";"c)
            ' The account is the customer number 0010001 without its leading zeros.
            Assert.Equal("10001", k1(0))
            ' Fields 8 and 9 hold the VAT ID split into country code and number.
            Assert.Equal({"""DE""", """123456789"""}, k1.Skip(8).Take(2))
            Assert.Contains(";""DE02701500000000594937"";", z(2))
            Assert.Equal("10002", k2(0))
            ' the separator becomes a blank, double quotes become apostrophes
            Assert.Equal("""Schmidt  Sohn 'KG'""", k2(5))
            ' From field 15 on: street, an empty field, postcode, town and country code.
            Assert.Equal({"""Ring 5""", """""", """1010""", """Wien""", """AT"""}, k2.Skip(15).Take(5))
        End Sub

        <Fact>
        Public Sub Kreditoren_NurGeaenderte_OnlyAddressesChangedSinceTheLastExport()
            ' Only supplier 0070001 gets a change date three days back, inside the ten-day window
            ' given below.
            _db.Execute("UPDATE SLiefe_Adressen SET GeändertWann = @neu WHERE KundenNr = '0070001'", New SqlParameter("neu", Date.Today.AddDays(-3)))

            Dim z = Export("Tabelle=Debitoren/Kreditoren", "AdressArt=Lieferant", "GegenkontoStattLieferantenNr=0",
                           "AdressenNurGeänderte=1", "LetztesExportDatum=" & Date.Today.AddDays(-10).ToString("dd.MM.yyyy"))
            ' Header, column line and the one changed supplier.
            Assert.Equal(3, z.Length)
            Assert.StartsWith("70001;", z(2))

            ' Without the filter both suppliers come out again.
            Assert.Equal(4, Export("Tabelle=Debitoren/Kreditoren", "AdressArt=Lieferant", "GegenkontoStattLieferantenNr=0", "AdressenNurGeänderte=0").Length)
        End Sub

        ''' <summary>
        ''' Booking arguments shared by the tests for November; tests move the range to another
        ''' month by replacing the month part of both dates.
        ''' </summary>
        Private ReadOnly _Buchungsstapel As String() = {"Tabelle=Buchungsstapel", "DatumVon=01.11.2026", "DatumBis=30.11.2026",
            "StandardBankKonto=1200", "BezBuchungsstapel=November", "ZahlungExportieren=1", "GutschriftExportieren=1",
            "ZahlungKontoGegenkontoTauschen=0", "RechGutschriftKontoGegenkontoTauschen=0", "MitBelegen=0", "Festschreibung=1"}

        <Fact>
        Public Sub Buchungsstapel_Kunden_BookingsOfTheRange_AmountsDatesAndAccounts()
            ' Customer bookings, with the optional behaviours switched off.
            Dim z = Export(_Buchungsstapel.Concat({"AdressArt=Kunde", "BeiSchlussRechnungNurRestbetrag=0", "BuchungstypUebergabe=0",
                                                   "AusgabeBemerkung=0", "BeiZahlungTRKundenkontoStattErloese=0"}).ToArray())

            Assert.StartsWith("""EXTF"";700;21;""Buchungsstapel"";9;", z(0))
            ' After the common values the header carries the start and end of the range and the
            ' batch name from BezBuchungsstapel.
            Assert.Contains(";1001;42;20260101;4;20261101;20261130;""November"";", z(0))
            ' no WKZ argument: the currency defaults to EUR
            Assert.Contains(";""EUR"";", z(0))
            ' invoice, payment and credit note of November; the invoice of December 2025 is outside the range
            Assert.Equal(5, z.Length)
            ' The number of the invoice outside the range appears on no line.
            Assert.DoesNotContain(z, Function(l) l.Contains("2025099"))
            ' Amount, side H, empty fields, account 3736, the customer 10001, the document date as
            ' ddMMyyyy and the invoice number.
            Assert.StartsWith("1234,50;""H"";"""";;;"""";3736;10001;"""";03112026;""2026001"";", z(2))
            ' The payment goes to account 1200, the StandardBankKonto argument.
            Assert.StartsWith("1000,00;""H"";"""";;;"""";1200;10001;"""";20112026;""2026001"";", z(3))
            ' The credit note of customer 10002 is on the S side, with account 3731.
            Assert.StartsWith("107,00;""S"";"""";;;"""";3731;10002;"""";25112026;", z(4))
        End Sub

        <Fact>
        Public Sub Buchungsstapel_DateTheHeaderCannotRead_EarlierFileIsKept()
            Dim strDatei = Path.Combine(Path.GetTempPath(), "datev-" & Guid.NewGuid().ToString("N") & ".csv")
            ' A file left from an earlier run; the failing export must not overwrite it.
            File.WriteAllText(strDatei, "Oktober")
            Try
                ' the range written like WJ_Beginn: the bookings are read, the header's date cannot be
                Run(strDatei, _Buchungsstapel.Select(Function(a) a.Replace("01.11.2026", "20261101").Replace("30.11.2026", "20261130")).Concat({"AdressArt=Kunde",
                    "BeiSchlussRechnungNurRestbetrag=0", "BuchungstypUebergabe=0", "AusgabeBemerkung=0", "BeiZahlungTRKundenkontoStattErloese=0"}).ToArray())
                ' The file still holds only the earlier text, so the program wrote nothing after
                ' the header date failed.
                Assert.Equal("Oktober", File.ReadAllText(strDatei))
            Finally
                ' Deleted in Finally, since the assertion may fail first.
                File.Delete(strDatei)
            End Try
        End Sub

        <Fact>
        Public Sub Buchungsstapel_Lieferanten_InvoiceOnTheExpenseAccount_PaymentOnTheBank()
            ' Supplier bookings: the invoice is on the S side with expense account 3400, the
            ' payment on the H side with bank 1200, both for supplier 70001.
            Dim z = Export(_Buchungsstapel.Concat({"AdressArt=Lieferant", "GegenkontoStattLieferantenNr=0"}).ToArray())

            Assert.Equal(4, z.Length)
            Assert.StartsWith("2380,00;""S"";"""";;;"""";3400;70001;"""";10112026;""R-4711"";", z(2))
            Assert.StartsWith("2380,00;""H"";"""";;;"""";1200;70001;"""";24112026;""R-4711"";", z(3))
        End Sub

        <Fact>
        Public Sub Buchungsstapel_ProjectAndRepairBookings_TextAndCostCentresFromTheirMasks()
            ' These rows stay in the shared fixture; their October dates keep them out of the
            ' November ranges the other tests export.
            _db.Execute("INSERT INTO Projek_Vormaske (PrjNr, PrjSuchbegriff, PrjBezeichnung, BNr, Projektart, Sachbearbeiter) VALUES ('1001', 'Halle', 'Neubau Lagerhalle', 'B-17', 'Neubau', 'Maier');" &
                        "INSERT INTO Projek_Vormaske2 (PrjNr2, WartungPrjNr) VALUES ('1001', '');" &
                        "INSERT INTO Repara_Vormaske (RepNr, RepSuchbegriff, RepBezeichnung, BNr, Sachbearbeiter) VALUES ('501', 'Dach', 'Dachreparatur', 'B-23', 'Huber');" &
                        "INSERT INTO OP_BuchungenKunden (BuchungsNr, ProjektNr, KundenNr, KundenName, RechnungsNr, Betrag, MWST, Datum, Buchungsart, Bank, BuchungsNrBezug) VALUES (5, 'P1001', '0010001', 'Bau Müller GmbH', '2026101', 500, 19, '05.10.2026', 'Rechnung', '', 0);" &
                        "INSERT INTO OP_BuchungenKunden (BuchungsNr, ProjektNr, KundenNr, KundenName, RechnungsNr, Betrag, MWST, Datum, Buchungsart, Bank, BuchungsNrBezug) VALUES (6, 'R501', '0010002', 'Schmidt; Sohn KG', '2026102', 200, 19, '12.10.2026', 'Rechnung', '', 0);" &
                        "INSERT INTO OP_BuchungenLieferanten (BuchungsNr, ProjektNr, LieferantNr, LieferantName, RechnungsNr, Betrag, MWST, Datum, Buchungsart, Bank, BuchungsNrBezug, Datevkonto, Datevkonto2) VALUES (3, 'R501', '0070001', 'Holz Maier AG', 'R-4800', -300, 19, '15.10.2026', 'Rechnung', '', 0, 3400, '3400')")
            ' October: these bookings only
            Dim oktober = _Buchungsstapel.Select(Function(a) a.Replace(".11.2026", ".10.2026")).Concat({"Buchungstext=Projektbezeichnung", "Kostenstelle1=Baustelle", "Kostenstelle2=Sachbearbeiter"})

            ' P1001 takes its text and cost centres from project mask 1001 and R501 from repair
            ' mask 501, so the letter prefix picks the table; Kostenstelle1 carries the BNr and
            ' Kostenstelle2 the Sachbearbeiter.
            Dim k = Export(oktober.Concat({"AdressArt=Kunde", "BeiSchlussRechnungNurRestbetrag=0", "BuchungstypUebergabe=0", "AusgabeBemerkung=0", "BeiZahlungTRKundenkontoStattErloese=0"}).ToArray())
            Assert.Equal(4, k.Length)
            Assert.StartsWith("500,00;""H"";", k(2))
            Assert.Contains(";""Neubau Lagerhalle"";", k(2))
            Assert.Contains(";""B-17"";""Maier"";", k(2))
            Assert.StartsWith("200,00;""H"";", k(3))
            Assert.Contains(";""Dachreparatur"";", k(3))
            Assert.Contains(";""B-23"";""Huber"";", k(3))

            ' The supplier invoice of -300 comes out as 300,00 on the S side, the sign turned into
            ' the side.
            Dim l = Export(oktober.Concat({"AdressArt=Lieferant", "GegenkontoStattLieferantenNr=0"}).ToArray())
            Assert.Equal(3, l.Length)
            Assert.StartsWith("300,00;""S"";", l(2))
        End Sub

        <Fact>
        Public Sub Buchungsstapel_BookingWithoutProject_CarriesNoTextOrCostCentresOfThePreviousProject()
            ' September data, kept apart from the months the other tests export.
            _db.Execute("INSERT INTO Projek_Vormaske (PrjNr, PrjSuchbegriff, PrjBezeichnung, BNr, Projektart, Sachbearbeiter) VALUES ('2001', 'Bäckerei', 'Dachsanierung Bäckerei', 'B-5', 'Sanierung', 'Jürgens');" &
                        "INSERT INTO Projek_Vormaske2 (PrjNr2, WartungPrjNr) VALUES ('2001', '');" &
                        "INSERT INTO OP_BuchungenKunden (BuchungsNr, ProjektNr, KundenNr, KundenName, RechnungsNr, Betrag, MWST, Datum, Buchungsart, Bank, BuchungsNrBezug) VALUES (7, 'P2001', '0010001', 'Bau Müller GmbH', '2026201', 800, 19, '07.09.2026', 'Rechnung', '', 0);" &
                        "INSERT INTO OP_BuchungenKunden (BuchungsNr, ProjektNr, KundenNr, KundenName, RechnungsNr, Betrag, MWST, Datum, Buchungsart, Bank, BuchungsNrBezug) VALUES (8, 'R2002', '0010001', 'Bau Müller GmbH', '2026202', 300, 19, '14.09.2026', 'Rechnung', '', 0)")
            ' September: P2001 first, then R2002, a repair that has no row in Repara_Vormaske
            Dim k = Export(_Buchungsstapel.Select(Function(a) a.Replace(".11.2026", ".09.2026")).Concat({"Buchungstext=Projektbezeichnung", "Kostenstelle1=Baustelle", "Kostenstelle2=Sachbearbeiter",
                           "AdressArt=Kunde", "BeiSchlussRechnungNurRestbetrag=0", "BuchungstypUebergabe=0", "AusgabeBemerkung=0", "BeiZahlungTRKundenkontoStattErloese=0"}).ToArray())
            ' k(3) is the repair booking: its amount is found, but the fields the P2001 line set
            ' just before must be empty again.
            Assert.Equal(4, k.Length)
            Assert.Contains(";""Dachsanierung Bäckerei"";", k(2))
            Assert.Contains(";""B-5"";""Jürgens"";", k(2))
            Assert.StartsWith("300,00;""H"";", k(3))
            Assert.DoesNotContain("Dachsanierung", k(3))
            Assert.DoesNotContain("B-5", k(3))
            Assert.DoesNotContain("Jürgens", k(3))
        End Sub

        <Fact>
        Public Sub Buchungsstapel_MitBelegen_DocumentOfALongerInvoiceNumberIsNotLinked()
            ' the folder of the export holds only the document of invoice 20260010, none of 2026001
            Dim strOrdner = Path.Combine(Path.GetTempPath(), "datev-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(strOrdner)
            ' The document's name starts with 2026001, the booked invoice number, and adds one
            ' digit, so only an exact number match leaves it unlinked.
            File.WriteAllText(Path.Combine(strOrdner, "RNr20260010.pdf"), "")
            ' The export file sits in the same folder as the document.
            Dim strDatei = Path.Combine(strOrdner, "bs.csv")
            Try
                Run(strDatei, _Buchungsstapel.Select(Function(a) a.Replace("MitBelegen=0", "MitBelegen=1")).Concat({"AdressArt=Kunde", "BeiSchlussRechnungNurRestbetrag=0",
                    "BuchungstypUebergabe=0", "AusgabeBemerkung=0", "BeiZahlungTRKundenkontoStattErloese=0"}).ToArray())
                ' Read without Export, since the folder with the document had to be set up first.
                Dim z = File.ReadAllText(strDatei).Split({vbCrLf}, StringSplitOptions.None)
                Assert.StartsWith("1234,50;""H"";", z(2))
                ' The invoice line names no document file.
                Assert.DoesNotContain("RNr20260010", z(2))
            Finally
                ' Removes the document and the export together.
                Directory.Delete(strOrdner, True)
            End Try
        End Sub

        <Fact>
        Public Sub Buchungsstapel_Lieferanten_PaymentWithoutReference_SkontoFromTheInvoiceOfItsNumber()
            ' the payment names no booking (BuchungsNrBezug 0): its invoice is found by supplier and invoice number
            _db.Execute("INSERT INTO OP_BuchungenLieferanten (BuchungsNr, LieferantNr, LieferantName, RechnungsNr, Betrag, MWST, Datum, Buchungsart, Bank, BuchungsNrBezug, Datevkonto, Datevkonto2, DatevSkontoKonto2) VALUES (10, '0070001', 'Holz Maier AG', 'R-5000', -1000, 19, '03.08.2026', 'Rechnung', '', 0, 3400, '3400', '3736');" &
                        "INSERT INTO OP_BuchungenLieferanten (BuchungsNr, LieferantNr, LieferantName, RechnungsNr, Betrag, Skonto, MWST, Datum, Buchungsart, Bank, BuchungsNrBezug, Datevkonto, Datevkonto2) VALUES (11, '0070001', 'Holz Maier AG', 'R-5000', 1000, 2, 19, '13.08.2026', 'Zahlung', 'SSK', 0, 3400, '3400')")

            ' August: the invoice of -1000 and its payment of 1000 with Skonto 2 and no
            ' BuchungsNrBezug.
            Dim l = Export(_Buchungsstapel.Select(Function(a) a.Replace(".11.2026", ".08.2026")).Concat({"AdressArt=Lieferant", "GegenkontoStattLieferantenNr=0"}).ToArray())
            ' Header, column line, invoice, payment and discount.
            Assert.Equal(5, l.Length)
            ' 1000 less 2 % gives 980,00 to bank 1200.
            Assert.StartsWith("980,00;""H"";"""";;;"""";1200;70001;", l(3))
            ' The 20,00 discount is booked to 3736, the DatevSkontoKonto2 of invoice R-5000, found
            ' by supplier and invoice number.
            Assert.StartsWith("20,00;""H"";"""";;;"""";3736;70001;", l(4))
        End Sub

        <Fact>
        Public Sub MissingArgument_MessageOnStandardErrorAsWorded_NoFile()
            Dim strDatei = Path.Combine(Path.GetTempPath(), "datev-" & Guid.NewGuid().ToString("N") & ".csv")
            ' Only Tabelle and the common arguments, so AdressArt is missing.
            Dim strAusgabe = Run(strDatei, "Tabelle=Buchungsstapel")

            ' The trimmed error and output text is this one message and nothing else.
            Assert.Equal("[Hand] DATEVImportExport - Parameter-Prüfung: Parameter 'AdressArt' fehlt.", strAusgabe.Trim())
            ' No file is created when the argument check fails.
            Assert.False(File.Exists(strDatei))
        End Sub

    End Class

    ''' <summary>Reading a DATEV file back (the import's first step), through the table's ITabelle.</summary>
    Public Class DatevDateiTests

        ''' <summary>
        ''' Builds a payment terms table with the same BeraterNr, MandantenNr, year start and
        ''' account length as the export tests, writes the text to a temp file in the system default
        ''' encoding and reads it through the interface method.
        ''' </summary>
        Private Shared Function Lesen(pstrText As String) As Global.Classes.DATEVTabelleZahlungsbedingungen
            Dim tab As New Global.Classes.DATEVTabelleZahlungsbedingungen(Nothing, Global.Classes.EnumDATEVVersion.DATEV_2018, "1001", "42", "20260101", 4)
            Dim strDatei = Path.GetTempFileName()
            File.WriteAllText(strDatei, pstrText, Encoding.Default)
            Try
                ' ITabelle is named alike in 135 and 018, hence by reflection
                Dim iface = GetType(Global.Classes.DATEVHeader).Assembly.GetType("Interfaces.ITabelle")
                ' Invoking through the interface type calls the table's AusDateiLesen even if the
                ' class implements it explicitly.
                iface.GetMethod("AusDateiLesen").Invoke(tab, {strDatei})
            Catch ex As TargetInvocationException
                ' Rethrows the method's own exception, so tests can assert its type, such as
                ' MalformedLineException.
                Throw ex.InnerException
            Finally
                File.Delete(strDatei)
            End Try
            Return tab
        End Function

        Private Shared ReadOnly Kopf As String = """EXTF"";700;46;""Zahlungsbedingungen"";2;;;"""";"""";"""";1001;42;20260101;4" & vbCrLf &
            String.Join(";", New Global.Classes.DATEVTabelleZahlungsbedingungen(Nothing, Global.Classes.EnumDATEVVersion.DATEV_2018, "", "", "", 0).FeldBeschreibungen.Select(Function(f) f.Feldname)) & vbCrLf

        <Fact>
        Public Sub AusDateiLesen_SkipsTheDatevHeader_RowsByFieldName()
            ' A quoted description may hold semicolons; short rows leave the later fields empty.
            Dim tab = Lesen(Kopf & "10;""2 % Skonto; 30 Tage"";1;2,00;10" & vbCrLf & "11;""netto"";1;0,00;0;;;14")

            ' The header and column lines aren't rows; only the two data lines count.
            Assert.Equal(2, tab.Tabelle.Count)
            Assert.Equal("10", tab.Tabelle(0)("Nummer"))
            Assert.Equal("2 % Skonto; 30 Tage", tab.Tabelle(0)("Bezeichnung"))
            ' Values stay text as written, decimal comma included.
            Assert.Equal("2,00", tab.Tabelle(0)("Skonto 1%"))
            Assert.Equal("14", tab.Tabelle(1)("Fällig Tage"))
        End Sub

        <Fact>
        Public Sub AusDateiLesen_MalformedLines_FailWithTheirLineNumber()
            Dim zuLang = Assert.Throws(Of MalformedLineException)(Function() Lesen(Kopf & "10;""a"";1" & vbCrLf & String.Join(";", Enumerable.Range(1, 32))))
            Assert.Equal(4, zuLang.LineNumber)

            ' An unclosed quote makes the line malformed.
            Assert.Throws(Of MalformedLineException)(Function() Lesen(Kopf & "10;""offen;1" & vbCrLf & "11;""b"";1"))
            ' Without the header line the data is rejected as InvalidDataException.
            Assert.Throws(Of InvalidDataException)(Function() Lesen("10;""a"";1"))
        End Sub

    End Class

End Namespace
