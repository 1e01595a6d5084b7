/*
 * Holds the header and seller data of one e-invoice and fills it from the intermediate standard
 * XML written by the first transform. ReadInvoiceStandardXML loads that file and looks up each
 * field by element name in the namespace declared there. It converts the issue date, VAT rate and
 * amount due, and ConvertStringInDouble picks the number format for each numeric value. A fresh
 * instance is made per read, and the converter later writes its own run result over Result.
 */
using NLog;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Syncfusion.Pdf.Parsing;
using System.Reflection;

namespace ERechnungKonverter
{
    public class EInvoiceValues
    {
        /// <summary>
        /// Ok is the first member and so the default, which means an instance reports Ok until
        /// something sets NotValid; ReadInvoiceStandardXML only ever sets NotValid.
        /// </summary>
        public enum ConvertResult
        {
            Ok, NotValid
        }

        public enum ERechnungFormat
        {
            None, XRechnung, ZUGFeRD, ZUGFeRD_XRechnung, ZUGFeRD_alteVersion
        }
        public enum ArtDerRechnung
        {
            Rechnung, Gutschrift
        }

        public ConvertResult Result { get; set; }
        public ERechnungFormat Format { get; set; }
        public ArtDerRechnung Rechnungsart { get; set; }
        //Buyer_reference  Eigene Kundennummer
        public string EigenKundenNr { get; set; }
        //Seller_name
        public string LieferantName { get; set; }
        //Seller_address_line_1
        public string LieferantAdresse1 { get; set; }
        //Seller_address_line_2
        public string LieferantAdresse2 { get; set; }
        //Seller_address_line_3
        public string LieferantAdresse3 { get; set; }
        //Seller_post_code
        public string LieferantPLZ { get; set; }
        //Seller_city
        public string LieferantOrt { get; set; }
        //Seller_electronic_address
        public string LieferantMail { get; set; }
        //Seller_contact_telephone_number
        public string LieferantTelefon { get; set; }
        //Seller_VAT_identifier
        public string LieferantUStID { get; set; }
        //Invoice_number
        public string RechnungsNr { get; set; }
        //Amount_due_for_payment
        public double Rechnungsbetrag { get; set; }
        //Invoice_issue_date
        public DateTime Rechnungsdatum { get; set; }
        //VAT_category_rate
        public double Mwst { get; set; }
        //Project_reference
        public string ProjektNr { get; set; }
        //ZUGFeRD Attatchments Name
        public List<string> ZUGFeRDAttachments { get; set; }

