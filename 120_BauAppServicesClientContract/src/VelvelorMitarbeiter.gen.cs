/*
 * Holds one employee record as a plain data carrier with public get/set properties and no
 * behaviour. It is the element type of the list that the employee lookup in the client contract
 * returns.
 */
using System;

namespace BauAppServices.Client.Contract
{
    public class VelvelorMitarbeiter
    {
        /// <summary>
        /// Nullable, so an absent value stays null instead of defaulting to DateTime.MinValue.
        /// </summary>
        public System.Nullable<System.DateTime> ServerVersionVon { get; set; }
        public string Tabellenname { get; set; }
        /// <summary>
        /// Non-nullable ints such as RecordNr and FirmenNr read 0 until assigned.
        /// </summary>
        public int RecordNr { get; set; }
        /// <summary>
        /// String properties have no initializer, so each is null until it is assigned.
        /// </summary>
        public string MitarbeiterGUID { get; set; }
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
        public string Nkz { get; set; }
        public string PlZ1 { get; set; }
        public string Ort { get; set; }
        public string PlZ2 { get; set; }
        public string Telefon1 { get; set; }
        public string Telefon2 { get; set; }
        public string Telefax { get; set; }
        public string NotizenAdresse { get; set; }
        public string EMail1 { get; set; }
        public string EMail2 { get; set; }
        public string Mobil1 { get; set; }
        public string Mobil2 { get; set; }
        /// <summary>
        /// These dates are nullable, so an unknown date stays null rather than taking a sentinel
        /// value.
        /// </summary>
        public System.Nullable<System.DateTime> Geburtstag { get; set; }
        public System.Nullable<System.DateTime> DatumEintritt { get; set; }
        public System.Nullable<System.DateTime> DatumAustritt { get; set; }
        /// <summary>
        /// Nullable int, so an unset status is null and stays distinct from a real 0.
        /// </summary>
        public Nullable<int> Status { get; set; }
        public string AngelegtWer { get; set; }
        public System.Nullable<System.DateTime> AngelegtWann { get; set; }
        public string GeaendertWer { get; set; }
        public System.Nullable<System.DateTime> GeaendertWann { get; set; }
    }
}
