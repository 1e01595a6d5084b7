/*
 * Data holder for the header fields of one electronic invoice: its format, invoice or credit note,
 * supplier contact and tax data, number, amount, date, payment terms, VAT rate and project
 * reference. InvoiceStandardXMLParser fills most properties from the intermediate XML but never
 * sets Format or ZUGFeRDAttachments. Rechnungsart defaults to Rechnung, the enum's zero value,
 * when nothing assigns it.
 */
using System;
using System.Collections.Generic;

namespace Calvario.ERechnungKonverter
{
    public class EInvoiceValues
    {
        public enum ArtDerRechnung
        {
            Rechnung,
            Gutschrift
        }

        public enum ERechnungFormat
        {
            None,
            XRechnung,
            ZUGFeRD,
            ZUGFeRD_PDFNotValid,
            ZUGFeRD_XRechnung,
            ZUGFeRD_XRechnung_PDFNotValid,
            ZUGFeRD_alteVersion,
            // names of ERechnungExport (151) for the formats that CheckPDFForZUGFeRD tells apart
            ZUGFeRD1,
            ZUGFeRD2,
            /// <summary>
            /// Factur_X, ZUGFeRD21 and ZUGFeRD05 share underlying values with ZUGFeRD,
            /// ZUGFeRD_XRechnung and ZUGFeRD_alteVersion, so they compare equal and ToString may
            /// print either name. ZUGFeRD1 and ZUGFeRD2 get the new values 7 and 8.
            /// </summary>
            Factur_X = ZUGFeRD,
            ZUGFeRD21 = ZUGFeRD_XRechnung,
            ZUGFeRD05 = ZUGFeRD_alteVersion
        }

        public ERechnungFormat Format { get; set; }
        public ArtDerRechnung Rechnungsart { get; set; }
        public String EigenKundenNr { get; set; }
        public String LieferantName { get; set; }
        public String LieferantAdresse1 { get; set; }
        public String LieferantAdresse2 { get; set; }
        public String LieferantAdresse3 { get; set; }
        public String LieferantPLZ { get; set; }
        public String LieferantOrt { get; set; }
        public String LieferantMail { get; set; }
        public String LieferantTelefon { get; set; }
        public String LieferantUStID { get; set; }

        public String RechnungsNr { get; set; }
        public Double Rechnungsbetrag { get; set; }
        public DateTime Rechnungsdatum { get; set; }
        public String Zahlungsbedingungen { get; set; }
        /// <summary>
        /// Holds a VAT rate, not an amount: the parser takes the first VAT_category_rate and leaves
        /// 0 when none is present.
        /// </summary>
        public Double Mwst { get; set; }
        public String ProjektNr { get; set; }

        /// <summary>
        /// Not initialised, so it stays null until a caller assigns a list.
        /// </summary>
        public List<String> ZUGFeRDAttachments { get; set; }
    }
}
