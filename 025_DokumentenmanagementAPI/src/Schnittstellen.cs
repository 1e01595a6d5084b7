/*
 * Declares property-only contracts for documents, categories, checkouts, folders and offer forms,
 * plus search filters for documents, categories and folders. Every member is a get/set property
 * with no behaviour, so storage and validation belong to the implementing classes. Each search
 * filter pairs every value with a bool of the same name ending in "Suchen".
 */
using System;

namespace Dokumentenmanagement.API
{
	// Schnittstellen der Datenklassen; die Klassen hier und die COM-Klassen in Dokumentenmanagement.Interop implementieren sie.
	public interface IDokument
	{
		string AdresseKey { get; set; }
		string AuftragKey { get; set; }
		string BearbStatus { get; set; }
		string Bezeichnung { get; set; }
		string DatenQuelle { get; set; }
		string DokumentGUID { get; set; }
		/// <summary>
		/// Dates here are nullable, unlike the DateTime range values in IDokumentSuchFilter.
		/// </summary>
		DateTime? ErstelltAm { get; set; }
		string ErstelltDurch { get; set; }
		string Filename { get; set; }
		int FirmenNr { get; set; }
		string KategorieCodexID { get; set; }
		DateTime? OrdnerDatum { get; set; }
		string OrdnerPfad { get; set; }
		string Schlagworte { get; set; }
		string VerzeichnisGUID { get; set; }
		string Volltext { get; set; }
	}

	public interface IKategorie
	{
		string AdressgruppenCodexIDs { get; set; }
		string Bezeichnung { get; set; }
		string ElternKategorieID { get; set; }
		bool IstIntern { get; set; }
		bool IstVorlage { get; set; }
		string KategorieGUID { get; set; }
		string KategorieID { get; set; }
		bool NurTextErlaubt { get; set; }
	}

	public interface IDokumentCheckout
	{
		DateTime? AusgechecktAm { get; set; }
		string AusgechecktDurch { get; set; }
		string Computer { get; set; }
		string DokumentGUID { get; set; }
		string Programm { get; set; }
	}

	/// <summary>
	/// Every value property has a partner flag ending in "Suchen". Suchbegriff has two:
	/// SuchbegriffSuchen and SuchbegriffInVolltextSuchen.
	/// </summary>
	public interface IDokumentSuchFilter
	{
		string AdresseKey { get; set; }
		bool AdresseKeySuchen { get; set; }
		string AdressgruppeCodexID { get; set; }
		bool AdressgruppeCodexIDSuchen { get; set; }
		string AuftragKey { get; set; }
		bool AuftragKeySuchen { get; set; }
		string BearbStatus { get; set; }
		bool BearbStatusSuchen { get; set; }
		string Bezeichnung { get; set; }
		bool BezeichnungSuchen { get; set; }
		string DatenQuelle { get; set; }
		bool DatenQuelleSuchen { get; set; }
		string DokumentGUID { get; set; }
		bool DokumentGUIDSuchen { get; set; }
		/// <summary>
		/// Each range end has its own flag, so a range can be open at either side. The values are
		/// non-nullable DateTime, so null cannot mark an end as unset.
		/// </summary>
		DateTime ErstelltAmBis { get; set; }
		bool ErstelltAmBisSuchen { get; set; }
		DateTime ErstelltAmVon { get; set; }
		bool ErstelltAmVonSuchen { get; set; }
		string ErstelltDurch { get; set; }
		bool ErstelltDurchSuchen { get; set; }
		string FileExtensions { get; set; }
		bool FileExtensionsSuchen { get; set; }
		string Filename { get; set; }
		string FilenameMitPfad { get; set; }
		bool FilenameMitPfadSuchen { get; set; }
		bool FilenameSuchen { get; set; }
		int FirmenNr { get; set; }
		bool FirmenNrSuchen { get; set; }
		/// <summary>
		/// A bool value cannot be null, so false here is an ordinary value. InDBGespeichertSuchen
		/// is a separate member.
		/// </summary>
		bool InDBGespeichert { get; set; }
		bool InDBGespeichertSuchen { get; set; }
		string KategorieCodexID { get; set; }
		bool KategorieCodexIDSuchen { get; set; }
		DateTime OrdnerDatumBis { get; set; }
		bool OrdnerDatumBisSuchen { get; set; }
		DateTime OrdnerDatumVon { get; set; }
		bool OrdnerDatumVonSuchen { get; set; }
		string Schlagworte { get; set; }
		bool SchlagworteSuchen { get; set; }
		string Suchbegriff { get; set; }
		bool SuchbegriffInVolltextSuchen { get; set; }
		bool SuchbegriffSuchen { get; set; }
		string VerzeichnisGUID { get; set; }
		bool VerzeichnisGUIDSuchen { get; set; }
		string Volltext { get; set; }
		bool VolltextSuchen { get; set; }
	}

