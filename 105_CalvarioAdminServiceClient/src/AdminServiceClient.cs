/*
 * Sends each admin-service call as an HTTP request and turns the answer into an Ardalis Result.
 * Every public method picks an endpoint path from StringKeyHttpEndpoints and passes it, with named
 * query values and sometimes a JSON body, to GetAsync or PostAsync. Those helpers build the URL
 * with BuildUrl and hand the request to SendAsync. SendAsync sends it through a client from the
 * factory. It yields the deserialized body on a success status, and an error text for every other
 * status and for any exception. The two injected dependencies are the only state, and they never
 * change after construction.
 */
using Newtonsoft.Json;
using System.Net.Http;
using System.Text;
using Calvario.AdminServiceClient.Contract;
using Ardalis.Result;
using static Calvario.Mapping.StringKeyHttpEndpoints;

namespace Calvario.AdminServiceClient;

/// <summary>
/// Client of the admin web service over HttpClient. Every call returns a Result: the service's answer as Value,
/// or, when the service refuses (non-success status) or cannot be reached, Result.Error with the reason.
/// </summary>
public class AdminServiceClient : IAdminServiceClient
{
    /// <summary>
    /// Asked for a client on each send, so no HttpClient is kept between calls.
    /// </summary>
    private readonly IHttpClientFactory _httpClientFactory;
    /// <summary>
    /// Its Endpoint is glued in front of every path with no separator added, so Endpoint and paths
    /// must already fit together.
    /// </summary>
    private readonly AdminServiceClientConfiguration _configuration;

    public AdminServiceClient(IHttpClientFactory httpClientFactory, AdminServiceClientConfiguration configuration)
    {
        // Both dependencies are checked at construction, so later calls can use them without null
        // checks.
        _httpClientFactory = httpClientFactory ?? throw new ArgumentNullException(nameof(httpClientFactory));
        _configuration = configuration ?? throw new ArgumentNullException(nameof(configuration));
    }

    public Task<Result<Contract.Registrierungsdaten>> GetRegistrierungsdatenByGuidAsync(string regDatenGuid) =>
        GetAsync<Contract.Registrierungsdaten>(GetRegistrierungsdatenByGuid, ("regDatenGuid", regDatenGuid));
    public Task<Result<List<Contract.Registrierungsdaten>>> GetListRegistrierungsdatenByCalvarioKundeGuidAsync(string calvarioKundeGuid) =>
        GetAsync<List<Contract.Registrierungsdaten>>(GetListRegistrierungsdatenByCalvarioKundeGuid, ("calvarioKundeGuid", calvarioKundeGuid));
    /// <summary>
    /// The object is serialized as the JSON body; the URL carries no query.
    /// </summary>
    public Task<Result<Contract.Registrierungsdaten>> InsertRegistrierungsdatenAsync(Contract.Registrierungsdaten regDaten) =>
        PostAsync<Contract.Registrierungsdaten>(InsertRegistrierungsdaten, regDaten);

    public Task<Result<List<AppFreigabe>>> GetListAppFreigabenByMitarbeiterGuidAsync(string mitarbeiterGuid) =>
        GetAsync<List<AppFreigabe>>(GetListAppFreigabenByMitarbeiterGuid, ("mitarbeiterGuid", mitarbeiterGuid));
    /// <summary>
    /// The GUIDs go in the POST body as a JSON array such as ["a","b"], not in the query string.
    /// </summary>
    public Task<Result<List<AppFreigabe>>> GetListAppFreigabenByMitarbeiterGUIDsAsync(IEnumerable<string> mitarbeiterGuids) =>
        PostAsync<List<AppFreigabe>>(GetListAppFreigabenByMitarbeiterGUIDs, mitarbeiterGuids);

