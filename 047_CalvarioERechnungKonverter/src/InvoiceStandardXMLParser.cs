/*
 * Reads the intermediate XML invoice, which XRechnungKonverter produces from a validated
 * XRechnung, into an EInvoiceValues object. Fields are looked up as direct children of the root in
 * the xrechnung-1 standard namespace. Nested groups such as SELLER are walked one level at a time,
 * and the first match is taken. Amounts go through a separator check so that dot and comma
 * decimals both parse. Failures are logged through the injected ILogger instead of being thrown.
 */
using Microsoft.Extensions.Logging;
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;

namespace Calvario.ERechnungKonverter
{
    public class InvoiceStandardXMLParser
    {
        private readonly ILogger Logger;

        public InvoiceStandardXMLParser( ILogger logger )
        {
            Logger = logger;
        }

        /// <summary>
        /// Returns null only when the file does not exist. Any later failure is logged, and the
        /// object comes back holding whatever fields were set before the exception, so a non-null
        /// result is not necessarily complete.
        /// </summary>
        public EInvoiceValues ReadInvoiceStandardXML( String fileName )
        {
            var inv = new EInvoiceValues();

            try
            {
                if (!File.Exists(fileName))
                {
                    Logger.LogInformation("XRechnung standardfile not found: " + fileName,
                        MethodBase.GetCurrentMethod().Name);
                    return null;
                }

                var doc = XDocument.Load(fileName);
                XNamespace ns = "urn:ce.eu:en16931:2017:xoev-de:kosit:standard:xrechnung-1";
                inv.RechnungsNr = doc.Root.Elements(ns + "Invoice_number").FirstOrDefault()?.Value;
                // DateTime.Parse uses the current culture. A missing date element passes null,
                // which throws and leaves every field after RechnungsNr unset.
                inv.Rechnungsdatum = DateTime.Parse(doc.Root.Elements(ns + "Invoice_issue_date").FirstOrDefault()?.Value);
                var type = doc.Root.Elements(ns + "Invoice_type_code").FirstOrDefault()?.Value;
                // Codes 381 and 384 map to Gutschrift; any other code, including a missing one,
                // maps to Rechnung.
                if (type == "381" || type == "384")
                {
                    inv.Rechnungsart = EInvoiceValues.ArtDerRechnung.Gutschrift;
                }
                else
                {
                    inv.Rechnungsart = EInvoiceValues.ArtDerRechnung.Rechnung;
                }
                // A missing rate leaves Mwst at 0. A missing amount passes null to
                // ConvertStringInDouble, which throws and ends the parse here.
                var mwst = doc.Root.Elements( ns + "VAT_BREAKDOWN" ).Elements( ns + "VAT_category_rate" ).FirstOrDefault()?.Value;
                if( mwst != null )
                    inv.Mwst = ConvertStringInDouble( mwst );
                inv.Rechnungsbetrag = ConvertStringInDouble( doc.Root.Elements( ns + "DOCUMENT_TOTALS" ).Elements( ns + "Amount_due_for_payment" ).FirstOrDefault()?.Value );
                inv.Zahlungsbedingungen = doc.Root.Elements( ns + "Payment_terms" ).FirstOrDefault()?.Value;
                inv.EigenKundenNr = doc.Root.Elements(ns + "Buyer_reference").FirstOrDefault()?.Value;
                // Buyer_reference takes priority, and BUYER/Buyer_identifier is used only when
                // that element is absent. An empty reference element yields "" rather than null,
                // so it is kept.
                if (inv.EigenKundenNr==null)
                {
                    inv.EigenKundenNr = doc.Root.Elements(ns + "BUYER").Elements(ns + "Buyer_identifier")
                        .FirstOrDefault()
                        ?.Value;
                }
                inv.LieferantName = doc.Root.Elements( ns + "SELLER" ).Elements( ns + "Seller_name" ).FirstOrDefault()?.Value;
                inv.LieferantUStID = doc.Root.Elements( ns + "SELLER" ).Elements( ns + "Seller_VAT_identifier" ).FirstOrDefault()?.Value;
                inv.LieferantAdresse1 = doc.Root.Elements( ns + "SELLER" ).Elements( ns + "SELLER_POSTAL_ADDRESS" ).Elements( ns + "Seller_address_line_1" ).FirstOrDefault()?.Value;
                inv.LieferantAdresse2 = doc.Root.Elements( ns + "SELLER" ).Elements( ns + "SELLER_POSTAL_ADDRESS" ).Elements( ns + "Seller_address_line_2" ).FirstOrDefault()?.Value;
                inv.LieferantAdresse3 = doc.Root.Elements( ns + "SELLER" ).Elements( ns + "SELLER_POSTAL_ADDRESS" ).Elements( ns + "Seller_address_line_3" ).FirstOrDefault()?.Value;
                inv.LieferantPLZ = doc.Root.Elements( ns + "SELLER" ).Elements( ns + "SELLER_POSTAL_ADDRESS" ).Elements( ns + "Seller_post_code" ).FirstOrDefault()?.Value;
                inv.LieferantOrt = doc.Root.Elements( ns + "SELLER" ).Elements( ns + "SELLER_POSTAL_ADDRESS" ).Elements( ns + "Seller_city" ).FirstOrDefault()?.Value;
                inv.LieferantTelefon = doc.Root.Elements( ns + "SELLER" ).Elements( ns + "SELLER_CONTACT" ).Elements( ns + "Seller_contact_telephone_number" ).FirstOrDefault()?.Value;
                inv.LieferantMail = doc.Root.Elements( ns + "SELLER" ).Elements( ns + "Seller_electronic_address" ).FirstOrDefault()?.Value;
                inv.ProjektNr = doc.Root.Elements(ns + "Project_reference").FirstOrDefault()?.Value;
            }
            catch( Exception ex )
            {
                Logger.LogError( ex, MethodBase.GetCurrentMethod().Name );
            }

            return inv;
        }

        /// <summary>
        /// Picks the parse culture from the last non-digit character in the string: a dot selects
        /// the invariant culture, anything else the current culture. Example: "1234.50" finds '.'
        /// and parses invariantly to 1234.5. "1.234,50" finds ',' and relies on the current
        /// culture, giving 1234.5 under German settings. "100" has no non-digit, so it also uses
        /// the current culture.
        /// </summary>
        private static double ConvertStringInDouble( string value )
        {
            var sep = ' ';
            foreach( var ch in value.Reverse() )
            {
                if( !char.IsNumber( ch ) )
                {
                    sep = ch;
                    break;
                }
            }
            if( sep == '.' )
                return double.Parse( value , System.Globalization.CultureInfo.InvariantCulture );
            else
                return double.Parse( value );
        }
    }
}
