/*
 * Checks BauAppLizenzPruefer built from a real AdminServiceClient over an IHttpClientFactory, an
 * online or offline connectivity checker, and settings that may hold a user name. Each test sets
 * one condition: a refusing licence server, no internet, no user name, a licence served as JSON
 * that expires today, or an unreachable port. It then checks whether the result succeeds and, if
 * so, its value.
 */
using System;
using System.Net.Http;
using System.Threading.Tasks;
using Calvario.AdminServiceClient;
using Calvario.BauAppLizenzPruefung;
using Calvario.INetConCheck;
using CS.Tests.Licence;
using Microsoft.Extensions.DependencyInjection;
using Xunit;

namespace CS.Tests.BauAppLizenzPruefung
{
    public class BauAppLizenzPrueferTests
    {
        private static BauAppLizenzPruefer Pruefer(string endpoint, bool online = true, string benutzername = "velvelor")
        {
            var admin = new AdminServiceClient(new ServiceCollection().AddHttpClient().BuildServiceProvider().GetRequiredService<IHttpClientFactory>(),
                new AdminServiceClientConfiguration { Endpoint = endpoint });
            // A null user name leaves the setting out entirely, which is how the case of AppSync
            // not being set up is modelled.
            var settings = benutzername == null ? new TestSettings() : new TestSettings(("AbgleichVelvelor_Benutzername", benutzername));
            return new BauAppLizenzPruefer(admin, online ? new INetConChecker() : new OfflineChecker(), settings);
        }

        private const string KundeGuid = "0b6c5d2e-0000-4000-8000-000000000001";

        [Fact]
        public async Task LicenceServerRefuses_NoBauAppLicence()
        {
            var result = await Pruefer(LicenceServerForTests.Url).BauAppLizenzPruefenAsync(KundeGuid);

            Assert.True(result.IsSuccess);
            Assert.False(result.Value);
        }

        [Fact]
        public async Task Offline_Error()
        {
            var result = await Pruefer(LicenceServerForTests.Url, online: false).BauAppLizenzPruefenAsync(KundeGuid);

            Assert.False(result.IsSuccess);
            Assert.Contains("Kein Internet verfügbar", result.Errors);
        }

        [Fact]
        public async Task AppSyncNotSetUp_NoLicenceWithoutAsking()
        {
            // Nothing listens at the free URL, so a success here shows that no request was made;
            // with a user name the same kind of URL fails, as in the unreachable-server test.
            var result = await Pruefer(TestHttp.FreeUrl(), benutzername: null).BauAppLizenzPruefenAsync(KundeGuid);

            Assert.True(result.IsSuccess);
            Assert.False(result.Value);
        }

        [Fact]
        public async Task LicenceExpiringToday_IsNotActive()
        {
            // An expiry date equal to today counts as not active, even with three licences.
            var today = DateTime.Today.ToString("yyyy-MM-dd");
            var url = TestHttp.ServeJson("[{\"AppCode\":\"F\",\"AnzahlLizenzen\":3,\"AblaufDatum\":\"" + today + "\"}]");

            var result = await Pruefer(url).BauAppErkennung(KundeGuid, "F");

            Assert.True(result.IsSuccess);
            Assert.False(result.Value);
        }

        [Fact]
        public async Task ServerUnreachable_ErrorIsPassedOn()
        {
            var result = await Pruefer(TestHttp.FreeUrl()).BauAppErkennung(KundeGuid, "T");

            Assert.False(result.IsSuccess);
        }

        [Fact]
        public async Task UnknownAppCode_Error()
        {
            // X is not an app code the checker knows, so it reports an error rather than false.
            var result = await Pruefer(LicenceServerForTests.Url).BauAppErkennung(KundeGuid, "X");

            Assert.False(result.IsSuccess);
        }
    }
}
