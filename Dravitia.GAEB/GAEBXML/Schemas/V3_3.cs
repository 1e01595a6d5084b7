// GAEB DA XML 3.3: the schema classes as in Schemas.V3_2.Y2013 (see there) in the namespace of this version, which the
// readers of 069 and 097 name; the phase namespace is http://www.gaeb.de/GAEB_DA_XML/DA{phase}/3.3.
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using Dravitia.GAEB.Extensions;
using Dravitia.GAEB.GAEBXML;

namespace Dravitia.GAEB.GAEBXML.Schemas.V3_3
{
    [XmlRoot("GAEB")]
    public partial class tgGAEB : GAEB_File_XML
    {
        /// <summary>
        /// Neither GAEBInfo nor PrjInfo has a ShouldSerialize method; XmlSerializer leaves either
        /// one out only when it is null.
        /// </summary>
        public tgGAEBInfo GAEBInfo { get; set; }
        public tgPrjInfo PrjInfo { get; set; }
        /// <summary>
        /// Without an initializer AddText stays null after reading a file that has no AddText, so
        /// walking it needs a null check.
        /// </summary>
        [XmlElement("AddText")]
        public List<tgAddText> AddText { get; set; }
        /// <summary>
        /// Award and QtyDeterm are alternative payloads; when both are set, DataPhase favours
        /// QtyDeterm and reports 31.
        /// </summary>
        public tgAward Award { get; set; }
        public tgQtyDetermination QtyDeterm { get; set; }

        /// <summary>
        /// These methods let XmlSerializer skip AddText when null or empty and skip Award or
        /// QtyDeterm when null.
        /// </summary>
        public bool ShouldSerializeAddText() => AddText != null && AddText.Count > 0;
        public bool ShouldSerializeAward() => Award != null;
        public bool ShouldSerializeQtyDeterm() => QtyDeterm != null;

        /// <summary>
        /// Gives the fixed "31" whenever QtyDeterm exists, ignoring QtyDeterm.DP; otherwise the XML
        /// text of Award.DP, such as "85" for Item85, and an empty string with no payload.
        /// </summary>
        public override string DataPhase => QtyDeterm != null ? "31" : Award != null ? Award.DP.ToXmlValue() : string.Empty;
        /// <summary>
        /// TryParse turns "85" into 85 and the cast happens only if GaebExchangePhase defines 85;
        /// an empty DataPhase fails parsing and gives Unknown.
        /// </summary>
        public override GaebExchangePhase ExchangePhase => int.TryParse(DataPhase, out var dp) && Enum.IsDefined(typeof(GaebExchangePhase), dp) ? (GaebExchangePhase)dp : GaebExchangePhase.Unknown;
        /// <summary>
        /// With GAEBInfo null the null-conditional operators give " - " instead of throwing.
        /// </summary>
        public override string DetailedVersion => $"{GAEBInfo?.Version} - {GAEBInfo?.VersDate}";
        /// <summary>
        /// A constant for this class, independent of the Version text inside GAEBInfo.
        /// </summary>
        public override string NamespaceVersion => "3.3";
    }

    public class tgGAEBInfo
    {
        /// <summary>
        /// Both version strings are kept as read, with no parsing, and serve only DetailedVersion.
        /// </summary>
        public string Version { get; set; }
        public string VersDate { get; set; }
        /// <summary>
        /// Only the calendar date is written for DataType "date"; lacking a Specified flag, an
        /// unset Date goes out as 0001-01-01.
        /// </summary>
        [XmlElement(DataType = "date")]
        public DateTime Date { get; set; }
        /// <summary>
        /// Only the time of day is written and read for DataType "time"; the date part carries no
        /// meaning.
        /// </summary>
        [XmlElement(DataType = "time")]
        public DateTime Time { get; set; }
        public string ProgSystem { get; set; }
        public string ProgName { get; set; }
    }

