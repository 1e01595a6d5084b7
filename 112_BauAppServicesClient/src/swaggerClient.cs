/*
 * Fetches lists from the data service with GET requests. Both public calls pass their path and the
 * same five credential values to GetListAsync. GetListAsync joins base URL, path and escaped
 * query, sends the request through the injected HttpClient, and either throws on a refusal or
 * deserializes the JSON list.
 */
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;

namespace BauAppServices.Client
{
	/// <summary>
	/// Client of the BauApp data web service over HttpClient, with the calls BauAppServicesClient makes:
	/// GET {baseUrl}api/{Bereich}/V1/{Aufruf}?kundeNr=…&amp;mitarbeiterNr=…&amp;mitarbeiterPWD=…&amp;appCode=…&amp;secret=…
	/// answered by a JSON list. A refusal (status other than success) throws with the status and the service's answer.
	/// </summary>
	public partial class swaggerClient
	{
		/// <summary>
		/// Trailing slashes are trimmed on every call, so a base URL with or without a final '/'
		/// gives the same result.
		/// </summary>
		private readonly string _baseUrl;
		private readonly HttpClient _httpClient;

		public swaggerClient(string baseUrl, HttpClient httpClient)
		{
			_baseUrl = baseUrl;
			_httpClient = httpClient;
		}

		public Task<ICollection<Velvelor_Mitarbeiter>> GetMitarbeiterByKundeV1Async(string kundeNr, string mitarbeiterNr, string mitarbeiterPWD, string appCode, string secret) =>
			GetListAsync<Velvelor_Mitarbeiter>("api/Mitarbeiter/V1/GetMitarbeiterByKunde", kundeNr, mitarbeiterNr, mitarbeiterPWD, appCode, secret);

		public Task<ICollection<XVELVELORGlobal_Sichten>> GetFirmenByKundeV1Async(string kundeNr, string mitarbeiterNr, string mitarbeiterPWD, string appCode, string secret) =>
			GetListAsync<XVELVELORGlobal_Sichten>("api/Firmen/V1/GetFirmenByKunde", kundeNr, mitarbeiterNr, mitarbeiterPWD, appCode, secret);

		private async Task<ICollection<T>> GetListAsync<T>(string path, string kundeNr, string mitarbeiterNr, string mitarbeiterPWD, string appCode, string secret)
		{
			var query = new[] { ("kundeNr", kundeNr), ("mitarbeiterNr", mitarbeiterNr), ("mitarbeiterPWD", mitarbeiterPWD), ("appCode", appCode), ("secret", secret) };
			// For example, base "B/" and path "api/x" give "B/api/x?kundeNr=…"; null values are
			// sent as empty.
			var url = _baseUrl.TrimEnd('/') + "/" + path + "?" + string.Join("&", query.Select(q => q.Item1 + "=" + Uri.EscapeDataString(q.Item2 ?? "")));
			using (var response = await _httpClient.GetAsync(url).ConfigureAwait(false))
			{
				// The body is read before the status check so the exception can carry the
				// service's answer.
				var content = await response.Content.ReadAsStringAsync().ConfigureAwait(false);
				if (!response.IsSuccessStatusCode)
					throw new HttpRequestException($"{(int)response.StatusCode} {response.ReasonPhrase}: {content}");
				// A List<T> is returned through the ICollection<T> interface; a body of JSON null
				// yields null.
				return JsonConvert.DeserializeObject<List<T>>(content);
			}
		}
	}
}
