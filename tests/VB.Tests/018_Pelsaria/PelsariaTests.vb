Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32
Imports Xunit

Namespace Pelsaria

    ''' <summary>
    ''' The Pelsaria jobs as the window (098) runs them: AlvaRiaModel.ExecuteImportExport with the window's
    ''' AlvaRiaArguments, against Velvelor001 with Buchungsdaten.sql and the DMS (Dokumentenmanagement.API.Impl).
    ''' </summary>
    Public Class PelsariaTests
        Implements IClassFixture(Of DATEV.DatevDb)

        Private ReadOnly _db As DATEV.DatevDb
        Private ReadOnly _Ordner As String = Path.Combine(Path.GetTempPath(), "pelsaria-" & Guid.NewGuid().ToString("N"))

        Public Sub New(db As DATEV.DatevDb)
            _db = db
            ' the program reads and writes dates the German way, as on the customer's PC
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Directory.CreateDirectory(_Ordner)
            ' the DMS finds the Velvelor folder (calsavex.ini, documents) through the registry
            RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey("Software\Codex\Pfade").SetValue("VelveLor", _Ordner)
        End Sub

        Private Function Args(pstrModus As String, pstrTabelle As String, pstrAdressArt As String, Optional pstrDatei As String = "export.csv") As AlvaRiaArguments
            ' Kostenstelle1/2 as the window passes them when the command line names them (empty: no cost centre)
            Return New AlvaRiaArguments(Path.Combine(_Ordner, pstrDatei), pstrModus, pstrTabelle, 1, _Ordner, "sql", _db.DataSource, DATEV.DatevDb.User, DATEV.DatevDb.Password,
                                        pstrAdressArt, False, #11/1/2026#, #11/30/2026#, "1200", True, True, False, False, False, Date.Today, False, False, False, False, 1, "Tester") With {
                                        .Kostenstelle1 = "", .Kostenstelle2 = ""}
        End Function

        Private Function Export(pstrTabelle As String, pstrAdressArt As String) As String()
            Dim a = Args("EXPORT", pstrTabelle, pstrAdressArt)
            Dim result = AlvaRiaModel.ExecuteImportExport(a)
            If result.Error IsNot Nothing Then Assert.Fail(result.Error.ToString())
            Return File.ReadAllText(a.DateiPfad).Split({vbCrLf}, StringSplitOptions.None)
        End Function

        Private Function Import(pstrZeilen As String) As AlvaRiaResult
            File.WriteAllText(Path.Combine(_Ordner, "import.csv"), pstrZeilen)
            Return AlvaRiaModel.ExecuteImportExport(Args("IMPORT", "Buchungsstapel", "Lieferant", "import.csv"))
        End Function

        Private Function Lieferantenbuchungen(pstrRechnungsNr As String) As List(Of String)
            Dim lst As New List(Of String)
            Using con As New SqlConnection(_db.ConnectionString("Velvelor001")), cmd As New SqlCommand("SELECT Buchungsart, Betrag, LieferantNr, LieferantName, [Fälligkeit], SkontoZeit, Skonto FROM OP_BuchungenLieferanten WHERE RechnungsNr = @r ORDER BY BuchungsNr", con)
                cmd.Parameters.AddWithValue("r", pstrRechnungsNr)
                con.Open()
                Using r = cmd.ExecuteReader()
                    While r.Read() : lst.Add(String.Join("|", r(0), CDbl(r(1)), r(2), r(3), r(4), r(5), CDbl(r(6)))) : End While
                End Using
            End Using
            Return lst
        End Function

        <Fact>
        Public Sub Buchungsstapel_Kunden_BookingsOfTheRange_WithTax_CreditNoteSwapsTheAccounts()
            Dim z = Export("Buchungsstapel", "Kunde")

            Assert.Equal(3, z.Length)
            Assert.DoesNotContain(z, Function(l) l.Contains("2025099"))
            Assert.StartsWith("L;03.11.2026;2026001;0010001;3736;;1234,50;19,00;197,11;", z(0))
            Assert.StartsWith("L;20.11.2026;2026001;0010001;1200;;1000,00;19,00;159,66;", z(1))
            Assert.StartsWith("L;25.11.2026;G2026002;3731;0010002;;107,00;7,00;7,00;", z(2))
        End Sub

        <Fact>
        Public Sub Buchungsstapel_Lieferanten_InvoiceAndPayment()
            Dim z = Export("Buchungsstapel", "Lieferant")

            Assert.Equal({"L;10.11.2026;R-4711;70001;3400;;2380,00;19,00;380,00;;;000000;;;;;;",
                          "L;24.11.2026;R-4711;1200;70001;;2380,00;19,00;380,00;;;000000;;;;;;"}, z)
        End Sub

        <Fact>
        Public Sub Zahlungsbedingungen_OneRowPerTerm()
            Dim z = Export("Zahlungsbedingungen", "")

            Assert.Equal(2, z.Length)
            Assert.StartsWith("10;10 Tage 2 % Skonto, 30 Tage netto;1;2,00;10;;;30;", z(0))
            Assert.StartsWith("11;sofort netto ohne Abzug innerhalb von vi;1;0,00;0;;;14;", z(1))
        End Sub

        <Fact>
        Public Sub Import_Lieferanten_ReadThenWrite_InvoiceNegative_PaymentByTheHabenAccount()
            Dim strDatei = "L;12.11.2026;R-5000;70001;3400;;595,00;19,00;95,00;;;301425;;;;;;" & vbCrLf &
                           "L;26.11.2026;R-5000;1200;70001;;595,00;19,00;95,00;;;000000;;;;;;"

            ' first click: the file is read for the user's choice, nothing is written
            Dim gelesen = Import(strDatei)
            Assert.Null(gelesen.Error)
            Assert.Equal(2, AlvaRiaModel.BuchungenImport.Count)
            Assert.Empty(Lieferantenbuchungen("R-5000"))

            ' second click: the chosen rows are written
            Try
                Assert.Null(AlvaRiaModel.ExecuteImportExport(Args("IMPORT", "Buchungsstapel", "Lieferant", "import.csv")).Error)
                Assert.Empty(AlvaRiaModel.BuchungenImport)
                ' the invoice keeps its terms from the file: due in 30 days, 2,5 % Skonto within 14 days
                Assert.Equal({"Rechnung|-595|0070001|Holz Maier AG|30|14|2,5", "Zahlung|595|0070001|Holz Maier AG|0|0|0"}, Lieferantenbuchungen("R-5000"))
            Finally
                ' the imported bookings have no DATEV accounts: the export tests on the same database must not see them
                Using con As New SqlConnection(_db.ConnectionString("Velvelor001")), cmd As New SqlCommand("DELETE FROM OP_BuchungenLieferanten WHERE RechnungsNr = @r", con)
                    cmd.Parameters.AddWithValue("r", "R-5000")
                    con.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Try
        End Sub

        <Fact>
        Public Sub Import_MalformedLines_AreRefused_AndNothingIsWritten()
            ' one field too many
            Dim zuLang = Import("L;12.11.2026;R-6000;70001;3400;;5,00;19,00;0,80;;;000000;;;;;;;x")
            Assert.Equal(AlvaRiaResult.enumTypeOfError.Warning, zuLang.TypeOfError)
            Assert.IsAssignableFrom(Of ArgumentException)(zuLang.Error)
            Assert.Empty(AlvaRiaModel.BuchungenImport)

            ' a date not in the format of the file (dd.MM.yyyy) stops the write before any booking
            Assert.Null(Import("L;2026-11-12;R-6001;70001;3400;;5,00;19,00;0,80;;;000000;;;;;;" & vbCrLf &
                               "L;13.11.2026;R-6002;70001;3400;;5,00;19,00;0,80;;;000000;;;;;;").Error)
            Dim falschesDatum = AlvaRiaModel.ExecuteImportExport(Args("IMPORT", "Buchungsstapel", "Lieferant", "import.csv"))
            Assert.IsType(Of FormatException)(falschesDatum.Error)
            Assert.Empty(Lieferantenbuchungen("R-6002"))
        End Sub

    End Class

End Namespace