    public class tgPrjInfo
    {
        public string NamePrj { get; set; }
        public string LblPrj { get; set; }
    }

    public class tgAddText
    {
        /// <summary>
        /// Each child element of AddText is kept as an XmlElement node; with no XmlText member,
        /// loose text directly inside AddText is lost.
        /// </summary>
        [XmlAnyElement]
        public XmlElement[] Any { get; set; }
    }

    /// <summary>
    /// ToXmlValue strips the first four characters of the member name, so every member has to keep
    /// the form "Item" plus phase number.
    /// </summary>
    public enum tgDP
    {
        /// <summary>
        /// These XmlEnum texts are the only DP values accepted on read; any other value makes
        /// XmlSerializer reject the file.
        /// </summary>
        [XmlEnum("31")] Item31,
        [XmlEnum("80")] Item80,
        [XmlEnum("81")] Item81,
        [XmlEnum("82")] Item82,
        [XmlEnum("83")] Item83,
        [XmlEnum("84")] Item84,
        [XmlEnum("85")] Item85,
        [XmlEnum("86")] Item86,
    }

    public static class tgDPExtensions
    {
        /// <summary>
        /// "Item86".Substring(4) gives "86", matching the XmlEnum text of that member; only named
        /// members give a phase string.
        /// </summary>
        public static string ToXmlValue(this tgDP dp) => dp.ToString().Substring(4);
    }

    public class tgAddress
    {
        public string Name1 { get; set; }
        public string Street { get; set; }
        public string PCode { get; set; }
        public string City { get; set; }
        public string Country { get; set; }
        public string Contact { get; set; }
        public string Phone { get; set; }
        public string Email { get; set; }

        /// <summary>
        /// Only these four fields skip null values explicitly; an empty string is still written as
        /// an empty element, and the remaining fields are left out by default when null.
        /// </summary>
        public bool ShouldSerializeName1() => Name1 != null;
        public bool ShouldSerializeStreet() => Street != null;
        public bool ShouldSerializePCode() => PCode != null;
        public bool ShouldSerializeCity() => City != null;
    }

    /// <summary>
    /// tgCTR and tgOWN have the same shape; the CTR and OWN element names come from the property
    /// names that hold them.
    /// </summary>
    public class tgCTR
    {
        public tgAddress Address { get; set; }
        public bool ShouldSerializeAddress() => Address != null;
    }

    public class tgOWN
    {
        public tgAddress Address { get; set; }
        public bool ShouldSerializeAddress() => Address != null;
    }

    /// <summary>
    /// An unlisted CtlgType text fails deserialization, so each accepted catalogue kind needs a
    /// member with its exact XmlEnum text.
    /// </summary>
    public enum tgCtlgType
    {
        /// <summary>
        /// The edition is part of this text; another edition of the standard does not match.
        /// </summary>
        [XmlEnum("DIN 276-1 2008-12")] DIN276,
        [XmlEnum("locality")] Locality,
        [XmlEnum("work category")] WorkCategory,
        [XmlEnum("project data bank")] ProjectDataBank,
        [XmlEnum("manual")] Manual,
        [XmlEnum("supplier")] Supplier,
        [XmlEnum("order")] Order,
        [XmlEnum("inquiry")] Inquiry,
        [XmlEnum("bid")] Bid,
        [XmlEnum("award")] Award,
        [XmlEnum("bill invite")] BillInvite,
        [XmlEnum("miscellaneous")] Miscellaneous,
    }

    public class tgCtlg
    {
        /// <summary>
        /// tgCtlgAssign refers to a catalogue by this CtlgID string; no code here checks that the
        /// referenced catalogue exists.
        /// </summary>
        public string CtlgID { get; set; }
        public tgCtlgType CtlgType { get; set; }
        public string CtlgName { get; set; }
    }

    public class tgCtlgAssign
    {
        public string CtlgID { get; set; }
        public string CtlgCode { get; set; }
    }

