/*
 * Each public method fixes the HTTP verb, the path and the query names, then hands off to
 * SendAsync. Methods that take user fields pass them through User, and a second SendAsync overload
 * places them ahead of the remaining query values. SendAsync builds the URL, serializes any body
 * to JSON and sends it over the shared HttpClient. It then returns the parsed answer or throws
 * ApiException with the status, raw text and response headers. The instance holds only the
 * normalized base URL and the client, so calls do not depend on each other.
 */
using System.Net.Http;
using System.Text;
using Newtonsoft.Json;

namespace AbgleichVelvelor.Lib
{
    /// <summary>
    /// REST client of the cloud data server (the DTOs are in ContainsAllApi.cs and Modelle.cs). Every
    /// operation is one request below the base URL; the customer, user and company go as query
    /// values, rows as JSON body; an answer other than 2xx throws ApiException.
    /// </summary>
    public class CodexServices
    {
        private readonly string _baseUrl;
        private readonly HttpClient _httpClient;

        public CodexServices(string baseUrl, HttpClient httpClient)
        {
            // Normalizes to a trailing slash, so "srv" and "srv/" both give "srv/api/v1/…" once a
            // path is appended.
            _baseUrl = baseUrl.EndsWith("/") ? baseUrl : baseUrl + "/";
            _httpClient = httpClient;
        }

        /// <summary>
        /// Has no query values, so the URL ends in a bare "?".
        /// </summary>
        public Task<TimestampResult> GetZeitstempelV1Async() =>
            SendAsync<TimestampResult>(HttpMethod.Get, "api/v1/Zeitstempel");

        /// <summary>
        /// The numbers and flags go as invariant text, e.g. firmenNr=3&amp;upload=True.
        /// </summary>
        public Task<TimestampResult> GetLastUpdateV1Async(string kundeNr, string programm, string abgleichWas, int firmenNr, bool upload) =>
            SendAsync<TimestampResult>(HttpMethod.Get, "api/v1/LastUpdate", null, ("kundeNr", kundeNr), ("programm", programm), ("abgleichWas", abgleichWas), ("firmenNr", firmenNr), ("upload", upload));

        public Task<PostResult> PostLastUpdateV1Async(string kundeNr, string programm, string abgleichWas, int firmenNr, bool upload, DateTime aktuellerAbgleich) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/LastUpdate", null, ("kundeNr", kundeNr), ("programm", programm), ("abgleichWas", abgleichWas), ("firmenNr", firmenNr), ("upload", upload), ("aktuellerAbgleich", aktuellerAbgleich));

        /// <summary>
        /// User puts the five user fields first, followed by lastUpdate in round-trip format.
        /// </summary>
        public Task<ICollection<Velvelor_Mitarbeiter>> GetGeanderteMitarbeiterV1Async(string kundeNr, string kennung, string passwort, string programm, string quelle, DateTime lastUpdate) =>
            SendAsync<ICollection<Velvelor_Mitarbeiter>>(HttpMethod.Get, "api/v1/Mitarbeiter", null, User(kundeNr, kennung, passwort, programm, quelle), ("lastUpdate", lastUpdate));

        public Task<ICollection<Nachka_ZeitwertDownload>> GetGeanderteZeitwerteV1Async(string kundeNr, int firmenNr, string kennung, string passwort, string programm, string quelle, DateTime lastUpdate) =>
            SendAsync<ICollection<Nachka_ZeitwertDownload>>(HttpMethod.Get, "api/v1/Zeitwerte", null, User(kundeNr, kennung, passwort, programm, quelle), ("firmenNr", firmenNr), ("lastUpdate", lastUpdate));

        public Task<ICollection<DokumentContainer>> GetDokumenteV1Async(string kundeNr, string kennung, string passwort, string programm, string quelle, DateTime lastUpdate) =>
            SendAsync<ICollection<DokumentContainer>>(HttpMethod.Get, "api/v1/Dokumente", null, User(kundeNr, kennung, passwort, programm, quelle), ("lastUpdate", lastUpdate));