    public Task<Result<List<MitarbeiterGeraet>>> GetDevicesByUserAsync(string mitarbeiterGuid) =>
        GetAsync<List<MitarbeiterGeraet>>(GetDevicesByUser, ("mitarbeiterGuid", mitarbeiterGuid));
    public Task<Result<MitarbeiterGeraet>> GetDeviceByUserIDAsync(string mitarbeiterGuid) =>
        GetAsync<MitarbeiterGeraet>(GetDeviceByUserID, ("mitarbeiterGuid", mitarbeiterGuid));
    public Task<Result<MobilGeraet>> GetDeviceByIDAsync(string mobilGeraetGUID) =>
        GetAsync<MobilGeraet>(GetDeviceByID, ("mobilGeraetGUID", mobilGeraetGUID));
    public Task<Result<List<MobilGeraet>>> GetDevicesByCustomerAsync(string calvarioKundeGUID) =>
        GetAsync<List<MobilGeraet>>(GetDevicesByCustomer, ("calvarioKundeGUID", calvarioKundeGUID));
    /// <summary>
    /// This delete is a POST with an empty body; the id travels only in the query string.
    /// </summary>
    public Task<Result<GeraeteResult>> DeleteDeviceFromUserByIDAsync(string mobilGeraetGUID) =>
        PostAsync<GeraeteResult>(DeleteDeviceFromUserByID, null, ("mobilGeraetGUID", mobilGeraetGUID));
    public Task<Result<GeraeteResult>> DeleteDeviceByIDAsync(string mobilGeraetGUID) =>
        PostAsync<GeraeteResult>(DeleteDeviceByID, null, ("mobilGeraetGUID", mobilGeraetGUID));

    public Task<Result<MitarbeiterLogin>> GetUserByIDAsync(string mitarbeiterGUID) =>
        GetAsync<MitarbeiterLogin>(GetUserByID, ("mitarbeiterGUID", mitarbeiterGUID));
    public Task<Result<LoginResult>> DeleteUserByIDAsync(string mitarbeiterGUID) =>
        PostAsync<LoginResult>(DeleteUserByID, null, ("mitarbeiterGUID", mitarbeiterGUID));
    public Task<Result<List<Contract.Registrierungsdaten>>> GetListRegistrierungsdatenByMitarbeiterGuidAsync(string mitarbeiterGUID) =>
        GetAsync<List<Contract.Registrierungsdaten>>(GetListRegistrierungsdatenByMitarbeiterGuid, ("mitarbeiterGUID", mitarbeiterGUID));
    /// <summary>
    /// The anonymous object becomes a JSON object keyed by the parameter names as written, e.g.
    /// {"calvarioKundeGUID":…,"kundeNr":…,…}.
    /// </summary>
    public Task<Result<RegistrationResultExt>> PostInitializeLoginTablesAsync(string calvarioKundeGUID, string kundeNr, string kundeName, string benutzername, string passwort) =>
        PostAsync<RegistrationResultExt>(PostInitializeLoginTables, new { calvarioKundeGUID, kundeNr, kundeName, benutzername, passwort });
    public Task<Result<RegistrationResultExt>> PostRegistrationAsync(string kundeNr, string regCode, string deviceID, string benutzername, string password) =>
        PostAsync<RegistrationResultExt>(PostRegistration, new { kundeNr, regCode, deviceID, benutzername, password });
    /// <summary>
    /// Sends both parts: the app codes as a JSON array body and the employee GUID as a query value.
    /// </summary>
    public Task<Result<List<AppFreigabe>>> PostAppFreigabenAsync(string mitarbeiterGuid, IEnumerable<string> appCodes) =>
        PostAsync<List<AppFreigabe>>(PostAppFreigaben, appCodes, ("mitarbeiterGuid", mitarbeiterGuid));

    public Task<Result<KundeResult>> GetKundeByKundeNrAsync(string kundeNr) =>
        GetAsync<KundeResult>(GetKundeByKundeNr, ("kundeNr", kundeNr));
    /// <summary>
    /// With no query pairs the URL is just Endpoint plus path, without a '?'.
    /// </summary>
    public Task<Result<KundeResult>> GetAlleKundeAsync() => GetAsync<KundeResult>(GetAlleKunde);

    public Task<Result<List<Errorlog>>> GetAllErrorLogsAsync() => GetAsync<List<Errorlog>>(GetAllErrorLogs);