    /// <summary>
    /// Member names are the XML text here, so a rename changes what is written and accepted.
    /// </summary>
    public enum tgBoQBkdnType
    {
        Lot,
        BoQLevel,
        Item,
        Index,
    }

    public class tgBoQBkdn
    {
        public tgBoQBkdnType Type { get; set; }
        public string LblBoQBkdn { get; set; }
        /// <summary>
        /// Length is an int with no Specified flag and is always written, 0 when unset.
        /// </summary>
        public int Length { get; set; }
        public string Num { get; set; }
    }

    /// <summary>
    /// Text of a description or label: the formatted paragraphs (p, span) as they stand in the file.
    /// </summary>
    public class tgFText
    {
        /// <summary>
        /// Holding text nodes and elements in one XmlNode array keeps mixed content such as p and
        /// span in document order, unchanged between read and write.
        /// </summary>
        [XmlText]
        [XmlAnyElement]
        public XmlNode[] Any { get; set; }
    }

    public class tgOutlineText
    {
        public tgOutlTxt OutlTxt { get; set; }
    }

    public class tgOutlTxt
    {
        public tgFText TextOutlTxt { get; set; }
    }

    public class tgCompleteText
    {
        /// <summary>
        /// A reader finds the detail text at DetailTxt.Text and the outline text at
        /// OutlineText.OutlTxt.TextOutlTxt, both as tgFText.
        /// </summary>
        public tgDetailTxt DetailTxt { get; set; }
        public tgOutlineText OutlineText { get; set; }
        public bool ShouldSerializeDetailTxt() => DetailTxt != null;
    }

    public class tgDetailTxt
    {
        public tgFText Text { get; set; }
    }

    public class tgDescription
    {
        /// <summary>
        /// A null ID attribute is not written.
        /// </summary>
        [XmlAttribute]
        public string ID { get; set; }
        public tgCompleteText CompleteText { get; set; }
        /// <summary>
        /// Number of the standard text (StLB) the description is taken from.
        /// </summary>
        public string StLNo { get; set; }

        /// <summary>
        /// An empty StLNo is omitted on write, not written as an empty element.
        /// </summary>
        public bool ShouldSerializeStLNo() => !string.IsNullOrEmpty(StLNo);

        /// <summary>
        /// The description as XML (element Description, no namespace), as the text readers take it.
        /// </summary>
        public string Serialize() => this.SerializeToXml("Description");
    }

    public class tgRemark
    {
        [XmlAttribute]
        public string ID { get; set; }
        /// <summary>
        /// GUID is skipped when empty; CONo has no such method and is skipped only when null.
        /// </summary>
        public string GUID { get; set; }
        public string CONo { get; set; }
        public tgDescription Description { get; set; }

        /// <summary>
        /// An empty ID attribute is dropped, not written as ID="".
        /// </summary>
        public bool ShouldSerializeID() => !string.IsNullOrEmpty(ID);
        public bool ShouldSerializeGUID() => !string.IsNullOrEmpty(GUID);
        public bool ShouldSerializeDescription() => Description != null;
    }

    public class tgPerfDescr
    {
        [XmlAttribute]
        public string ID { get; set; }
        public string GUID { get; set; }
        public string CONo { get; set; }
        public string PerfNo { get; set; }
        public string PerfLbl { get; set; }
        [XmlElement("Description")]
        public List<tgDescription> Description { get; set; } = new List<tgDescription>();

        public bool ShouldSerializeID() => !string.IsNullOrEmpty(ID);
        public bool ShouldSerializeGUID() => !string.IsNullOrEmpty(GUID);
    }

    /// <summary>
    /// An article of a trade order (DA 93-97): article number, quantity, unit, price and description.
    /// </summary>
    public class tgOrderItem
    {
        [XmlAttribute]
        public string ID { get; set; }
        public string ArtNo { get; set; }
        /// <summary>
        /// Qty and UP have no Specified flags and are written even when 0.
        /// </summary>
        public decimal Qty { get; set; }
        public string QU { get; set; }
        public decimal UP { get; set; }
        public tgDescription Description { get; set; }
    }

