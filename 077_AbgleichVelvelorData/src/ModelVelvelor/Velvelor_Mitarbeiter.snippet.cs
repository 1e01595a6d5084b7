/*
 * Entity mapped to the Velvelor_Mitarbeiter table and keyed by RecordNr. Its text limits and
 * datetime column types come from the context's mapping, not from this class.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelor
{
    public partial class Velvelor_Mitarbeiter
    {
        /// <summary>
        /// Generated by the store on insert, so new rows can leave it at 0.
        /// </summary>
        public int RecordNr { get; set; }
        public string MitarbeiterGUID { get; set; }
        /// <summary>
        /// This is the only non-nullable number besides the key, so its column is NOT NULL and an
        /// unset value is saved as 0.
        /// </summary>
        public int FirmenNr { get; set; }
        public string Nummer { get; set; }
        public string Personalnummer { get; set; }
        public string Name1 { get; set; }
        public string Name2 { get; set; }
        public string Name3 { get; set; }
        public string Name4 { get; set; }
        public string AdressAnrede { get; set; }
        public string BriefAnsprech { get; set; }
        public string Strasse { get; set; }
        public string Postfach { get; set; }
        public string NKZ { get; set; }
        public string PLZ1 { get; set; }
        public string Ort { get; set; }
        public string PLZ2 { get; set; }
        public string Telefon1 { get; set; }
        public string Telefon2 { get; set; }
        public string Telefax { get; set; }
        /// <summary>
        /// Has no configured length limit, unlike every other string here.
        /// </summary>
        public string NotizenAdresse { get; set; }
        public string eMail1 { get; set; }
        public string eMail2 { get; set; }
        public string Mobil1 { get; set; }
        public string Mobil2 { get; set; }
        /// <summary>
        /// These dates map to datetime, so values before 1753 cannot be stored.
        /// </summary>
        public DateTime? Geburtstag { get; set; }
        public DateTime? DatumEintritt { get; set; }
        public DateTime? DatumAustritt { get; set; }
        /// <summary>
        /// A byte maps to tinyint, which allows 0 to 255 or null.
        /// </summary>
        public byte? Status { get; set; }
        public string AngelegtWer { get; set; }
        public DateTime? AngelegtWann { get; set; }
        public string GeaendertWer { get; set; }
        public DateTime? GeaendertWann { get; set; }
    }
}