        /// <summary>
        /// Reads the standard XML written by the first Saxon transform. Returns null when the file
        /// is missing; a parse failure is logged and yields a partly filled object with Result set
        /// to NotValid, so callers must check both cases.
        /// </summary>
        public static EInvoiceValues ReadInvoiceStandardXML(string FileName)
        {
            // Created before the try so that on a failure the catch still returns the fields read
            // up to the failing element, marked NotValid.
            var cResult = new EInvoiceValues();
            try
            {
                if (File.Exists(FileName) == false)
                {
                    LogManager.GetCurrentClassLogger().Info($"XRechnung standardfile not found: {FileName}", MethodBase.GetCurrentMethod().Name);
                    return null;
                }

                var xmldoc = XDocument.Load(FileName);
                XNamespace ns = "urn:ce.eu:en16931:2017:xoev-de:kosit:standard:xrechnung-1";

                cResult.RechnungsNr = xmldoc.Root.Elements(ns + "Invoice_number").FirstOrDefault()?.Value;
                // DateTime.Parse uses the current culture; a missing issue date passes null, which
                // throws and sends the whole read to the catch.
                cResult.Rechnungsdatum = DateTime.Parse(xmldoc.Root.Elements(ns + "Invoice_issue_date").FirstOrDefault()?.Value);
                var type = xmldoc.Root.Elements(ns + "Invoice_type_code").FirstOrDefault()?.Value;
                // Only type codes 381 and 384 count as Gutschrift; any other code, or a missing
                // one, gives Rechnung.
                if (type == "381" || type == "384")
                {
                    cResult.Rechnungsart = ArtDerRechnung.Gutschrift;
                }
                else
                {
                    cResult.Rechnungsart = ArtDerRechnung.Rechnung;
                }
                // Takes the first rate in document order even when several VAT_BREAKDOWN groups
                // exist; with none, Mwst stays 0.
                var mwstValue = xmldoc.Root.Elements(ns + "VAT_BREAKDOWN").Elements(ns + "VAT_category_rate").FirstOrDefault()?.Value;
                if (mwstValue != null)
                    cResult.Mwst = ConvertStringInDouble(mwstValue);
                // Unlike the rate, the amount is not null-checked: a missing element makes
                // ConvertStringInDouble throw and the result NotValid.
                cResult.Rechnungsbetrag = ConvertStringInDouble(xmldoc.Root.Elements(ns + "DOCUMENT_TOTALS").Elements(ns + "Amount_due_for_payment").FirstOrDefault()?.Value);

                // Text fields simply stay null when their element is absent.
                cResult.EigenKundenNr = xmldoc.Root.Elements(ns + "Buyer_reference").FirstOrDefault()?.Value;
                cResult.LieferantName = xmldoc.Root.Elements(ns + "SELLER").Elements(ns + "Seller_name").FirstOrDefault()?.Value;
                cResult.LieferantUStID = xmldoc.Root.Elements(ns + "SELLER").Elements(ns + "Seller_VAT_identifier").FirstOrDefault()?.Value;
                cResult.LieferantAdresse1 = xmldoc.Root.Elements(ns + "SELLER").Elements(ns + "SELLER_POSTAL_ADDRESS").Elements(ns + "Seller_address_line_1").FirstOrDefault()?.Value;
                cResult.LieferantAdresse2 = xmldoc.Root.Elements(ns + "SELLER").Elements(ns + "SELLER_POSTAL_ADDRESS").Elements(ns + "Seller_address_line_2").FirstOrDefault()?.Value;
                cResult.LieferantAdresse3 = xmldoc.Root.Elements(ns + "SELLER").Elements(ns + "SELLER_POSTAL_ADDRESS").Elements(ns + "Seller_address_line_3").FirstOrDefault()?.Value;
                cResult.LieferantPLZ = xmldoc.Root.Elements(ns + "SELLER").Elements(ns + "SELLER_POSTAL_ADDRESS").Elements(ns + "Seller_post_code").FirstOrDefault()?.Value;
                cResult.LieferantOrt = xmldoc.Root.Elements(ns + "SELLER").Elements(ns + "SELLER_POSTAL_ADDRESS").Elements(ns + "Seller_city").FirstOrDefault()?.Value;
                cResult.LieferantTelefon = xmldoc.Root.Elements(ns + "SELLER").Elements(ns + "SELLER_CONTACT").Elements(ns + "Seller_contact_telephone_number").FirstOrDefault()?.Value;
                cResult.LieferantMail = xmldoc.Root.Elements(ns + "SELLER").Elements(ns + "Seller_electronic_address").FirstOrDefault()?.Value;
                cResult.ProjektNr = xmldoc.Root.Elements(ns + "Project_reference").FirstOrDefault()?.Value;




            }
            catch (Exception ex)
            {
                LogManager.GetCurrentClassLogger().Error(ex, MethodBase.GetCurrentMethod().Name);
                cResult.Result = ConvertResult.NotValid;

            }
            return cResult;
        }

        /// <summary>
        /// Chooses the parse culture from the last non-digit character: a dot means invariant
        /// culture, anything else the current culture. Examples: "119.00" has '.' as last non-digit
        /// and gives 119.0; "1.234,56" has ',' and is parsed by the current culture; "100" has no
        /// non-digit, x stays ' ', so the current culture is used too.
        /// </summary>
        private static double ConvertStringInDouble(string value)
        {
            var x = ' ';
            // Scans backwards and stops at the first character that is not a digit; a null value
            // throws here.
            foreach (var r in value.Reverse())
            {
                if (char.IsNumber(r))
                    continue;

                x = r;
                break;
            }
            if (x == '.')
                return double.Parse(value, CultureInfo.InvariantCulture);

            return double.Parse(value);
        }
    }
}