    /// <summary>
    /// Reference of a repetition item to the item whose description it repeats.
    /// </summary>
    public class tgRefRNo
    {
        /// <summary>
        /// IDRef names the ID of the item whose text is repeated; the code that reads the tree has
        /// to resolve it.
        /// </summary>
        [XmlAttribute]
        public string IDRef { get; set; }
    }

    public class tgAward
    {
        /// <summary>
        /// DP is always written; unset it writes as "31", the first member.
        /// </summary>
        public tgDP DP { get; set; }
        public tgOWN OWN { get; set; }
        public tgCTR CTR { get; set; }
        /// <summary>
        /// With no ShouldSerialize method, a null BoQ is still left out by XmlSerializer by
        /// default.
        /// </summary>
        public tgBoQ BoQ { get; set; }

        public bool ShouldSerializeOWN() => OWN != null;
        public bool ShouldSerializeCTR() => CTR != null;
    }

    public class tgBoQInfo
    {
        public string Name { get; set; }
        public tgFText LblTx { get; set; }
        [XmlElement("BoQBkdn")]
        public List<tgBoQBkdn> BoQBkdn { get; set; } = new List<tgBoQBkdn>();
        [XmlElement("Ctlg")]
        public List<tgCtlg> Ctlg { get; set; } = new List<tgCtlg>();

        public bool ShouldSerializeBoQBkdn() => BoQBkdn != null && BoQBkdn.Count > 0;
        public bool ShouldSerializeCtlg() => Ctlg != null && Ctlg.Count > 0;
    }

    public class tgBoQ
    {
        [XmlAttribute]
        public string ID { get; set; }
        public tgBoQInfo BoQInfo { get; set; }
        public tgBoQBody BoQBody { get; set; }
    }

    public class tgBoQBody
    {
        /// <summary>
        /// The element name decides the type on read (BoQCtgy gives tgBoQCtgy, Itemlist gives
        /// tgItemlist) and the runtime type decides the name on write; any other type in the list
        /// throws during serialization.
        /// </summary>
        [XmlElement("BoQCtgy", typeof(tgBoQCtgy))]
        [XmlElement("Itemlist", typeof(tgItemlist))]
        public List<object> Items { get; set; } = new List<object>();

        public bool ShouldSerializeItems() => Items != null && Items.Count > 0;
    }

    public class tgBoQCtgy
    {
        [XmlAttribute]
        public string ID { get; set; }
        [XmlAttribute]
        public string RNoPart { get; set; }
        public tgFText LblTx { get; set; }
        [XmlElement("CtlgAssign")]
        public List<tgCtlgAssign> CtlgAssign { get; set; }
        /// <summary>
        /// Through this nested body categories can contain categories or item lists to any depth,
        /// so readers recurse.
        /// </summary>
        public tgBoQBody BoQBody { get; set; }

        public bool ShouldSerializeRNoPart() => !string.IsNullOrEmpty(RNoPart);
        public bool ShouldSerializeCtlgAssign() => CtlgAssign != null && CtlgAssign.Count > 0;
        public bool ShouldSerializeBoQBody() => BoQBody != null;
    }

    public class tgItemlist
    {
        /// <summary>
        /// The five kinds share one list in file order; callers tell them apart by type tests such
        /// as "is tgRemark".
        /// </summary>
        [XmlElement("Item", typeof(tgItem))]
        [XmlElement("MarkupItem", typeof(tgMarkupItem))]
        [XmlElement("Remark", typeof(tgRemark))]
        [XmlElement("PerfDescr", typeof(tgPerfDescr))]
        [XmlElement("OrderItem", typeof(tgOrderItem))]
        public List<object> Items { get; set; } = new List<object>();

