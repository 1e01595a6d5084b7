/*
 * Runs the license checker as a COM client does and compares the one answer it raises through
 * CheckAppLicenseCompleted. Check subscribes first, calls Init with the customer GUID, the SQL
 * Server address and its credentials, starts one check and blocks until the handler has stored
 * subscriber, success, licensed flag and message. Two tests use a SQL Server loaded from
 * db/Velvelor.sql, one of them after writing two settings first. The third gives an address where
 * no server answers.
 */
using System;
using System.Threading;
using Calvario.AppLicenseCheck.Interop;
using Calvario.Configuration;
using Calvario.Configuration.Contract;
using CS.Tests.Licence;
using CS.Tests.Shared;
using Xunit;

namespace CS.Tests.AppLicenseCheckInterop
{
    public class AppLicenseCheckerInteropTests
    {
        private const string KundeGuid = "0b6c5d2e-0000-4000-8000-000000000001";

        /// <summary>Runs one check as a COM caller does: Init, a CheckAppLicenseFor… call, then waits for the event.</summary>
        private static (string Subscriber, bool Success, bool Licensed, string Message) Check(string sqlServer, Action<AppLicenseCheckerInterop> check)
        {
            var interop = new AppLicenseCheckerInterop();
            // The handler sets it once the answer is stored, so the test thread can wait for it
            // whichever thread raises the event.
            var done = new ManualResetEvent(false);
            (string, bool, bool, string) answer = default;
            // Subscribed before Init and the check call, so an answer raised while the call is
            // still running is not missed.
            interop.CheckAppLicenseCompleted += (s, ok, lic, msg) => { answer = (s, ok, lic, msg); done.Set(); };
            interop.Init(KundeGuid, "4711", sqlServer, SqlServerStandIn.User, SqlServerStandIn.Password);
            check(interop);
            // After 60 seconds without an answer, WaitOne returns false and the test fails instead
            // of returning the default tuple.
            Assert.True(done.WaitOne(TimeSpan.FromSeconds(60)));
            return answer;
        }

        [Fact]
        public void CalvarioAppPro_LicenceServerRefuses_NotRegistered()
        {
            using (var sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql"))
            {
                // The settings the programs keep in the settings tables: app sync set up, admin service on this machine.
                var conn = new DbConnectionSettings { DbProvider = DbProvider.MsSql, Server = sql.DataSource, UserId = SqlServerStandIn.User, Password = SqlServerStandIn.Password };
                ((ISettings)new UserDbSettings(conn, 0, SettingsDb.CalvarioUebergreifend, UserScope.System)).WriteSetting("AbgleichVelvelor", "Benutzername", "velvelor", UserScope.System);
                ((ISettings)new UserDbSettings(conn, 0, SettingsDb.SelreVex, UserScope.System)).WriteSetting("AdminWebServiceBaseUrl", LicenceServerForTests.Url, UserScope.System);

                var answer = Check(sql.DataSource, i => i.CheckAppLicenseForCalvarioAppPro("caller-1", "F|T"));

                Assert.Equal(("caller-1", true, false, "Es wurde keine der folgenden Apps registriert: PhotoApp, ZeitApp"), answer);
            }
        }

        [Fact]
        public void AnyApp_NothingSetUp_NoRegistrationKey()
        {
            using (var sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql"))
            {
                var answer = Check(sql.DataSource, i => i.CheckAppLicenseForAnyApp("caller-2"));

                Assert.Equal(("caller-2", true, false, "Es wurden keine Calvario-Apps registriert: Fehlender Registrierungsschlüssel"), answer);
            }
        }

        [Fact]
        public void SettingsDatabaseUnreachable_CheckFails()
        {
            // This is port 1 on this machine in SQL Server's host,port form. No server listens
            // there, so reading the settings fails.
            var answer = Check("127.0.0.1,1", i => i.CheckAppLicenseForOldApp("caller-3", "A"));

            Assert.Equal("caller-3", answer.Subscriber);
            Assert.False(answer.Success);
            Assert.False(answer.Licensed);
            Assert.False(string.IsNullOrEmpty(answer.Message));
        }
    }
}
