/*
 * Plain data class holding one row of the staff table. Each property maps to a column of the same
 * name. Lengths, date column types and indexes are set in DbContextVelvelorGlobal rather than by
 * attributes.
 */
namespace DokUploadTool.Data.Models.VelvelorGlobal
{
    /// <summary>
    /// Has no key property; the context declares it keyless, so instances are read-only snapshots.
    /// </summary>
    public class Velvelor_Mitarbeiter
    {
        /// <summary>
        /// Unique and generated by the database, yet not a key; two unique indexes cover it.
        /// </summary>
        public int RecordNr { get; set; }

        /// <summary>
        /// Text limited to 36 characters, enough for a hyphenated GUID.
        /// </summary>
        public string? MitarbeiterGUID { get; set; }

        /// <summary>
        /// Repository methods filter on this only when a nonzero firm number is passed, so 0 means
        /// all firms and cannot select firm 0 alone.
        /// </summary>
        public int FirmenNr { get; set; }

        public string? Nummer { get; set; }

        public string? Personalnummer { get; set; }

        public string? Name1 { get; set; }

        public string? Name2 { get; set; }

        public string? Name3 { get; set; }

        public string? Name4 { get; set; }

        public string? AdressAnrede { get; set; }

        public string? BriefAnsprech { get; set; }

        public string? Strasse { get; set; }

        public string? Postfach { get; set; }

        public string? NKZ { get; set; }

        public string? PLZ1 { get; set; }

        public string? Ort { get; set; }

        public string? PLZ2 { get; set; }

        public string? Telefon1 { get; set; }

        public string? Telefon2 { get; set; }

        public string? Telefax { get; set; }

        public string? NotizenAdresse { get; set; }

        public string? eMail1 { get; set; }

        public string? eMail2 { get; set; }

        public string? Mobil1 { get; set; }

        public string? Mobil2 { get; set; }

        public DateTime? Geburtstag { get; set; }

        public DateTime? DatumEintritt { get; set; }

        /// <summary>
        /// Null means no leaving date; GetListNichtAusgetreteneMitarbeiter keeps rows where this is
        /// null or on or after the given day.
        /// </summary>
        public DateTime? DatumAustritt { get; set; }

        /// <summary>
        /// Nullable byte column; its values are not interpreted anywhere in the code here.
        /// </summary>
        public byte? Status { get; set; }

        public bool ExportLohn { get; set; }

        public string? CardID { get; set; }

        public string? ScanndyID { get; set; }

        public string? LeistNr { get; set; }

        public string? TomTomID { get; set; }

        public string? BRZBetrieb { get; set; }

        public string? SBSFirmenNr { get; set; }

        public string? AngelegtWer { get; set; }

        public DateTime? AngelegtWann { get; set; }

        public string? GeaendertWer { get; set; }

        public DateTime? GeaendertWann { get; set; }

        public bool Aktiv { get; set; }

        public string? Fuehrerschein { get; set; }

        public string? SteuerIdentNr { get; set; }

        public string? BildPfad { get; set; }

        public string? NotizenPerson { get; set; }

        public string? Kontonummer { get; set; }

        public string? Bankleitzahl { get; set; }

        public string? BankName { get; set; }

        /// <summary>
        /// Capped at 34 characters, the longest IBAN length; BIC below is capped at 11.
        /// </summary>
        public string? IBAN { get; set; }

        public string? BIC { get; set; }

        public string? Steuerklasse { get; set; }

        public bool Kirchensteuer { get; set; }

        public int AnzahlKinder { get; set; }

        public string? Familienstand { get; set; }

        public string? BerufErlernt { get; set; }

        public string? Geburtsort { get; set; }

        public string? Krankenkasse { get; set; }

        /// <summary>
        /// Holiday and sick-day counts are doubles, so half days fit; null means no value was
        /// stored.
        /// </summary>
        public double? UrlaubGesamt { get; set; }

        public double? UrlaubGenommen { get; set; }

        public double? UrlaubRestVorjahr { get; set; }

        public double? KrankTage { get; set; }

        public string? VWL { get; set; }

        public string? Nationalitaet { get; set; }

        public string? RentenVersNr { get; set; }

        public double? ArbeitszeitWoche { get; set; }

        public bool AktivInZeitApp { get; set; }

        public string? LohnartZeitAppAbweichend { get; set; }

        public string? BildArchivDMSGUID { get; set; }

        public string? OutlookKalender { get; set; }

        public string? ArbeitszeitGruppenGuid { get; set; }

        public int? AuslastungPlaner { get; set; }
    }
}
