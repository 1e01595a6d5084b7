/*
 * Builds a GAEB XML 3.2 award object tree from a project that holds exactly one service
 * specification, and builds the 3.3 tree by serializing that result and reading it back through
 * the 3.3 schema types. Create fills the header, the project data, the item number tiers, the
 * catalogues and the parties, then walks the elements recursively. GetBody gathers consecutive
 * positions, note texts and execution descriptions into item lists, and GetGroup recurses one
 * level deeper for each group. The depth tells GetGroup and GetItem how many leading identifiers
 * of an item number belong to enclosing groups and are skipped. The optional plugin is called
 * before and after each element is filled, and Create sets _schema before any body is built.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Converter.ToGAEB.GAEBXML;
using Dravitia.AVA.Interfaces;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013;

namespace Dravitia.AVA.Converter.ToGaebAva
{
    /// <summary>
    /// Writes the one service specification of a project as a GAEB XML 3.2 award file (DA 80–86): project data, the
    /// parties, the item number schema (BoQBkdn), catalogues and the groups and positions with quantity, unit, texts and,
    /// from the offer on, prices. GAEB XML 3.3 has the same structure and is taken from the 3.2 file.
    /// </summary>
    public class ToGAEBXML_3_2
    {
        private readonly Project _project;
        private readonly IConverterPlugin _plugin;
        private readonly GAEBTargetExchangePhase _phase;
        private readonly string _brandingText;
        private readonly string _programName;
        private readonly DateTime _creationDate;
        /// <summary>
        /// Set by Create from the project information and read by GetItem to decide whether a
        /// trailing identifier is an index; it may stay null, and then no index is split off.
        /// </summary>
        private ItemNumberSchema _schema;

        public ToGAEBXML_3_2(Project project, IConverterPlugin plugin, GAEBTargetExchangePhase phase, string brandingText, string programName, DateTime creationDate)
        {
            _project = project ?? throw new ArgumentNullException(nameof(project));
            // No null check here, so a null plugin is accepted; every hook call below goes through
            // ?. and is then skipped.
            _plugin = plugin;
            _phase = phase;
            _brandingText = brandingText;
            _programName = programName;
            _creationDate = creationDate;
        }

        /// <summary>
        /// Unit and total prices are written only in the offer, side offer and grant phases; in
        /// other phases GetItem leaves UP, IT and their Specified flags untouched.
        /// </summary>
        private bool WithPrices => _phase == GAEBTargetExchangePhase.Offer || _phase == GAEBTargetExchangePhase.SideOffer || _phase == GAEBTargetExchangePhase.Grant;

        public tgGAEB Create()
        {
            // Zero or several specifications are rejected; GetGroup also relies on index 0 being
            // the only specification when it resolves catalogue ids.
            if (_project.ServiceSpecifications.Count != 1)
            {
                throw new ArgumentException("The project must have exactly one service specification", nameof(_project));
            }
            var serviceSpecification = _project.ServiceSpecifications[0];
            _schema = _project.ProjectInformation.ItemNumberSchema;
            // Date receives the creation time with its time of day cut off, while Time receives
            // the full value.
            var gaeb = new tgGAEB
            {
                GAEBInfo = new tgGAEBInfo { Version = "3.2", VersDate = "2013-10", Date = _creationDate.Date, Time = _creationDate, ProgSystem = _brandingText, ProgName = _programName },
                PrjInfo = new tgPrjInfo { NamePrj = _project.ProjectInformation.Name, LblPrj = _project.ProjectInformation.DescriptionShort },
            };
            // At this point the plugin sees only the header and the project info, because Award is
            // not yet assigned.
            _plugin?.HandleConversionStart(_project, gaeb);

            // LblTx is built only when a description exists; GetText would otherwise turn null
            // into one empty paragraph.
            var boqInfo = new tgBoQInfo { Name = serviceSpecification.Name, LblTx = serviceSpecification.Description == null ? null : GetText(serviceSpecification.Description) };
            // Without a schema no BoQBkdn entries are written. Each tier becomes one breakdown
            // level, e.g. a numeric Position tier of length 4 gives Type Item, Length 4, Num
            // "Yes".
            foreach (var tier in _schema?.Tiers ?? Enumerable.Empty<ItemNumberSchemaTier>())
            {
                boqInfo.BoQBkdn.Add(new tgBoQBkdn { Type = GetBkdnType(tier.TierType), Length = tier.Length, Num = tier.Type == ItemNumberType.Alphanumeric ? "No" : "Yes" });
            }
            foreach (var catalogue in serviceSpecification.ProjectCatalogues)
            {
                // A catalogue without a GAEB XML id gets one built from its Id, e.g. Id 7 gives
                // "ID_7"; GetGroup builds the same fallback, so its assignments still match.
                boqInfo.Ctlg.Add(new tgCtlg { CtlgID = catalogue.GaebXmlId ?? $"ID_{catalogue.Id}", CtlgName = catalogue.Name, CtlgType = GetCatalogueType(catalogue.CatalogueType) });
            }
            // DP is the tgDP member whose integer value lies as many steps after Item80 as the
            // phase's integer value, e.g. phase value 3 gives the member three steps later. OWN
            // and CTR are null only when GetParty returns null, which happens when the party is
            // null. The body starts at depth 0, so top-level elements keep their whole item
            // number.
            gaeb.Award = new tgAward
            {
                DP = (tgDP)((int)tgDP.Item80 + (int)_phase),
                OWN = GetParty(_project.ProjectInformation.Buyer) is tgAddress own ? new tgOWN { Address = own } : null,
                CTR = GetParty(serviceSpecification.Bidder) is tgAddress ctr ? new tgCTR { Address = ctr } : null,
                BoQ = new tgBoQ { ID = serviceSpecification.GetGaebXmlId(), BoQInfo = boqInfo, BoQBody = GetBody(serviceSpecification.Elements, 0) },
            };
            // Runs after Award is attached, so the plugin sees the complete tree before it is
            // returned.
            _plugin?.HandleConversionEnd(_project, gaeb);
            return gaeb;
        }

        /// <summary>
        /// The same file as GAEB XML 3.3 (2019-05).
        /// </summary>
        public Dravitia.GAEB.GAEBXML.Schemas.V3_3.tgGAEB CreateV3_3()
        {
            var gaeb = Create();
            // The version fields are changed on the 3.2 object before it is serialized, so the 3.3
            // copy carries them; the plugin hooks are not called again for 3.3.
            gaeb.GAEBInfo.Version = "3.3";
            gaeb.GAEBInfo.VersDate = "2019-05";
            using (var stream = new MemoryStream())
            {
                // The 3.3 tree is rebuilt by writing the 3.2 tree into memory as XML and reading
                // that XML back with a serializer for the 3.3 types.
                new XmlSerializer(typeof(tgGAEB)).Serialize(stream, gaeb);
                // Rewinds the stream; without this, Deserialize would start reading at the end of
                // the XML just written.
                stream.Position = 0;
                return (Dravitia.GAEB.GAEBXML.Schemas.V3_3.tgGAEB)new XmlSerializer(typeof(Dravitia.GAEB.GAEBXML.Schemas.V3_3.tgGAEB)).Deserialize(stream);
            }
        }

        /// <summary>
        /// Keeps document order. Consecutive positions, note texts and execution descriptions share
        /// one item list, and a group ends that list. For example, position, position, group, note
        /// text gives an item list with 2 items, then the group, then an item list with 1 remark.
        /// Elements of other types are skipped, and an empty sequence gives an empty body.
        /// </summary>
        private tgBoQBody GetBody(IEnumerable<IElement> elements, int depth)
        {
            var body = new tgBoQBody();
            tgItemlist itemList = null;
            foreach (var element in elements)
            {
                switch (element)
                {
                    case ServiceSpecificationGroup group:
                        // Clearing the list makes the next non-group element open a new item list
                        // after this group instead of joining the earlier one.
                        itemList = null;
                        body.Items.Add(GetGroup(group, depth));
                        break;
                    case Position position:
                        if (itemList == null)
                        {
                            itemList = new tgItemlist();
                            body.Items.Add(itemList);
                        }
                        itemList.Items.Add(GetItem(position, depth));
                        break;
                    case NoteText noteText:
                        if (itemList == null)
                        {
                            itemList = new tgItemlist();
                            body.Items.Add(itemList);
                        }
                        itemList.Items.Add(GetRemark(noteText));
                        break;
                    case ExecutionDescription executionDescription:
                        if (itemList == null)
                        {
                            itemList = new tgItemlist();
                            body.Items.Add(itemList);
                        }
                        itemList.Items.Add(GetPerformanceDescription(executionDescription));
                        break;
                }
            }
            return body;
        }

        private tgBoQCtgy GetGroup(ServiceSpecificationGroup group, int depth)
        {
            // LblTx is built even when the short text is null, which then gives one empty
            // paragraph.
            var gaebGroup = new tgBoQCtgy { ID = group.GetGaebXmlId(), LblTx = GetText(group.ShortText) };
            // The start hook sees the ID and the label, but not yet the number, the catalogue
            // assignments or the body.
            _plugin?.HandleGroupStart(group, gaebGroup);
            // Identifiers of enclosing groups are dropped, e.g. at depth 1 the item number 01.02
            // gives RNoPart "02"; any further remaining identifiers are joined with dots.
            gaebGroup.RNoPart = string.Join(".", GetIdentifiers(group.ItemNumber).Skip(depth));
            var catalogueReferences = group.CatalogueReferences.Select(reference => new tgCtlgAssign
            {
                CtlgID = _project.ServiceSpecifications[0].ProjectCatalogues.FirstOrDefault(c => c.Id == reference.CatalogueReferenceId)?.GaebXmlId ?? $"ID_{reference.CatalogueReferenceId}",
                CtlgCode = reference.CatalogueReferenceKey
            }).ToList();
            // With no references, CtlgAssign stays null rather than holding an empty list.
            gaebGroup.CtlgAssign = catalogueReferences.Count > 0 ? catalogueReferences : null;
            // Children are one level deeper, so their item numbers lose one more leading
            // identifier.
            gaebGroup.BoQBody = GetBody(group.Elements, depth + 1);
            _plugin?.HandleGroupEnd(group, gaebGroup);
            return gaebGroup;
        }

        private tgItem GetItem(Position position, int depth)
        {
            var item = new tgItem { ID = position.GetGaebXmlId() };
            _plugin?.HandlePositionStart(position, item);
            var parts = GetIdentifiers(position.ItemNumber).Skip(depth).ToList();
            // When the schema has an Index tier and more than one identifier remains, the last one
            // becomes RNoIndex. For example, at depth 2 the number 01.02.0010.A leaves 0010 and A,
            // which gives RNoPart "0010" and RNoIndex "A". A single remaining identifier is never
            // taken as an index.
            if (parts.Count > 1 && _schema?.Tiers.Any(t => t.TierType == ItemNumberSchemaTierType.Index) == true)
            {
                item.RNoIndex = parts.Last();
                parts.RemoveAt(parts.Count - 1);
            }
            item.RNoPart = string.Join(".", parts);
            item.Qty = position.Quantity;
            item.QU = position.UnitTag;
            if (WithPrices)
            {
                item.UP = position.UnitPrice;
                item.IT = position.TotalPrice;
                // The Specified flags make the XmlSerializer write UP and IT; without them the
                // values set above would be left out of the output.
                item.UPSpecified = item.ITSpecified = true;
            }
            item.CONo = position.AddendumNumber;
            item.Description = GetDescription(position.ShortText, position.LongText, position.HtmlLongText);
            _plugin?.HandlePositionEnd(position, item);
            return item;
        }

        private tgRemark GetRemark(NoteText noteText)
        {
            // CONo is set before the start hook, so the plugin already sees the addendum number.
            var remark = new tgRemark { ID = noteText.GetGaebXmlId(), CONo = noteText.AddendumNumber };
            _plugin?.HandleNoteTextStart(noteText, remark);
            remark.Description = GetDescription(noteText.ShortText, noteText.LongText, noteText.HtmlLongText);
            _plugin?.HandleNoteTextEnd(noteText, remark);
            return remark;
        }

        private tgPerfDescr GetPerformanceDescription(ExecutionDescription executionDescription)
        {
            var performanceDescription = new tgPerfDescr { ID = executionDescription.GetGaebXmlId(), PerfNo = executionDescription.Identifier, PerfLbl = executionDescription.Label, CONo = executionDescription.AddendumNumber };
            _plugin?.HandleExecutionDescriptionStart(executionDescription, performanceDescription);
            // Each block becomes one description entry, in block order.
            performanceDescription.Description = executionDescription.Blocks.Select(block => GetDescription(block.ShortText, block.LongText, block.HtmlLongText)).ToList();
            _plugin?.HandleExecutionDescriptionEnd(executionDescription, performanceDescription);
            return performanceDescription;
        }

        /// <summary>
        /// Short text as outline text; the HTML long text (paragraphs as the import reads them), else the plain long
        /// text, as detail text.
        /// </summary>
        private static tgDescription GetDescription(string shortText, string longText, string htmlLongText)
        {
            tgFText detail = null;
            if (!string.IsNullOrWhiteSpace(htmlLongText))
            {
                try
                {
                    var html = new XmlDocument();
                    // Wrapping the fragment in a root element lets several top-level paragraphs
                    // parse as one document. Only the element children of that root are kept, so
                    // bare text between them is dropped.
                    html.LoadXml("<Text>" + htmlLongText + "</Text>");
                    detail = new tgFText { Any = html.DocumentElement.ChildNodes.OfType<XmlElement>().ToArray() };
                }
                catch (XmlException)
                {
                    detail = null;
                }
            }
            // Reached when there is no HTML long text or it could not be parsed. With neither
            // text, DetailTxt stays null, while the outline text is always written, even for an
            // empty short text.
            if (detail == null && !string.IsNullOrWhiteSpace(longText))
            {
                detail = GetText(longText);
            }
            return new tgDescription
            {
                CompleteText = new tgCompleteText
                {
                    OutlineText = new tgOutlineText { OutlTxt = new tgOutlTxt { TextOutlTxt = GetText(shortText) } },
                    DetailTxt = detail == null ? null : new tgDetailTxt { Text = detail },
                }
            };
        }

        /// <summary>
        /// The identifiers of an item number, from its string form ("01.02.0010") when it has none of its own.
        /// </summary>
        private static List<string> GetIdentifiers(ItemNumber itemNumber)
        {
            // Identifiers of its own take precedence. Otherwise the string form is split on dots
            // and empty pieces are dropped, so "01..0010." gives 01 and 0010, and a null item
            // number gives an empty list.
            if (itemNumber?.Identifiers?.Any() == true)
            {
                return itemNumber.Identifiers.ToList();
            }
            return (itemNumber?.StringRepresentation ?? string.Empty).Split('.').Where(s => !string.IsNullOrWhiteSpace(s)).ToList();
        }

        /// <summary>
        /// One paragraph per line of the text.
        /// </summary>
        private static tgFText GetText(string text)
        {
            var document = new XmlDocument();
            // Windows line breaks are normalised first, so "A\r\nB" gives paragraphs A and B with
            // no trailing \r; a lone \r stays inside its line. A null or empty text gives one
            // empty paragraph.
            var paragraphs = (text ?? string.Empty).Replace("\r\n", "\n").Split('\n').Select(line =>
            {
                var paragraph = document.CreateElement("p");
                var span = document.CreateElement("span");
                // InnerText stores the line as text, so characters such as < are escaped and not
                // read as markup.
                span.InnerText = line;
                paragraph.AppendChild(span);
                return paragraph;
            });
            return new tgFText { Any = paragraphs.ToArray() };
        }

        private static tgAddress GetParty(PartyInformation party)
        {
            if (party == null)
            {
                return null;
            }
            // A non-null party always yields an address, even when all of its fields are empty.
            return new tgAddress { Name1 = party.Name, Street = party.Street, PCode = party.ZipCode, City = party.City, Country = party.Country, Contact = party.ContactPersonName, Phone = party.Phone, Email = party.Email };
        }

        private static tgBoQBkdnType GetBkdnType(ItemNumberSchemaTierType tierType)
        {
            switch (tierType)
            {
                case ItemNumberSchemaTierType.Lot:
                    return tgBoQBkdnType.Lot;
                case ItemNumberSchemaTierType.Position:
                    return tgBoQBkdnType.Item;
                case ItemNumberSchemaTierType.Index:
                    return tgBoQBkdnType.Index;
                default:
                    // Tier types other than lot, position and index become a BoQ level.
                    return tgBoQBkdnType.BoQLevel;
            }
        }

        private static tgCtlgType GetCatalogueType(CatalogueType catalogueType)
        {
            switch (catalogueType)
            {
                case CatalogueType.CALL_OFF_CATALOGUE:
                    return tgCtlgType.Order;
                case CatalogueType.PROJECT_DATA_BANK:
                    return tgCtlgType.ProjectDataBank;
                case CatalogueType.PROJECT_TEMPLATE:
                    return tgCtlgType.Manual;
                case CatalogueType.SUPPLIER_CATALOGUE:
                    return tgCtlgType.Supplier;
                default:
                    // Catalogue types not listed above become Miscellaneous.
                    return tgCtlgType.Miscellaneous;
            }
        }
    }
}
