/*
 * Plain holder for a supplier record with address, contact, tax and bank text fields and
 * payment-term numbers, all starting at empty strings or zero.
 */
namespace ProfiBuchen
{
    class DataModel_SLiefe
    {
        internal string LieferantenNr { get; set; } = "";
        internal string Name1 { get; set; } = "";
        internal string Name2 { get; set; } = "";
        internal string Strasse { get; set; } = "";
        internal string PLZ { get; set; } = "";
        internal string Ort { get; set; } = "";
        internal string Telefon2 { get; set; } = "";
        internal string Telefon1 { get; set; } = "";
        internal string Mobil1 { get; set; } = "";
        internal string Mobil2 { get; set; } = "";
        internal string EigenKundenNrNeu { get; set; } = "";
        internal string Mail { get; set; } = "";
        internal string Homepage { get; set; } = "";
        internal string UstID { get; set; } = "";
        internal string IBAN { get; set; } = "";
        internal string BIC { get; set; } = "";
        internal int Gegenkonto { get; set; }
        /// <summary>
        /// The three ZBed fields mirror the ZBedSkontoZeit, ZBedSkonto and ZBedFrist columns that
        /// GetLieferantZBed reads from SLiefe_FIBU, with the same int and double types.
        /// </summary>
        internal int ZBedSkontozeit { get; set; }
        internal double ZBedSkonto { get; set; }
        internal int ZBedFrist { get; set; }
    }
}
