/*
 * Plain settable data holder for one document's assignment keys, metadata, storage location and
 * full text, with no logic of its own.
 */
using System;

namespace Dokumentenmanagement.API
{
	public class Dokument : IDokument
	{
		// Zuordnung
		public string AdresseKey { get; set; }
		public string AuftragKey { get; set; }
	
		public string BearbStatus { get; set; }
		public string Bezeichnung { get; set; }
		public string DatenQuelle { get; set; }
		public string DokumentGUID { get; set; }
		/// <summary>
		/// Nullable, so an unset creation time stays null rather than DateTime.MinValue.
		/// </summary>
		public DateTime? ErstelltAm { get; set; }
		public string ErstelltDurch { get; set; }
		public string Filename { get; set; }
		public int FirmenNr { get; set; }
		public string KategorieCodexID { get; set; }
		public DateTime? OrdnerDatum { get; set; }
		public string OrdnerPfad { get; set; }
		public string Schlagworte { get; set; }
		public string VerzeichnisGUID { get; set; }
		public string Volltext { get; set; }
	}
}
