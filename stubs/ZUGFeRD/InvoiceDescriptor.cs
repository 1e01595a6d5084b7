// Stand-in for the ZUGFeRD-csharp library (s2industries.ZUGFeRD), not served by any registry reached here: loads an e-invoice
// in the UN/CEFACT Cross Industry Invoice syntax (ZUGFeRD 2.x / Factur-X / XRechnung CII), adds additional referenced documents
// (BG-24: id, type, name, reference type, embedded file) and saves it with the guideline of the chosen profile. The invoice's
// other content is kept as it was read; UBL invoices are not read.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace s2industries.ZUGFeRD
{
    public enum ZUGFeRDVersion { Version1, Version20, Version23 }
    public enum Profile { Minimum, BasicWL, Basic, Comfort, Extended, XRechnung1, XRechnung }
    public enum ZUGFeRDFormats { UNDEFINED, CII, UBL }

    /// <summary>UNTDID 1001 codes of an additional document: 50 tender or lot, 130 invoiced object, 916 supporting document.</summary>
    public enum AdditionalReferencedDocumentTypeCode { Unknown = 0, ReferenceDocument = 50, InvoiceDataSheet = 130, PriceSalesCatalogueResponse = 381, ReferencePaper = 916 }

    /// <summary>UNTDID 1153 reference qualifiers (the usual ones for an invoiced object identifier).</summary>
    public enum ReferenceTypeCodes { AAA, AAB, AAG, AAJ, AAL, AAM, ABT, AFL, AGG, ALQ, AUD, AUV, CT, DL, IV, MG, ON, PK, PL, PO, PP, VN, ZZZ }

    public class InvoiceDescriptor
    {
        private static readonly XNamespace Rsm = "urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100";
        private static readonly XNamespace Ram = "urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100";
        private readonly XDocument _xml;

        private InvoiceDescriptor(XDocument xml) { _xml = xml; }

        public static InvoiceDescriptor Load(string filename)
        {
            var xml = XDocument.Load(filename);
            if (xml.Root?.Name != Rsm + "CrossIndustryInvoice") throw new NotSupportedException("Only Cross Industry Invoice (CII) documents are read: " + filename);
            return new InvoiceDescriptor(xml);
        }

        /// <summary>Adds an AdditionalReferencedDocument to the header trade agreement, in the order the CII schema asks for.</summary>
        public void AddAdditionalReferencedDocument(string id, AdditionalReferencedDocumentTypeCode typeCode, DateTime? issueDateTime = null, string name = null,
            ReferenceTypeCodes? referenceTypeCode = null, byte[] attachmentBinaryObject = null, string filename = null)
        {
            var agreement = _xml.Root.Element(Rsm + "SupplyChainTradeTransaction")?.Element(Ram + "ApplicableHeaderTradeAgreement")
                            ?? throw new InvalidDataException("The invoice has no ApplicableHeaderTradeAgreement.");
            var doc = new XElement(Ram + "AdditionalReferencedDocument",
                new XElement(Ram + "IssuerAssignedID", id),
                new XElement(Ram + "TypeCode", (int)typeCode),
                name == null ? null : new XElement(Ram + "Name", name),
                attachmentBinaryObject == null ? null : new XElement(Ram + "AttachmentBinaryObject", new XAttribute("mimeCode", MimeCode(filename)),
                    new XAttribute("filename", filename ?? ""), Convert.ToBase64String(attachmentBinaryObject)),
                referenceTypeCode == null ? null : new XElement(Ram + "ReferenceTypeCode", referenceTypeCode.ToString()),
                issueDateTime == null ? null : new XElement(Ram + "FormattedIssueDateTime", new XElement(
                    (XNamespace)"urn:un:unece:uncefact:data:standard:QualifiedDataType:100" + "DateTimeString", new XAttribute("format", "102"), issueDateTime.Value.ToString("yyyyMMdd"))));
            var after = new[] { "AdditionalReferencedDocument", "ContractReferencedDocument", "BuyerOrderReferencedDocument", "SellerOrderReferencedDocument",
                                "SellerTaxRepresentativeTradeParty", "BuyerTradeParty", "SellerTradeParty", "BuyerReference" }
                .Select(n => agreement.Elements(Ram + n).LastOrDefault()).FirstOrDefault(e => e != null);
            if (after == null) agreement.AddFirst(doc); else after.AddAfterSelf(doc);
        }

        /// <summary>Writes the invoice (CII) with the guideline identifier of the profile.</summary>
        public void Save(string filename, ZUGFeRDVersion version, Profile profile, ZUGFeRDFormats format)
        {
            if (format == ZUGFeRDFormats.UBL) throw new NotSupportedException("UBL output is not written by this stand-in.");
            var id = _xml.Root.Element(Rsm + "ExchangedDocumentContext")?.Element(Ram + "GuidelineSpecifiedDocumentContextParameter")?.Element(Ram + "ID");
            if (id != null) id.Value = Guideline(profile);
            _xml.Save(filename);
        }

        private static string Guideline(Profile profile)
        {
            switch (profile)
            {
                case Profile.Minimum: return "urn:factur-x.eu:1p0:minimum";
                case Profile.BasicWL: return "urn:factur-x.eu:1p0:basicwl";
                case Profile.Basic: return "urn:cen.eu:en16931:2017#compliant#urn:factur-x.eu:1p0:basic";
                case Profile.Extended: return "urn:cen.eu:en16931:2017#conformant#urn:factur-x.eu:1p0:extended";
                case Profile.XRechnung1:
                case Profile.XRechnung: return "urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0";
                default: return "urn:cen.eu:en16931:2017";
            }
        }

        private static readonly Dictionary<string, string> MimeCodes = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            [".pdf"] = "application/pdf", [".png"] = "image/png", [".jpg"] = "image/jpeg", [".jpeg"] = "image/jpeg", [".csv"] = "text/csv",
            [".xlsx"] = "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet", [".ods"] = "application/vnd.oasis.opendocument.spreadsheet"
        };

        private static string MimeCode(string filename)
            => MimeCodes.TryGetValue(Path.GetExtension(filename ?? ""), out var mime) ? mime : "application/octet-stream";
    }
}