    public Task<Result<List<AppLizenzen>>> GetLicensesByCustomerIDAsync(string calvarioKundeGUID) =>
        GetAsync<List<AppLizenzen>>(GetLicensesByCustomerID, ("calvarioKundeGUID", calvarioKundeGUID));
    public Task<Result<LicenseResult>> GetLicenseApprovalsByCustomerIDAsync(string calvarioKundeGUID) =>
        GetAsync<LicenseResult>(GetLicenseApprovalsByCustomerID, ("calvarioKundeGUID", calvarioKundeGUID));
    public Task<Result<LicenseResult>> PostNewLicenseAsync(string calvarioKundeGUID, string lizenzAppCode) =>
        PostAsync<LicenseResult>(PostNewLicense, null, ("calvarioKundeGUID", calvarioKundeGUID), ("lizenzAppCode", lizenzAppCode));
    /// <summary>
    /// Count and expiry date are passed as strings and escaped unchanged, so their format is
    /// whatever the caller supplies.
    /// </summary>
    public Task<Result<LicenseResult>> PostUpdateLicenseAsync(string appLizenzenGUID, string anzahlLizenzen, string ablaufDatum) =>
        PostAsync<LicenseResult>(PostUpdateLicense, null, ("appLizenzenGUID", appLizenzenGUID), ("anzahlLizenzen", anzahlLizenzen), ("ablaufDatum", ablaufDatum));
    public Task<Result<LicenseResult>> PostNewLicenseApprovalAsync(string appLizenzenGUID, string anzahlLizenzen) =>
        PostAsync<LicenseResult>(PostNewLicenseApproval, null, ("appLizenzenGUID", appLizenzenGUID), ("anzahlLizenzen", anzahlLizenzen));
    public Task<Result<LicenseResult>> PostUpdateLicenseApprovalAsync(string appLizenzenApprovalGUID, string anzahlLizenzen, string approved) =>
        PostAsync<LicenseResult>(PostUpdateLicenseApproval, null, ("appLizenzenApprovalGUID", appLizenzenApprovalGUID), ("anzahlLizenzen", anzahlLizenzen), ("approved", approved));

    /// <summary>
    /// Values are escaped with EscapeDataString, but names are not, and a null value becomes empty.
    /// For example, path "/p" with ("a","b c") and ("n", null) gives Endpoint +
    /// "/p?a=b%20c&amp;n=".
    /// </summary>
    private string BuildUrl(string path, (string Name, string Value)[] query) =>
        _configuration.Endpoint + path + (query.Length == 0 ? "" :
            "?" + string.Join("&", query.Select(q => q.Name + "=" + Uri.EscapeDataString(q.Value ?? ""))));

    /// <summary>
    /// A GET carries no content; everything the service needs is in the URL.
    /// </summary>
    private Task<Result<T>> GetAsync<T>(string path, params (string Name, string Value)[] query) =>
        SendAsync<T>(new HttpRequestMessage(HttpMethod.Get, BuildUrl(path, query)));

    /// <summary>
    /// A null body still sends content: an empty string labelled application/json in UTF-8.
    /// </summary>
    private Task<Result<T>> PostAsync<T>(string path, object? body, params (string Name, string Value)[] query)
    {
        var request = new HttpRequestMessage(HttpMethod.Post, BuildUrl(path, query))
        {
            Content = new StringContent(body is null ? "" : JsonConvert.SerializeObject(body), Encoding.UTF8, "application/json")
        };
        return SendAsync<T>(request);
    }

    private async Task<Result<T>> SendAsync<T>(HttpRequestMessage request)
    {
        try
        {
            // CreateClient without a name returns the factory's default client configuration.
            HttpClient httpClient = _httpClientFactory.CreateClient();
            // The using disposes the response once its body has been read.
            using var response = await httpClient.SendAsync(request);
            // The body is read before the status check, so a refusal can report the service's own
            // text.
            var content = await response.Content.ReadAsStringAsync();
            if (!response.IsSuccessStatusCode)
            {
                // A refusal such as 404 becomes an error text like "404 Not Found: <body>".
                return Result<T>.Error($"{(int)response.StatusCode} {response.ReasonPhrase}: {content}");
            }
            // The ! only quiets the nullable warning; a body of JSON null arrives as a null Value
            // inside a Success.
            return Result<T>.Success(JsonConvert.DeserializeObject<T>(content)!);
        }
        catch (Exception ex)
        {
            // This catches network failures and timeouts, and also JSON that does not fit T,
            // because deserialization runs inside the try; only the exception message is kept.
            return Result<T>.Error(ex.Message);
        }
    }
}
