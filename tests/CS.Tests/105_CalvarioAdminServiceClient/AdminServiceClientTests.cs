/*
 * Calls the admin service client against the licence test server and against an address from
 * TestHttp.FreeUrl. Each outcome arrives as a result object, not an exception. A refused
 * registration and a failed connection give IsSuccess false with error texts, while a customer
 * without licences gives success and an empty list.
 */
using System.Net.Http;
using System.Threading.Tasks;
using Calvario.AdminServiceClient;
using CS.Tests.Licence;
using Microsoft.Extensions.DependencyInjection;
using Xunit;

namespace CS.Tests.AdminServiceClientTests
{
    public class AdminServiceClientTests
    {
        // As WinConfig (072) builds it: HttpClient factory from DI, endpoint from the AdminWebServiceBaseUrl setting.
        private static AdminServiceClient Client(string endpoint) =>
            new AdminServiceClient(new ServiceCollection().AddHttpClient().BuildServiceProvider().GetRequiredService<IHttpClientFactory>(),
                new AdminServiceClientConfiguration { Endpoint = endpoint });

        [Fact]
        public async Task Registration_RefusedByServer_IsResultError()
        {
            var result = await Client(LicenceServerForTests.Url).PostRegistrationAsync("4711", "REG", "device-1", "user", "pw");

            Assert.False(result.IsSuccess);
            // The error entry joins the status code, its reason phrase and the server's message,
            // so changing either the client's wording or the server text breaks this exact match.
            Assert.Contains("403 Forbidden: Kunde nicht registriert: keine Lizenz vorhanden.", result.Errors);
        }

        [Fact]
        public async Task Licences_ServerHasNone_EmptyList()
        {
            var result = await Client(LicenceServerForTests.Url).GetLicensesByCustomerIDAsync("0b6c5d2e-0000-4000-8000-000000000001");

            Assert.True(result.IsSuccess);
            Assert.Empty(result.Value);
        }

        [Fact]
        public async Task ServerUnreachable_IsResultError()
        {
            var result = await Client(TestHttp.FreeUrl()).GetKundeByKundeNrAsync("4711");

            Assert.False(result.IsSuccess);
            Assert.NotEmpty(result.Errors);
        }
    }
}
