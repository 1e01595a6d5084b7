/*
 * Runs the address synchronizer's command-line entry point from start to finish. Each test
 * instance gets its own company database, filled in the constructor with two addresses and one
 * contact person. It also gets a temporary directory that holds a file-based contact store, found
 * through an environment variable, and a state file for the last sync timestamp. Run passes
 * connection, folder, category, table prefix, company and state file to Main. Tests then inspect
 * the written item files and the state file. One test calls AdressContext.GetModifiedSince
 * directly to check the stamp it returns.
 */
using System;
using System.IO;
using System.Linq;
using Calvario.AddressSynchronizer.DataSource.MsSqlDb;
using CS.Tests.Shared;
using Microsoft.Data.SqlClient;
using Xunit;

namespace Net10.Tests.Part070
{
    /// <summary>
    /// The address synchronizer as its start (Codex.AddressSynchronizer.UI) joins it: Velvelor addresses and contact
    /// persons (114, SQL Server stand-in) through the Synchronizer (070) into an Outlook contact folder (041, Outlook
    /// stand-in store).
    /// </summary>
    public class AddressSynchronizerTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new class instance per test, so every test gets a freshly scripted
        /// database, which Dispose releases.
        /// </summary>
        private readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor001=db/VelvelorFirma.sql");
        /// <summary>
        /// The GUID makes each test's directory unique, so parallel or repeated runs do not share
        /// contacts.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "adrsync-" + Guid.NewGuid().ToString("N"));
        private string Contacts => Path.Combine(_dir, "store", "Postfach", "Kontakte");
        private string StateFile => Path.Combine(_dir, "adr.timestamp");

        public AddressSynchronizerTests()
        {
            Directory.CreateDirectory(Contacts);
            File.WriteAllText(Path.Combine(Contacts, ".defaultitemtype"), "2");
            // The variable is process-wide, so it points at whichever instance set it last before
            // Run.
            Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", Path.Combine(_dir, "store"));
            // The contact person links to customer 10002 through KundenNr. GeändertWann holds
            // day-only dd.MM.yyyy text. The first phone, '0511/123-45', is expected back as "+49
            // (511) 123 45".
            Sql("INSERT INTO SKunde_Adressen (KundenNr, RecordNr, Name1, Straße, PLZ1, Ort, Telefon1, GeändertWann) VALUES ('10001', 1, 'Muster, Hans', 'Hauptstr. 1', '30159', 'Hannover', '0511/123-45', '01.12.2026')",
                "INSERT INTO SKunde_Adressen (KundenNr, RecordNr, Name1, Ort, Telefon1, GeändertWann) VALUES ('10002', 2, 'Bau GmbH', 'Rostock', '0049 381 4455', '02.12.2026')",
                "INSERT INTO SKunde_Ansprechpartner (RecordNr, KundenNr, Name, Telefon, eMail) VALUES (7, '10002', 'Eva, Schmidt', '0381 4456', 'eva@bau.de')");
        }

        public void Dispose()
        {
            _sql.Dispose();
            Directory.Delete(_dir, true);
        }

        private void Sql(params string[] statements)
        {
            // Encryption is turned off on top of the fixture's connection string for both seeding
            // and the synchronizer.
            using var con = new SqlConnection(_sql.ConnectionString("Velvelor001") + ";Encrypt=false");
            con.Open();
            foreach (var statement in statements) new SqlCommand(statement, con).ExecuteNonQuery();
        }

        /// <summary>
        /// Returns Main's exit code. A prefix other than SKunde_ points the source at tables that
        /// do not exist.
        /// </summary>
        private int Run(string tablePrefix = "SKunde_") => Codex.AddressSynchronizer.UI.Program.Main(new[]
        {
            "--ConnectionString", _sql.ConnectionString("Velvelor001") + ";Encrypt=false", "--Folder", "Kontakte (Postfach/Kontakte)",
            "--Category", "Velvelor", "--TablePrefix", tablePrefix, "--OutlookPrefix", "Hannover", "--CompanyNumber", "1", "--StateFile", StateFile,
        });

        /// <summary>
        /// Sorted by path, so two listings and their texts can be compared index by index.
        /// </summary>
        private string[] ContactFiles() => Directory.GetFiles(Contacts, "*.item").OrderBy(f => f).ToArray();

        [Fact]
        public void RunTwice_CreatesTheContactsThenUpdatesOnlyTheChangedOne()
        {
            Assert.Equal(0, Run());
            var files = ContactFiles();
            var texts = files.Select(File.ReadAllText).ToArray();
            // Three items: one per address plus one for the contact person.
            Assert.Equal(3, files.Length);
            Assert.Contains(texts, t => t.Contains("LastName: Muster") && t.Contains("FirstName: Hans") && t.Contains("BusinessTelephoneNumber: +49 (511) 123 45"));
            Assert.Contains(texts, t => t.Contains("LastName: Schmidt") && t.Contains("User3: 7") && t.Contains("CompanyName:  Bau GmbH") && t.Contains("HomeAddressCity: Rostock"));
            Assert.All(texts, t => Assert.Contains("Categories: Velvelor", t));
            // The state file holds a timestamp that DateTime.Parse accepts and that falls on the
            // day of the run.
            Assert.Equal(DateTime.Today, DateTime.Parse(File.ReadAllText(StateFile)).Date);

            // Setting GeändertWann to today makes the first address count as modified for the
            // second run.
            Sql($"UPDATE SKunde_Adressen SET Telefon1 = '0511 999', GeändertWann = '{DateTime.Today:dd.MM.yyyy}' WHERE KundenNr = '10001'");
            Assert.Equal(0, Run());

            // The same file names after the second run show the contact was updated in place, not
            // recreated.
            Assert.Equal(files, ContactFiles());
            var changed = files.Select((f, i) => (text: File.ReadAllText(f), before: texts[i])).Where(x => x.text != x.before).ToList();
            Assert.Contains("BusinessTelephoneNumber: +49 (511) 999", Assert.Single(changed).text);
        }

        [Fact]
        public void ChangeLaterTheSameDay_IsReadWithTheReturnedStamp()
        {
            var cs = _sql.ConnectionString("Velvelor001") + ";Encrypt=false";
            // Reads everything from DateTime.MinValue only to obtain the returned stamp.
            var (_, stamp) = new AdressContext(cs, "SKunde_").GetModifiedSince(DateTime.MinValue, "Velvelor");
            Sql($"UPDATE SKunde_Adressen SET Telefon1 = '0511 999', GeändertWann = '{DateTime.Today:dd.MM.yyyy}' WHERE KundenNr = '10001'");

            // Although GeändertWann has only day precision, a change made after the stamp on the
            // same day is still returned.
            var (contacts, _) = new AdressContext(cs, "SKunde_").GetModifiedSince(stamp, "Velvelor");
            Assert.Contains(contacts, c => c.businessTelephoneNumber == "+49 (511) 999");
        }

        [Fact]
        public void FailedRead_KeepsTheLastTimestamp()
        {
            // A round-trip formatted timestamp that must survive a failing run byte for byte.
            File.WriteAllText(StateFile, "2026-12-01T00:00:00.0000000");

            // No such tables: the source gives no contacts, the target throws and the start keeps the old timestamp.
            Assert.ThrowsAny<Exception>(() => Run("Fehlt_"));

            // The run threw, so the state file keeps its old timestamp and no contact item is
            // created.
            Assert.Equal("2026-12-01T00:00:00.0000000", File.ReadAllText(StateFile));
            Assert.Empty(ContactFiles());
        }
    }
}