        /// <summary>
        /// Rows go as the JSON body; aktuellerAbgleich is the only query value after the user
        /// fields.
        /// </summary>
        public Task<PostResult> PostMitarbeiterV1Async(string kundeNr, string kennung, string passwort, string programm, string quelle, DateTime aktuellerAbgleich, IEnumerable<Velvelor_Mitarbeiter> body) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/Mitarbeiter", body, User(kundeNr, kennung, passwort, programm, quelle), ("aktuellerAbgleich", aktuellerAbgleich));

        public Task<PostResult> PostProjekteV1Async(string kundeNr, string kennung, string passwort, string programm, string quelle, int firmenNr, IEnumerable<Projek_Vormaske> body) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/Projekte", body, User(kundeNr, kennung, passwort, programm, quelle), ("firmenNr", firmenNr));

        public Task<PostResult> PostReparaturenV1Async(string kundeNr, string kennung, string passwort, string programm, string quelle, int firmenNr, IEnumerable<Repara_Vormaske> body) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/Reparaturen", body, User(kundeNr, kennung, passwort, programm, quelle), ("firmenNr", firmenNr));

        /// <summary>
        /// Without user fields, kundeNr is the single query value, passed as a plain tuple.
        /// </summary>
        public Task<PostResult> PostSichtenV1Async(string kundeNr, IEnumerable<XVELVELORGlobal_Sichten> body) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/Sichten", body, ("kundeNr", kundeNr));

        public Task<PostResult> PostSynchrosV1Async(string kundeNr, string kennung, string passwort, string programm, string quelle, IEnumerable<XEVDAVELGlobal_Synchro> body) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/Synchros", body, User(kundeNr, kennung, passwort, programm, quelle));

        public Task<PostResult> PostHauptkategorienV1Async(string kundeNr, string kennung, string passwort, string programm, string quelle, IEnumerable<Hauptkategorien> body) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/Hauptkategorien", body, User(kundeNr, kennung, passwort, programm, quelle));

        public Task<PostResult> PostUnterkategorienV1Async(string kundeNr, string kennung, string passwort, string programm, string quelle, IEnumerable<Unterkategorien> body) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/Unterkategorien", body, User(kundeNr, kennung, passwort, programm, quelle));

        /// <summary>
        /// The Aktuelle calls send plain keys as a JSON array: strings here, ints for Sichten.
        /// </summary>
        public Task<PostResult> PostAktuelleProjekteV1Async(string kundeNr, string kennung, string passwort, string programm, string quelle, int firmenNr, IEnumerable<string> body) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/Projekte/Aktuelle", body, User(kundeNr, kennung, passwort, programm, quelle), ("firmenNr", firmenNr));

        public Task<PostResult> PostAktuelleReparaturenV1Async(string kundeNr, string kennung, string passwort, string programm, string quelle, int firmenNr, IEnumerable<string> body) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/Reparaturen/Aktuelle", body, User(kundeNr, kennung, passwort, programm, quelle), ("firmenNr", firmenNr));

        public Task<PostResult> PostAktuelleSichtenV1Async(string kundeNr, IEnumerable<int> body) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/Sichten/Aktuelle", body, ("kundeNr", kundeNr));

        public Task<PostResult> PostAktuelleSynchrosV1Async(string kundeNr, string kennung, string passwort, string programm, string quelle, IEnumerable<string> body) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/Synchros/Aktuelle", body, User(kundeNr, kennung, passwort, programm, quelle));

        public Task<PostResult> PostAktuelleProjektitemV1Async(string kundeNr, string kennung, string passwort, string programm, string quelle, IEnumerable<string> body) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v1/Dokumente/Aktuelle", body, User(kundeNr, kennung, passwort, programm, quelle));

        /// <summary>
        /// A DELETE with a JSON body of keys; the answer body is parsed as a plain number.
        /// </summary>
        public Task<int> DeleteProjektItemsByAuftragKeysV1Async(string kundeNr, IEnumerable<string> body) =>
            SendAsync<int>(HttpMethod.Delete, "api/v1/Dokumente/Auftraege", body, ("kundeNr", kundeNr));