	/// <summary>
	/// Its category members are HauptkategorieCodexID and UnterkategorieCodexID, while IKategorie
	/// has KategorieID and ElternKategorieID. A mapping between the two must pair these names
	/// itself.
	/// </summary>
	public interface IKategorieSuchFilter
	{
		string AdressgruppeCodexID { get; set; }
		bool AdressgruppeCodexIDSuchen { get; set; }
		string Bezeichnung { get; set; }
		bool BezeichnungSuchen { get; set; }
		string HauptkategorieCodexID { get; set; }
		bool HauptkategorieCodexIDSuchen { get; set; }
		bool IstIntern { get; set; }
		bool IstInternSuchen { get; set; }
		bool IstVorlage { get; set; }
		bool IstVorlageSuchen { get; set; }
		bool NurTextErlaubt { get; set; }
		bool NurTextErlaubtSuchen { get; set; }
		string UnterkategorieCodexID { get; set; }
		bool UnterkategorieCodexIDSuchen { get; set; }
	}

	public interface IVerzeichnis
	{
		string AdresseKey { get; set; }
		string AuftragKey { get; set; }
		/// <summary>
		/// Holds a GUID of the same kind as VerzeichnisGUID, which lets folders form a parent
		/// chain. IDokument refers to a folder through its own VerzeichnisGUID.
		/// </summary>
		string ElternVerzeichnisGUID { get; set; }
		int FirmenNr { get; set; }
		string KategorieCodexID { get; set; }
		string OrdnerBezeichnung { get; set; }
		string OrdnerPfad { get; set; }
		string VerzeichnisGUID { get; set; }
	}

	public interface IVerzeichnisSuchFilter
	{
		string AdresseKey { get; set; }
		bool AdresseKeySuchen { get; set; }
		string AuftragKey { get; set; }
		bool AuftragKeySuchen { get; set; }
		string ElternVerzeichnisGUID { get; set; }
		bool ElternVerzeichnisGUIDSuchen { get; set; }
		/// <summary>
		/// IstOrdner and ElternVerzeichnisIstOrdner have no counterpart in IVerzeichnis, so an
		/// implementation must get these values from somewhere other than that interface's
		/// properties.
		/// </summary>
		bool ElternVerzeichnisIstOrdner { get; set; }
		bool ElternVerzeichnisIstOrdnerSuchen { get; set; }
		int FirmenNr { get; set; }
		bool FirmenNrSuchen { get; set; }
		bool IstOrdner { get; set; }
		bool IstOrdnerSuchen { get; set; }
		string KategorieCodexID { get; set; }
		bool KategorieCodexIDSuchen { get; set; }
		string OrdnerBezeichnung { get; set; }
		bool OrdnerBezeichnungSuchen { get; set; }
		string VerzeichnisGUID { get; set; }
		bool VerzeichnisGUIDSuchen { get; set; }
	}

	public interface IAngebotserfassungsbogen
	{
		string Bezeichnung { get; set; }
		int Nummer { get; set; }
	}

	/// <summary>
	/// Nummer and Zeile are both int. LeistNr is a string, so a leading zero or other non-digit
	/// text can be kept as entered.
	/// </summary>
	public interface IAngebotserfassungsbogenPosition
	{
		string LeistNr { get; set; }
		string Mengeneinheit { get; set; }
		int Nummer { get; set; }
		int Zeile { get; set; }
		string Bezeichnung { get; set; }
	}
}
