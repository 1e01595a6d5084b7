/*
 * Tests UserDbSettings against databases that a class fixture creates from SQL scripts: one global
 * database and two company databases. Each test builds fresh settings objects through Settings,
 * varying the settings database, scope, company number and user id. It writes values with
 * WriteSetting and checks what TryReadSetting returns, on the same instance or on another one. The
 * fixture is shared by every test in the class, so written rows stay between tests. Each test
 * therefore keeps to its own setting names.
 */
using System;
using Calvario.Configuration;
using Calvario.Configuration.Contract;
using CS.Tests.Shared;
using Xunit;

namespace Net10.Tests.Part061
{
    /// <summary>The global database and two company databases with their tables from db/.</summary>
    public class VelvelorDatabases : SqlServerStandIn
    {
        /// <summary>
        /// Each argument pairs a database name with the script that creates it. Both company
        /// databases come from the same script, so they start with identical tables.
        /// </summary>
        public VelvelorDatabases() : base("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "Velvelor002=db/VelvelorFirma.sql") { }
    }

    /// <summary>
    /// UserDbSettings over the "&lt;X…&gt;_Einstellungen" tables of the SQL Server stand-in, built the way
    /// the programs build it (connection settings with the company in DbNo, user id, table, scope).
    /// </summary>
    public class UserDbSettingsTests : IClassFixture<VelvelorDatabases>
    {
        /// <summary>
        /// xUnit creates this fixture once for the class and passes the same instance to every
        /// test.
        /// </summary>
        private readonly VelvelorDatabases _sql;

        public UserDbSettingsTests(VelvelorDatabases sql) => _sql = sql;

        /// <summary>
        /// The company number travels in DbNo of the connection settings, while user id, settings
        /// database and scope go to the constructor. The defaults (company 1, user 5) let a test
        /// name only the value it compares.
        /// </summary>
        private UserDbSettings Settings(SettingsDb db, UserScope scope, int firmenNr = 1, int userId = 5) =>
            new UserDbSettings(new DbConnectionSettings
            {
                DbProvider = DbProvider.SqlServer,
                Server = _sql.DataSource,
                UserId = SqlServerStandIn.User,
                Password = SqlServerStandIn.Password,
                DbNo = firmenNr,
            }, userId, db, scope);

        [Fact]
        public void GlobalSetting_WrittenByOneProgram_IsReadByAnother()
        {
            // The sync console writes the next start, the launcher reads it (both: Velvelor global settings).
            var next = new DateTime(2026, 12, 14, 10, 1, 0);
            // Writer and reader use different SettingsDb and scope values, and the reader has
            // company 0 and user 0. The value still round-trips, so both configurations reach the
            // same global setting.
            Settings(SettingsDb.SettingsVelvelor, UserScope.Global)
                .WriteSetting("AbgleichVelvelor", "NaechsterAbgleich", next, UserScope.Global);

            ISettings launcher = Settings(SettingsDb.Velvelor, UserScope.BusinessLogic, firmenNr: 0, userId: 0);
            // The two-part overload takes a category and a name and returns the parsed DateTime
            // through its out parameter.
            Assert.True(launcher.TryReadSetting<DateTime>("AbgleichVelvelor", "NaechsterAbgleich", out var read));
            Assert.Equal(next, read);
        }

        [Fact]
        public void CompanySetting_IsKeptPerCompanyAndUser()
        {
            // Three instances that differ only in company or user, so each assertion isolates one
            // key part.
            ISettings firma1 = Settings(SettingsDb.WinArchivScan, UserScope.Mandant, firmenNr: 1);
            ISettings firma2 = Settings(SettingsDb.WinArchivScan, UserScope.Mandant, firmenNr: 2);
            ISettings otherUser = Settings(SettingsDb.WinArchivScan, UserScope.Mandant, firmenNr: 1, userId: 6);

            // Written with scope UserInFirma. The false reads for company 2 and for user 6 show
            // the stored row depends on both company and user.
            firma1.WriteSetting("ERechExport_ExportPfad_Ausgangsrech", @"C:\Export", UserScope.UserInFirma);

            Assert.True(firma1.TryReadSetting("ERechExport_ExportPfad_Ausgangsrech", out string path));
            Assert.Equal(@"C:\Export", path);
            Assert.False(firma2.TryReadSetting("ERechExport_ExportPfad_Ausgangsrech", out string _));
            Assert.False(otherUser.TryReadSetting("ERechExport_ExportPfad_Ausgangsrech", out string _));
        }

