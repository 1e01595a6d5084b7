using Dokumentenmanagement.DB;
using Dokumentenmanagement.Utils;
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Http;
using System.Threading.Tasks;
using System.Web.Script.Serialization;

namespace Dokumentenmanagement.OnlineUnterschrift
{
	/// <summary>
	/// Client of the online signature server: sends a document with its filing keys for signing.
	/// </summary>
	public class UnterschriftServerAccess
	{
		private readonly HttpClient _Client;

		public UnterschriftServerAccess(string baseAddress)
		{
			_Client = new HttpClient { BaseAddress = new Uri(baseAddress) };
		}

		/// <summary>
		/// Uploads the document and returns the server's answer (the signing link or id).
		/// </summary>
		public async Task<string> UploadForSignatureAsync(Dokumente dok, DateTime kannUnterschriebenWerdenBis, int firmenNr, string adresseKey, string auftragKey, string hauptkategorieGUID, string unterkategorieGUID, string ordnerPfad)
		{
			byte[] content = dok.InDBGespeichert ? dok.DokumentContent?.Content : File.ReadAllBytes(dok.FilenameMitPfadKorrigiert);
			using (var form = new MultipartFormDataContent())
			{
				form.Add(new StringContent(dok.DokumentGUID ?? ""), "DokumentGUID");
				form.Add(new StringContent(kannUnterschriebenWerdenBis.ToString("o")), "KannUnterschriebenWerdenBis");
				form.Add(new StringContent(firmenNr.ToString()), "FirmenNr");
				form.Add(new StringContent(adresseKey ?? ""), "AdresseKey");
				form.Add(new StringContent(auftragKey ?? ""), "AuftragKey");
				form.Add(new StringContent(hauptkategorieGUID ?? ""), "HauptkategorieGUID");
				form.Add(new StringContent(unterkategorieGUID ?? ""), "UnterkategorieGUID");
				form.Add(new StringContent(ordnerPfad ?? ""), "OrdnerPfad");
				form.Add(new ByteArrayContent(content ?? new byte[0]), "Datei", dok.Filename ?? "dokument");
				var response = await _Client.PostAsync("api/Unterschrift", form).ConfigureAwait(false);
				response.EnsureSuccessStatusCode();
				return await response.Content.ReadAsStringAsync().ConfigureAwait(false);
			}
		}

		/// <summary>
		/// Fetches the documents signed meanwhile ([{DokumentGUID, Filename, Content (base64)}]) and puts each signed file
		/// in place of its document's file. Returns how many were taken over.
		/// </summary>
		public async Task<int> DownloadSignedDocs()
		{
			var response = await _Client.GetAsync("api/Unterschrift/Unterschrieben").ConfigureAwait(false);
			response.EnsureSuccessStatusCode();
			var docs = new JavaScriptSerializer().Deserialize<List<Dictionary<string, object>>>(await response.Content.ReadAsStringAsync().ConfigureAwait(false));
			foreach (var doc in docs)
			{
				string tempFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + Path.GetExtension((string)doc["Filename"]));
				File.WriteAllBytes(tempFile, Convert.FromBase64String((string)doc["Content"]));
				CodexSSt.DokumentDateiAustauschen((string)doc["DokumentGUID"], tempFile, checkoutStatusPruefen: false);
				File.Delete(tempFile);
			}
			return docs.Count;
		}
	}
}
