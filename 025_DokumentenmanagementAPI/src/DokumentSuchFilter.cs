/*
 * Holds document search criteria as plain settable auto-properties with no logic of its own.
 * Nearly every criterion is paired with a boolean of the same name ending in Suchen, which is set
 * independently of the value it accompanies. Suchbegriff is the exception, with two such booleans:
 * SuchbegriffSuchen and SuchbegriffInVolltextSuchen.
 */
using System;

namespace Dokumentenmanagement.API
{
  public class DokumentSuchFilter : IDokumentSuchFilter
  {
    public string AdresseKey { get; set; }
    public bool AdresseKeySuchen { get; set; }
    public string AdressgruppeCodexID { get; set; }
    public bool AdressgruppeCodexIDSuchen { get; set; }
    public string AuftragKey { get; set; }
    public bool AuftragKeySuchen { get; set; }
    public string BearbStatus { get; set; }
    public bool BearbStatusSuchen { get; set; }
    public string Bezeichnung { get; set; }
    public bool BezeichnungSuchen { get; set; }
    public string DatenQuelle { get; set; }
    public bool DatenQuelleSuchen { get; set; }
    public string DokumentGUID { get; set; }
    public bool DokumentGUIDSuchen { get; set; }
    /// <summary>
    /// DateTime is a value type, so an unassigned date holds DateTime.MinValue rather than null,
    /// and the value alone cannot show whether it was set; the paired Suchen flag is stored next to
    /// it.
    /// </summary>
    public DateTime ErstelltAmBis { get; set; }
    public bool ErstelltAmBisSuchen { get; set; }
    public DateTime ErstelltAmVon { get; set; }
    public bool ErstelltAmVonSuchen { get; set; }
    public string ErstelltDurch { get; set; }
    public bool ErstelltDurchSuchen { get; set; }
    public string FileExtensions { get; set; }
    public bool FileExtensionsSuchen { get; set; }
    public string Filename { get; set; }
    public string FilenameMitPfad { get; set; }
    public bool FilenameMitPfadSuchen { get; set; }
    public bool FilenameSuchen { get; set; }
    /// <summary>
    /// As an int, an unassigned FirmenNr reads as 0, which cannot be told apart from an explicit 0
    /// by the value alone.
    /// </summary>
    public int FirmenNr { get; set; }
    public bool FirmenNrSuchen { get; set; }
    /// <summary>
    /// This criterion is itself a bool, so its default of false is also one of its two real values.
    /// </summary>
    public bool InDBGespeichert { get; set; }
    public bool InDBGespeichertSuchen { get; set; }
    public string KategorieCodexID { get; set; }
    public bool KategorieCodexIDSuchen { get; set; }
    public DateTime OrdnerDatumBis { get; set; }
    public bool OrdnerDatumBisSuchen { get; set; }
    public DateTime OrdnerDatumVon { get; set; }
    public bool OrdnerDatumVonSuchen { get; set; }
    public string Schlagworte { get; set; }
    public bool SchlagworteSuchen { get; set; }
    public string Suchbegriff { get; set; }
    public bool SuchbegriffInVolltextSuchen { get; set; }
    public bool SuchbegriffSuchen { get; set; }
    public string VerzeichnisGUID { get; set; }
    public bool VerzeichnisGUIDSuchen { get; set; }
    public string Volltext { get; set; }
    public bool VolltextSuchen { get; set; }
  }
}
