/*
 * Declares plain data classes with public get/set properties and no behaviour, each keyed by a
 * numeric ID. Records point at one another only through matching string GUID values, such as
 * VerzeichnisseDokumente pairing a DokumentGUID with a VerzeichnisGUID. No navigation properties,
 * keys or checks bind these strings, so consistency rests entirely on whatever code fills and
 * queries them. vw_VerzeichnisseDokumente gathers into one flat row properties that otherwise sit
 * across Dokumente, Verzeichnisse, Hauptkategorien and Unterkategorien.
 */
using System;

namespace AbgleichVelvelor.Data.ModelDMS
{
    public class Dokumente
    {
        public long ID { get; set; }
        public string? DokumentGUID { get; set; }
        public string? Filename { get; set; }
        public string? Schlagworte { get; set; }
        public string? FilenameMitPfad { get; set; }
        public string? Bezeichnung { get; set; }
        public string? ErstelltDurch { get; set; }
        /// <summary>
        /// InDBGespeichert is a plain bool and reads false when unset, while OCRTextErkannt is
        /// bool? and can also be null, so code reading it must handle three states.
        /// </summary>
        public bool InDBGespeichert { get; set; }
        public DateTime? ErstelltAm { get; set; }
        public string? Volltext { get; set; }
        public string? BearbStatus { get; set; }
        public string? DatenQuelle { get; set; }
        public bool? OCRTextErkannt { get; set; }
    }

    public class Verzeichnisse
    {
        public long ID { get; set; }
        public string? VerzeichnisGUID { get; set; }
        public int FirmenNr { get; set; }
        public string? AdresseKey { get; set; }
        public string? AuftragKey { get; set; }
        /// <summary>
        /// Both category GUIDs are nullable strings, so a row may carry neither, one or both;
        /// nothing here checks that an Unterkategorie belongs to the given Hauptkategorie.
        /// </summary>
        public string? HauptkategorieGUID { get; set; }
        public string? UnterkategorieGUID { get; set; }
        /// <summary>
        /// ElternVerzeichnisGUID has the same string form as VerzeichnisGUID; any parent lookup is
        /// a value match done outside this class.
        /// </summary>
        public string? ElternVerzeichnisGUID { get; set; }
        public string? OrdnerBezeichnung { get; set; }
    }

    public class Hauptkategorien
    {
        public long ID { get; set; }
        public string? HauptkategorieGUID { get; set; }
        public string? Bezeichnung { get; set; }
        public string? CodexID { get; set; }
        public bool NurTextErlaubt { get; set; }
        public bool DruckenErlaubt { get; set; }
        /// <summary>
        /// Icon holds raw bytes with no format stated here; null means no image.
        /// </summary>
        public byte[]? Icon { get; set; }
        public bool KonfigErlaubt { get; set; }
        public bool IstIntern { get; set; }
        public bool IstVorlage { get; set; }
    }

    public class Unterkategorien
    {
        public long ID { get; set; }
        public string? UnterkategorieGUID { get; set; }
        public string? Bezeichnung { get; set; }
        public string? CodexID { get; set; }
        /// <summary>
        /// Ties each Unterkategorien row to a Hauptkategorien row by equal HauptkategorieGUID
        /// strings; Reihenfolge is int?, so sorting by it must place nulls somewhere explicitly.
        /// </summary>
        public string? HauptkategorieGUID { get; set; }
        public byte[]? Icon { get; set; }
        public int? Reihenfolge { get; set; }
        public bool IstIntern { get; set; }
        public bool IstVorlage { get; set; }
    }

    public class VerzeichnisseDokumente
    {
        public long ID { get; set; }
        public string? DokumentGUID { get; set; }
        public string? VerzeichnisGUID { get; set; }
    }

    public class DokumentAenderungen
    {
        public long ID { get; set; }
        public string? DokumentGUID { get; set; }
        public string? GeaendertDurch { get; set; }
        public DateTime? GeaendertAm { get; set; }
    }

    public class DokumentCheckout
    {
        public long ID { get; set; }
        public string? DokumentGUID { get; set; }
        public string? AusgechecktDurch { get; set; }
        public DateTime? AusgechecktAm { get; set; }
        public string? Computer { get; set; }
        public string? Programm { get; set; }
    }

    /// <summary>
    /// DokumentContent, DokumentDownloadBuffer and DokumentUploadBuffer share the same three
    /// properties, only in a different order, yet remain separate types that cannot be assigned to
    /// one another.
    /// </summary>
    public class DokumentContent
    {
        public long ID { get; set; }
        public byte[]? Content { get; set; }
        public string? DokumentGUID { get; set; }
    }

    public class DokumentDownloadBuffer
    {
        public long ID { get; set; }
        public string? DokumentGUID { get; set; }
        public byte[]? Content { get; set; }
    }

    public class DokumentUploadBuffer
    {
        public long ID { get; set; }
        public string? DokumentGUID { get; set; }
        public byte[]? Content { get; set; }
    }

    public class Geraete
    {
        public long ID { get; set; }
        public string? GeraetGUID { get; set; }
        public string? Bezeichnung { get; set; }
        public string? CodexID { get; set; }
    }

    public class GeraeteDokumente
    {
        public long ID { get; set; }
        public string? GeraetGUID { get; set; }
        public string? DokumentGUID { get; set; }
        /// <summary>
        /// Besides the GUID pair, this link row carries an extra FileItem string.
        /// </summary>
        public string? FileItem { get; set; }
    }

    public class MitarbeiterDokumente
    {
        public long ID { get; set; }
        public string? DokumentGUID { get; set; }
        public string? MitarbeiterGUID { get; set; }
    }

    public class SchemaVersion
    {
        /// <summary>
        /// Uses an int Id where the other classes use long ID; Applied is a non-nullable DateTime
        /// and holds DateTime.MinValue until set.
        /// </summary>
        public int Id { get; set; }
        public string? ScriptName { get; set; }
        public DateTime Applied { get; set; }
    }

    public class vw_VerzeichnisseDokumente
    {
        public long ID { get; set; }
        public string? Filename { get; set; }
        public string? Schlagworte { get; set; }
        public string? Bezeichnung { get; set; }
        /// <summary>
        /// FirmenNr is int? here but int in Verzeichnisse, and InDBGespeichert is bool? here but
        /// bool in Dokumente, so copying values from this row into those classes needs an explicit
        /// null fallback.
        /// </summary>
        public int? FirmenNr { get; set; }
        public string? AdresseKey { get; set; }
        public string? AuftragKey { get; set; }
        public string? HauptkategorieBezeichnung { get; set; }
        public string? UnterkategorieBezeichnung { get; set; }
        public string? OrdnerBezeichnung { get; set; }
        public string? FilenameMitPfad { get; set; }
        public bool? InDBGespeichert { get; set; }
        public string? ErstelltDurch { get; set; }
        public DateTime? ErstelltAm { get; set; }
        public string? BearbStatus { get; set; }
        public string? DatenQuelle { get; set; }
        public string? Volltext { get; set; }
        public bool? OCRTextErkannt { get; set; }
        public string? HauptkategorieCodexID { get; set; }
        public string? UnterkategorieCodexID { get; set; }
        public string? DokumentGUID { get; set; }
        public string? VerzeichnisGUID { get; set; }
        public string? ElternVerzeichnisGUID { get; set; }
        public string? HauptkategorieGUID { get; set; }
        public string? UnterkategorieGUID { get; set; }
    }
}