        public bool ShouldSerializeItems() => Items != null && Items.Count > 0;
    }

    public class tgItem
    {
        [XmlAttribute]
        public string ID { get; set; }
        [XmlAttribute]
        public string RNoPart { get; set; }
        [XmlAttribute]
        public string RNoIndex { get; set; }
        /// <summary>
        /// Qty is written in every case, even as 0, since it has no Specified flag.
        /// </summary>
        public decimal Qty { get; set; }
        public string QU { get; set; }
        public decimal UP { get; set; }
        public decimal IT { get; set; }
        public string GUID { get; set; }
        public string CONo { get; set; }
        public tgRefRNo RefRNo { get; set; }
        public tgDescription Description { get; set; }

        /// <summary>
        /// UP is written only while UPSpecified is true; on read XmlSerializer sets the flag when a
        /// UP element exists, so assigning UP without the flag drops the price from the output.
        /// </summary>
        [XmlIgnore]
        public bool UPSpecified { get; set; }
        /// <summary>
        /// ITSpecified plays the same role for IT, separating a total of 0 from an absent total.
        /// </summary>
        [XmlIgnore]
        public bool ITSpecified { get; set; }
        public bool ShouldSerializeRNoIndex() => !string.IsNullOrEmpty(RNoIndex);
        /// <summary>
        /// A null or empty QU is omitted.
        /// </summary>
        public bool ShouldSerializeQU() => !string.IsNullOrEmpty(QU);
    }

    public class tgMarkupItem
    {
        [XmlAttribute]
        public string ID { get; set; }
        [XmlAttribute]
        public string RNoPart { get; set; }
        [XmlAttribute]
        public string RNoIndex { get; set; }
        /// <summary>
        /// Markup items carry Qty and QU only, without UP or IT; Qty is always written.
        /// </summary>
        public decimal Qty { get; set; }
        public string QU { get; set; }
        public tgDescription Description { get; set; }

        public bool ShouldSerializeRNoIndex() => !string.IsNullOrEmpty(RNoIndex);
    }

    public class tgQtyDetermination
    {
        /// <summary>
        /// The root's DataPhase never reads this DP; a present QtyDeterm is always reported as
        /// "31".
        /// </summary>
        public tgDP DP { get; set; }
        public tgQtyDetermInfo QtyDetermInfo { get; set; }
        public tgOWN OWN { get; set; }
        public tgCTR CTR { get; set; }
        public tgBoQQD BoQ { get; set; }

        public bool ShouldSerializeQtyDetermInfo() => QtyDetermInfo != null;
        public bool ShouldSerializeOWN() => OWN != null;
        public bool ShouldSerializeCTR() => CTR != null;
        public bool ShouldSerializeBoQ() => BoQ != null;
    }

    /// <summary>
    /// These member names are written as the XML text.
    /// </summary>
    public enum tgQtyDetermInfoMethodDescription
    {
        REB23003,
        REB23004,
        OENORM,
        Other,
    }

    public class tgQtyDetermInfo
    {
        public tgQtyDetermInfoMethodDescription MethodDescription { get; set; }
        public string OrdDescr { get; set; }
        public string ProjDescr { get; set; }
        [XmlElement(DataType = "date")]
        public DateTime ServiceProvisionStartDate { get; set; }
        /// <summary>
        /// The start date is written only while this flag is true, and after reading the flag shows
        /// whether the element was present; the end date follows the same rule.
        /// </summary>
        [XmlIgnore]
        public bool ServiceProvisionStartDateSpecified { get; set; }
        [XmlElement(DataType = "date")]
        public DateTime ServiceProvisionEndDate { get; set; }
        [XmlIgnore]
        public bool ServiceProvisionEndDateSpecified { get; set; }
    }

