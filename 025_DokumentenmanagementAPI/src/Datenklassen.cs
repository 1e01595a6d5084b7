/*
 * Plain data classes for the document API: one directory record and two search filters, for
 * categories and for directories. In each filter, every searchable value is paired with a bool
 * property of the same name plus "Suchen". With default construction every flag is false, every
 * string is null and FirmenNr is 0.
 */
namespace Dokumentenmanagement.API
{
	/// <summary>
	/// A bool value such as IstIntern has no unset state of its own. Its paired "Suchen" flag is
	/// the only member that can mark it as given or not, so false and "not given" stay apart.
	/// </summary>
	public class KategorieSuchFilter : IKategorieSuchFilter
	{
		public string AdressgruppeCodexID { get; set; }
		public bool AdressgruppeCodexIDSuchen { get; set; }
		public string Bezeichnung { get; set; }
		public bool BezeichnungSuchen { get; set; }
		public string HauptkategorieCodexID { get; set; }
		public bool HauptkategorieCodexIDSuchen { get; set; }
		public bool IstIntern { get; set; }
		public bool IstInternSuchen { get; set; }
		public bool IstVorlage { get; set; }
		public bool IstVorlageSuchen { get; set; }
		public bool NurTextErlaubt { get; set; }
		public bool NurTextErlaubtSuchen { get; set; }
		public string UnterkategorieCodexID { get; set; }
		public bool UnterkategorieCodexIDSuchen { get; set; }
	}

	public class Verzeichnis : IVerzeichnis
	{
		public string AdresseKey { get; set; }
		public string AuftragKey { get; set; }
		public string ElternVerzeichnisGUID { get; set; }
		public int FirmenNr { get; set; }
		public string KategorieCodexID { get; set; }
		public string OrdnerBezeichnung { get; set; }
		public string OrdnerPfad { get; set; }
		public string VerzeichnisGUID { get; set; }
	}

	/// <summary>
	/// This filter has IstOrdner and ElternVerzeichnisIstOrdner, which the Verzeichnis record
	/// lacks. Verzeichnis has OrdnerPfad, which this filter lacks. So the filterable fields and the
	/// returned fields are not the same set.
	/// </summary>
	public class VerzeichnisSuchFilter : IVerzeichnisSuchFilter
	{
		public string AdresseKey { get; set; }
		public bool AdresseKeySuchen { get; set; }
		public string AuftragKey { get; set; }
		public bool AuftragKeySuchen { get; set; }
		public string ElternVerzeichnisGUID { get; set; }
		public bool ElternVerzeichnisGUIDSuchen { get; set; }
		public bool ElternVerzeichnisIstOrdner { get; set; }
		public bool ElternVerzeichnisIstOrdnerSuchen { get; set; }
		public int FirmenNr { get; set; }
		public bool FirmenNrSuchen { get; set; }
		public bool IstOrdner { get; set; }
		public bool IstOrdnerSuchen { get; set; }
		public string KategorieCodexID { get; set; }
		public bool KategorieCodexIDSuchen { get; set; }
		public string OrdnerBezeichnung { get; set; }
		public bool OrdnerBezeichnungSuchen { get; set; }
		public string VerzeichnisGUID { get; set; }
		public bool VerzeichnisGUIDSuchen { get; set; }
	}
}
