using Dokumentenmanagement.DB;
using DokManServicesNET.ServiceClient;
using DokManServicesNET.ServiceClient.DTOs;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Dokumentenmanagement.Utils
{
	public class PutDokumentToDevice
	{
		public static async Task DokumentBereitstellen(bool istVorlage, int firmenNr, Dokumente dok, string geraeteID, string adresseKey, string auftragKey, string hauptkategorieGUID, string unterkategorieGUID, string ordnerPfad)
		{
			if (firmenNr == 0) { throw new ArgumentException("firmenNr leer", "firmenNr"); }
			if (dok == null) { throw new ArgumentNullException("dok"); }
			if (string.IsNullOrEmpty(dok.DokumentGUID)) { throw new ArgumentException("dok.DokumentGUID leer", "dok.DokumentGUID"); }
			if (string.IsNullOrEmpty(geraeteID)) { throw new ArgumentException("geraeteID leer", "geraeteID"); }
			if (string.IsNullOrEmpty(hauptkategorieGUID)) { throw new ArgumentException("hauptkategorieGUID leer", "hauptkategorieGUID"); }
			if (string.IsNullOrEmpty(CodexSSt.CodexKundenNr)) { throw new InvalidOperationException("CodexSSt.CodexKundenNr leer"); }
			if (!istVorlage && string.IsNullOrEmpty(adresseKey)) { throw new ArgumentException("AdresseKey des Dokuments leer", "adresseKey"); }
			if ( istVorlage && !string.IsNullOrEmpty(adresseKey)) { throw new ArgumentException("AdresseKey der Vorlage nicht leer", "adresseKey"); }
			if ( istVorlage && !string.IsNullOrEmpty(auftragKey)) { throw new ArgumentException("AuftragKey der Vorlage nicht leer", "auftragKey"); }

			string aktion = "";
			try
			{
				aktion = "Einlesen der Kategorien";

				Hauptkategorien hauptkat = null;
				Unterkategorien unterkat = null;
				using (var ctx = new DokumentenmanagementEntities())
				{
					hauptkat = ctx.Hauptkategorien.FirstOrDefault(c => c.HauptkategorieGUID == hauptkategorieGUID);
					if (hauptkat == null)
					{
						throw new ArgumentException(string.Format("Die Hauptkategorie mit der GUID {0} wurde nicht in der Datenbank gefunden.", hauptkategorieGUID), "hauptkategorieGUID");
					}
					if (!string.IsNullOrEmpty(unterkategorieGUID))
					{
						unterkat = ctx.Unterkategorien.FirstOrDefault(c => c.UnterkategorieGUID == unterkategorieGUID);
						if (unterkat == null)
						{
							throw new ArgumentException(string.Format("Die Unterkategorie mit der GUID {0} wurde nicht in der Datenbank gefunden.", unterkategorieGUID), "unterkategorieGUID");
						}
					}
				}

				aktion = "Vorbereiten der Übertragung";
				DateTime upDateTime = DateTime.Now;


				string adresseGruppe = CodexSSt.AdressgruppenCodexID.FromAdresseKey(adresseKey);

				var upload	= new DokumentUpload()
				{
					Auftrag						= string.IsNullOrEmpty(auftragKey) ? "" : auftragKey.Substring(1),
					AuftragIstReparatur			= !string.IsNullOrEmpty(auftragKey) && (auftragKey.Substring(0, 1) == "R"),
					Bezeichnung					= dok.Bezeichnung,
					Filename					= dok.Filename,
					FuerGeraet					= true,
					GeraeteID					= geraeteID,
					KundeNr						= CodexSSt.CodexKundenNr,
					IstVorlage					= istVorlage,
					Hauptkategorie				= hauptkat.Bezeichnung,
					Unterkategorie				= (unterkat == null) ? "" : unterkat.Bezeichnung,
					HauptkategorieGUID			= hauptkategorieGUID,
					UnterkategorieGUID			= unterkategorieGUID,
					AufGeraetUebertragen		= false,
					Content						= GetBytes(DokumentDA.Filename(dok, false, true, true)),
					AdressNr					= string.IsNullOrEmpty(adresseKey) ? "" : adresseKey.Substring(adresseGruppe.Length),
					Adressgruppe				= adresseGruppe,
					ErstelltAm					= upDateTime,
					GeaendertAm					= upDateTime,
					FirmenNr					= firmenNr,
					OrdnerPfad					= ordnerPfad,
					Schlagworte					= dok.Schlagworte,
				};


				if (istVorlage && (hauptkat.CodexID == "I50"))
				{
					// Notiz
					upload.Dokumenttyp = "Notiz";
				}
				else if (istVorlage && (unterkat?.CodexID == "I18"))
				{
					// Angebot
					upload.Dokumenttyp = "Angebot";
				}
				else
				{
					// Unbekannt
					upload.Dokumenttyp = "Unbekannt";
				}

				aktion = "Übertragen des Dokuments";
				var result = await DokManWebServiceLocator.GetWebService(CodexSSt.DokuAppWebServiceBaseUrl).InsertDokumentUpload(upload);
				if (result.Error != null)
				{
					throw result.Error;
				}

				aktion = "Registrieren der Dokument-Übertragung";
				using (var ctx = new DokumentenmanagementEntities())
				{
					var geraet = ctx.Geraete.FirstOrDefault(c => c.CodexID == geraeteID);
					if (geraet == null)
					{
						geraet = new Geraete()
						{
							GeraetGUID = Guid.NewGuid().ToString(),
							CodexID = geraeteID,
						};
						ctx.Geraete.Add(geraet);
					}

					GeraeteDokumente geraeteDok = ctx.GeraeteDokumente.FirstOrDefault(c => c.DokumentGUID == dok.DokumentGUID && c.GeraetGUID == geraet.GeraetGUID);
					if (geraeteDok == null)
					{
						geraeteDok = new GeraeteDokumente()
						{
							GeraetGUID = geraet.GeraetGUID,
							DokumentGUID = dok.DokumentGUID,
						};
						ctx.GeraeteDokumente.Add(geraeteDok);
					}

					ctx.SaveChanges();
				}
			}
			catch (Exception ex)
			{
				throw new Exception("Fehler beim " + aktion, ex);
			}
		}

		private static byte[] GetBytes(string filename)
		{
			using (System.IO.Stream fs = System.IO.File.OpenRead(filename))
			using (var ms = new System.IO.MemoryStream())
			{
				fs.CopyTo(ms);
				return ms.ToArray(); ;
			}
		}
	}
}