        /// <summary>
        /// The DbUpdate calls use v2 paths and send no body.
        /// </summary>
        public Task<PostResult> PerformDbUpdateAbgleichV2Async(string kundeNr) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v2/DbUpdate/Abgleich", null, ("kundeNr", kundeNr));

        public Task<PostResult> PerformDbUpdateVelvelorV2Async(string kundeNr) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v2/DbUpdate/Velvelor", null, ("kundeNr", kundeNr));

        public Task<PostResult> PerformDbUpdateVelvelorMandantV2Async(string kundeNr, int firmenNr) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v2/DbUpdate/VelvelorMandant", null, ("kundeNr", kundeNr), ("firmenNr", firmenNr));

        public Task<PostResult> PerformDbUpdateDMSV2Async(string kundeNr) =>
            SendAsync<PostResult>(HttpMethod.Post, "api/v2/DbUpdate/DMS", null, ("kundeNr", kundeNr));

        /// <summary>
        /// Sets the order of the user fields in the query: kundeNr, kennung, passwort, programm,
        /// quelle.
        /// </summary>
        private static (string, object)[] User(string kundeNr, string kennung, string passwort, string programm, string quelle) =>
            new (string, object)[] { ("kundeNr", kundeNr), ("kennung", kennung), ("passwort", passwort), ("programm", programm), ("quelle", quelle) };

        /// <summary>
        /// Joins the User array ahead of the further values and calls the params overload, so the
        /// user fields always come first in the query.
        /// </summary>
        private Task<T> SendAsync<T>(HttpMethod method, string path, object? body, (string, object)[] user, params (string, object)[] query) =>
            SendAsync<T>(method, path, body, user.Concat(query).ToArray());

        private async Task<T> SendAsync<T>(HttpMethod method, string path, object? body = null, params (string Name, object Value)[] query)
        {
            // Each value is escaped on its own. A DateTime uses the round-trip "o" format with
            // fractional seconds, plus an offset for local kind or Z for UTC kind. Any other value
            // goes through Convert.ToString with the invariant culture, so 1.5 stays "1.5" and
            // true becomes "True". A null value becomes an empty string.
            var url = _baseUrl + path + "?" + string.Join("&", query.Select(q => q.Name + "=" + Uri.EscapeDataString(
                q.Value is DateTime d ? d.ToString("o") : Convert.ToString(q.Value, System.Globalization.CultureInfo.InvariantCulture) ?? "")));
            using var request = new HttpRequestMessage(method, url);
            // No body means no content and no Content-Type header.
            if (body != null)
                request.Content = new StringContent(JsonConvert.SerializeObject(body), Encoding.UTF8, "application/json");
            // ConfigureAwait(false) lets the rest run off the caller's synchronization context;
            // the response is disposed when the method ends.
            using var response = await _httpClient.SendAsync(request).ConfigureAwait(false);
            // The body is read before the status check, so ApiException can carry the server's
            // text.
            var text = response.Content == null ? "" : await response.Content.ReadAsStringAsync().ConfigureAwait(false);
            // Only the response headers are copied, not the content headers.
            var headers = response.Headers.ToDictionary(h => h.Key, h => h.Value);
            // Any status outside 200–299 throws before parsing, with the numeric code in the
            // message.
            if (!response.IsSuccessStatusCode)
                throw new ApiException("The HTTP status code of the response was not expected (" + (int)response.StatusCode + ").", (int)response.StatusCode, text, headers, null);
            try
            {
                // Uses Newtonsoft's default settings; a literal null body yields null for
                // reference types despite the ! mark.
                return JsonConvert.DeserializeObject<T>(text)!;
            }
            catch (JsonException ex)
            {
                // Only parse errors are wrapped, with the target type name and the inner
                // exception; other exceptions pass through unchanged.
                throw new ApiException("Could not deserialize the response body string as " + typeof(T).FullName + ".", (int)response.StatusCode, text, headers, ex);
            }
        }
    }
}