    /// <summary>
    /// This quantity tree holds BoQBkdn and Ctlg directly instead of inside a BoQInfo element.
    /// </summary>
    public class tgBoQQD
    {
        [XmlAttribute]
        public string ID { get; set; }
        [XmlElement("BoQBkdn")]
        public List<tgBoQBkdn> BoQBkdn { get; set; } = new List<tgBoQBkdn>();
        [XmlElement("Ctlg")]
        public List<tgCtlg> Ctlg { get; set; } = new List<tgCtlg>();
        public tgBoQBodyQD BoQBody { get; set; }

        public bool ShouldSerializeBoQBkdn() => BoQBkdn != null && BoQBkdn.Count > 0;
        public bool ShouldSerializeCtlg() => Ctlg != null && Ctlg.Count > 0;
        public bool ShouldSerializeBoQBody() => BoQBody != null;
    }

    public class tgBoQBodyQD
    {
        /// <summary>
        /// This choice maps to the QD types only, so award types cannot appear in a quantity tree.
        /// </summary>
        [XmlElement("BoQCtgy", typeof(tgBoQCtgyQD))]
        [XmlElement("Itemlist", typeof(tgItemlistQD))]
        public List<object> Items { get; set; } = new List<object>();

        public bool ShouldSerializeItems() => Items != null && Items.Count > 0;
    }

    public class tgBoQCtgyQD
    {
        [XmlAttribute]
        public string ID { get; set; }
        [XmlAttribute]
        public string RNoPart { get; set; }
        [XmlElement("CtlgAssign")]
        public List<tgCtlgAssign> CtlgAssign { get; set; }
        public tgBoQBodyQD BoQBody { get; set; }

        public bool ShouldSerializeRNoPart() => !string.IsNullOrEmpty(RNoPart);
        public bool ShouldSerializeCtlgAssign() => CtlgAssign != null && CtlgAssign.Count > 0;
        public bool ShouldSerializeBoQBody() => BoQBody != null;
    }

    public class tgItemlistQD
    {
        /// <summary>
        /// Only Item elements are mapped here; an empty list is not written.
        /// </summary>
        [XmlElement("Item")]
        public List<tgItemQD> Item { get; set; } = new List<tgItemQD>();

        public bool ShouldSerializeItem() => Item != null && Item.Count > 0;
    }

    public class tgItemQD
    {
        [XmlAttribute]
        public string ID { get; set; }
        [XmlAttribute]
        public string RNoPart { get; set; }
        [XmlAttribute]
        public string RNoIndex { get; set; }
        public tgQtyDeterm QtyDeterm { get; set; }

        public bool ShouldSerializeRNoPart() => !string.IsNullOrEmpty(RNoPart);
        public bool ShouldSerializeRNoIndex() => !string.IsNullOrEmpty(RNoIndex);
        public bool ShouldSerializeQtyDeterm() => QtyDeterm != null;
    }

    public class tgQtyDeterm
    {
        /// <summary>
        /// Qty is always written; the QDetermItem rows keep their file order.
        /// </summary>
        public decimal Qty { get; set; }
        [XmlElement("QDetermItem")]
        public List<tgQDetermItem> QDetermItem { get; set; } = new List<tgQDetermItem>();

        public bool ShouldSerializeQDetermItem() => QDetermItem != null && QDetermItem.Count > 0;
    }

    public class tgQDetermItem
    {
        public tgQDetermItemQTakeoff QTakeoff { get; set; }
        public string BvbsExplanation { get; set; }

        public bool ShouldSerializeQTakeoff() => QTakeoff != null;
        /// <summary>
        /// An empty BvbsExplanation is omitted rather than written empty.
        /// </summary>
        public bool ShouldSerializeBvbsExplanation() => !string.IsNullOrEmpty(BvbsExplanation);
    }

    public class tgQDetermItemQTakeoff
    {
        public string Row { get; set; }

        /// <summary>
        /// Row is omitted only when null; an empty string still produces an empty element.
        /// </summary>
        public bool ShouldSerializeRow() => Row != null;
    }
}
