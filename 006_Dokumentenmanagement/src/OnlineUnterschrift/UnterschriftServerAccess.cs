using Dokumentenmanagement.DB;
using System;
using System.IO;
using System.Net.Http;
using System.Threading.Tasks;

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
	}
}