        [Fact]
        public void MissingSetting_GivesFalseAndDefault_OrKeepsAPresetValue()
        {
            // The Default database with Default scope, on which a setting is also written below
            // with Global scope.
            ISettings settings = Settings(SettingsDb.Default, UserScope.Default);
            // On a miss the out value is the type's default: null for string, 0 for int.
            Assert.False(settings.TryReadSetting("Fehlt", out string text));
            Assert.Null(text);
            Assert.False(settings.TryReadSetting("Fehlt", "Zahl", out int number));
            Assert.Equal(0, number);

            var url = "https://preset";
            // The ref overload leaves the caller's preset untouched when nothing is stored and
            // overwrites it only when a value is found.
            Assert.False(settings.TryReadSetting("AdminWebServiceBaseUrl", ref url));
            Assert.Equal("https://preset", url);
            settings.WriteSetting("AdminWebServiceBaseUrl", "http://127.0.0.1:5000/", UserScope.Global);
            Assert.True(settings.TryReadSetting("AdminWebServiceBaseUrl", ref url));
            Assert.Equal("http://127.0.0.1:5000/", url);
        }

        [Fact]
        public void WrongType_GivesFalse_UnsupportedTypeThrows()
        {
            var settings = Settings(SettingsDb.XPASGLOBAL, UserScope.None);
            settings.WriteSetting("Typen", "Text", "abc", UserScope.None);

            // The stored text "abc" parses as none of these types, and each failed parse returns
            // false instead of throwing.
            Assert.False(settings.TryReadSetting("Typen", "Text", out int _));
            Assert.False(settings.TryReadSetting("Typen", "Text", out bool _));
            Assert.False(settings.TryReadSetting("Typen", "Text", out DateTime _));
            // Decimal is rejected as a type on both read and write, so no stored value is
            // involved.
            Assert.Throws<ArgumentException>(() => settings.TryReadSetting("Typen", "Text", out decimal _));
            Assert.Throws<ArgumentException>(() => settings.WriteSetting("Typen", "Betrag", 1.5m, UserScope.None));
        }

        [Fact]
        public void NumbersAndDates_RoundTripInGermanFormat_AndAWriteReplacesTheValue()
        {
            var settings = Settings(SettingsDb.XPASGLOBAL, UserScope.None);
            // A double is stored as text with a comma decimal separator: 1.5 becomes "1,5", and
            // reading it back as double gives 1.5 again.
            settings.WriteSetting("Format", "Faktor", 1.5, UserScope.None);
            Assert.True(settings.TryReadSetting("Format", "Faktor", out string stored));
            Assert.Equal("1,5", stored);
            Assert.True(settings.TryReadSetting("Format", "Faktor", out double factor));
            Assert.Equal(1.5, factor);

            // A second write to the same key replaces the value rather than adding one. 2.0 is
            // stored as "2", without a decimal part.
            settings.WriteSetting("Format", "Faktor", 2.0, UserScope.None);
            Assert.True(settings.TryReadSetting("Format", "Faktor", out stored));
            Assert.Equal("2", stored);

            settings.WriteSetting("Format", "Aktiv", true, UserScope.None);
            Assert.True(settings.TryReadSetting("Format", "Aktiv", out bool active));
            Assert.True(active);
        }

        [Fact]
        public void SettingNames_AreComparedExactly()
        {
            // the composed key "Export_Pfad" must not find and overwrite the setting "ExportXPfad"
            ISettings settings = Settings(SettingsDb.XPASGLOBAL, UserScope.None);
            // ExportXPfad is written first, so the later two-part write would land on it if names
            // were matched loosely.
            settings.WriteSetting("ExportXPfad", "b", UserScope.None);
            settings.WriteSetting("Export", "Pfad", "a", UserScope.None);
            Assert.True(settings.TryReadSetting("ExportXPfad", out string value));
            Assert.Equal("b", value);
        }

        [Fact]
        public void ReadWithoutScope_TakesTheUserBeforeMachineAndEveryone()
        {
            // The concrete type is kept for the scoped read overload, and the interface is used
            // for the writes and the unscoped reads.
            var settings = Settings(SettingsDb.GlobalSettings, UserScope.OP);
            ISettings opSettings = settings;
            opSettings.WriteSetting("ProfiBuchen_Weiterleiten", "alle", UserScope.Global);
            // Both values are written, and the unscoped read returns the DiskLocalMachineOnly
            // value ahead of the Global value.
            opSettings.WriteSetting("ProfiBuchen_Weiterleiten", "rechner", UserScope.DiskLocalMachineOnly);
            Assert.True(opSettings.TryReadSetting("ProfiBuchen_Weiterleiten", out string value));
            Assert.Equal("rechner", value);

            // Once a ForUserInApp value exists, it wins over both the machine and the global
            // value.
            opSettings.WriteSetting("ProfiBuchen_Weiterleiten", "benutzer", UserScope.ForUserInApp);
            Assert.True(opSettings.TryReadSetting("ProfiBuchen_Weiterleiten", out value));
            Assert.Equal("benutzer", value);

            // A read with an explicit scope returns only that scope's row. UserLocal was never
            // written, so that read fails.
            Assert.True(settings.TryReadSetting("ProfiBuchen_Weiterleiten", UserScope.Global, out value));
            Assert.Equal("alle", value);
            Assert.False(settings.TryReadSetting("ProfiBuchen_Weiterleiten", UserScope.UserLocal, out value));
        }
    }
}
