using Microsoft.Extensions.DependencyInjection;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Threading.Tasks;

namespace Calvario.AppLicenseCheck.CalvarioAppPro.AdminWebService
{
    /// <summary>
    /// Client für den Admin-Webdienst.
    /// </summary>
    internal  class AdminWebServiceClient
    {
        private const string AdminWebServiceAppCode = "<app-code>";
        private const string AdminWebServiceSecret = "<secret>";
        private readonly IHttpClientFactory _httpClientFactory;
        private readonly AdminWebServiceClientConfiguration _configuration;

        /// <summary>
        /// Erstellt einen neuen AdminWebServiceClient.
        /// </summary>
        /// <param name="configuration">Konfiguration für den AdminWebServiceClient</param>
        public AdminWebServiceClient(AdminWebServiceClientConfiguration configuration)
        {
            // Each client builds its own service provider to get an IHttpClientFactory. That
            // provider is never disposed.
            _httpClientFactory = new ServiceCollection().AddHttpClient().BuildServiceProvider().GetRequiredService<IHttpClientFactory>();
            _configuration = configuration ?? throw new ArgumentNullException(nameof(configuration));
        }

        /// <summary>
        /// Gibt alle Lizenzen zurück, die mit der angegebenen Kunden-GUID verknüpft sind.
        /// </summary>
        /// <remarks>API-Version 1</remarks>
        /// <param name="calvarioKundeGUID">Die Kunden-GUID.</param>
        /// <returns>Die Lizenzen mit der angegebenen Kunden-GUID.</returns>
        public async Task<List<AppLizenzen>> GetLicensesByCustomerIDV1Async(string calvarioKundeGUID)
        {
            HttpClient httpClient = _httpClientFactory.CreateClient();
            // The endpoint is joined by simple concatenation, so it needs a trailing slash. Every
            // query value is escaped.
            string url = _configuration.Endpoint + "api/License/V1/GetLicensesByCustomerID" +
                "?appCode=" + Uri.EscapeDataString(AdminWebServiceAppCode) +
                "&secret=" + Uri.EscapeDataString(AdminWebServiceSecret) +
                "&calvarioKundeGUID=" + Uri.EscapeDataString(calvarioKundeGUID);
            // GetStringAsync throws on a non-success status code; that exception reaches the
            // checker's catch.
            var jsonResponse = await httpClient.GetStringAsync(url);
            var appLizenzen = JsonConvert.DeserializeObject<List<AppLizenzen>>(jsonResponse);
            return appLizenzen;
        }
    }
}
