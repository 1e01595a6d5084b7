/*
 * Builds a GAEB XML 3.2 X31 quantity determination from a Project. ConvertToX31 first runs the
 * general AVA-to-GAEB conversion with a GaebXmlV32ConverterPlugin. It takes project info, parties,
 * catalogues, breakdown and IDs from that award, then rebuilds the BoQ body. FillItemList mirrors
 * the category tree and merges consecutive items into item lists. Each item is matched to its
 * Position through the plugin's maps. GetQtoRowsForPosition turns a position's quantity components
 * into serialized REB row strings, numbered by one running address counter.
 */
using Dravitia.AVA.Converter;
using Dravitia.AVA.Converter.ToGaebAva;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013;
using Dravitia.TextConverter;
using System;
using System.Collections.Generic;
using System.Globalization;
using Dravitia.REB.Formulas;
using Dravitia.REB.Formulas.Serialization;
using Dravitia.REB.Formulas.Utilities;
using Dravitia.AVA.Contents.ServiceSpecificationContents;

namespace Dravitia.REB.X31
{
    /// <summary>
    /// Converts a <see cref="Dravitia.AVA.Project"/> to <see cref="tgGAEB"/>
    /// </summary>
    public class GaebXmlV32X31Converter
    {
        /// <summary>
        /// Address of the last emitted row. ConvertToX31 never resets it, so numbering continues
        /// across positions and across repeated calls.
        /// </summary>
        RowAddress _lastAddress;
        /// <summary>
        /// Consumed by the next GetNextRowAddress call, which clears it again.
        /// </summary>
        bool _inNewPosition;
        readonly Dravitia.AVA.Project _project;
        GaebXmlV32ConverterPlugin _converterPlugin;
        tgGAEB _avaConversion;

        public GaebXmlV32X31Converter(Dravitia.AVA.Project project)
        {
            _project = project;
        }

        public tgGAEB ConvertToX31()
        {
            // A fresh plugin is needed for each conversion, because GetItem and
            // GetItemFromMarkupItem look positions up in its maps.
            _converterPlugin = new GaebXmlV32ConverterPlugin();
            // The "as" cast gives null if the result is not a tgGAEB, and the following lines then
            // throw.
            _avaConversion = Dravitia.AVA.Converter.Converter.ConvertToGaeb(_project, _converterPlugin, 0, DestinationGAEBType.GAEBXML_V3_2, "www.vendor.example", null, null) as tgGAEB;
            var result = new tgGAEB();
            result.PrjInfo = _avaConversion.PrjInfo;
            result.AddText = _avaConversion.AddText;
            result.GAEBInfo = _avaConversion.GAEBInfo;
            result.QtyDeterm = new tgQtyDetermination();
            // Marks the document as phase 31 and declares REB23003 as the method for the takeoff
            // rows.
            result.QtyDeterm.DP = tgDP.Item31;
            result.QtyDeterm.CTR = _avaConversion.Award.CTR;
            result.QtyDeterm.OWN = _avaConversion.Award.OWN;
            result.QtyDeterm.QtyDetermInfo = new tgQtyDetermInfo { MethodDescription = tgQtyDetermInfoMethodDescription.REB23003 };
            var boq = new tgBoQQD();
            result.QtyDeterm.BoQ = boq;
            boq.Ctlg = _avaConversion.Award.BoQ.BoQInfo.Ctlg;
            boq.BoQBkdn = _avaConversion.Award.BoQ.BoQInfo.BoQBkdn;
            boq.ID = _avaConversion.Award.BoQ.ID;
            // Built last, because it depends on _avaConversion and _converterPlugin being set
            // above.
            boq.BoQBody = GetBoQBody();
            return result;
        }

        tgBoQBodyQD GetBoQBody()
        {
            var boqBody = new tgBoQBodyQD();
            FillItemList(boqBody.Items, _avaConversion.Award.BoQ.BoQBody.Items);
            return boqBody;
        }

        /// <summary>
        /// Categories are appended directly and close the current item list. Items and markup
        /// items, including those inside source item lists, are merged into one tgItemlistQD until
        /// the next category. For example, [A, B, Ctgy C, D] becomes [Itemlist{A,B}, C,
        /// Itemlist{D}].
        /// </summary>
        void FillItemList(List<object> itemList, List<object> avaItemList)
        {
            tgItemlistQD currentSubItemList = null;

            void addToItemList(tgItemQD generatedItem)
            {
                if (currentSubItemList == null)
                {
                    // Created lazily, so no empty item list appears when a body starts with a
                    // category or contains only categories.
                    currentSubItemList = new tgItemlistQD();
                    itemList.Add(currentSubItemList);
                }
                currentSubItemList.Item.Add(generatedItem);
            }

            foreach (var avaItem in avaItemList)
            {
                switch (avaItem)
                {
                    case tgBoQCtgy boqCtgy:
                        itemList.Add(GetBoqCtgy(boqCtgy));
                        // Cleared after appending, so items that follow the category start a new
                        // list and the source order is kept.
                        currentSubItemList = null;
                        break;
                    case tgItem item:
                        addToItemList(GetItem(item));
                        break;
                    case tgMarkupItem markupItem:
                        addToItemList(GetItemFromMarkupItem(markupItem));
                        break;
                    case tgItemlist avaSubItemList:
                        foreach (var innerAvaItem in avaSubItemList.Items)
                        {
                            switch (innerAvaItem)
                            {
                                case tgItem item:
                                    addToItemList(GetItem(item));
                                    break;
                                case tgMarkupItem markupItem:
                                    addToItemList(GetItemFromMarkupItem(markupItem));
                                    break;
                                default:
                                    break;
                            }
                        }
                        break;
                    default:
                        break;
                }
            }

        }

        tgBoQCtgyQD GetBoqCtgy(tgBoQCtgy boqCtgy)
        {
            var boq = new tgBoQCtgyQD();
            boq.CtlgAssign = boqCtgy.CtlgAssign;
            boq.ID = boqCtgy.ID;
            boq.RNoPart = boqCtgy.RNoPart;
            boq.BoQBody = new tgBoQBodyQD { Items = new List<object>() };
            // Recursion mirrors nested categories to any depth using the same grouping rules.
            FillItemList(boq.BoQBody.Items, boqCtgy.BoQBody.Items);
            return boq;
        }

        tgItemQD GetItem(tgItem item)
        {
            var gaebItem = new tgItemQD();
            gaebItem.ID = item.ID;
            gaebItem.RNoIndex = item.RNoIndex;
            gaebItem.RNoPart = item.RNoPart;
            // The source item object itself is the lookup key.
            var position = _converterPlugin.PositionsByGaebPosition[item];
            // The quantity comes straight from the position, independent of the rows generated
            // below.
            gaebItem.QtyDeterm = new tgQtyDeterm { Qty = position.Quantity };
            gaebItem.QtyDeterm.QDetermItem = new List<tgQDetermItem>();
            foreach (var rebRow in GetQtoRowsForPosition(position))
            {
                var determinationItem = new tgQDetermItem
                {
                    QTakeoff = new tgQDetermItemQTakeoff
                    {
                        Row = rebRow
                    }
                };

                gaebItem.QtyDeterm.QDetermItem.Add(determinationItem);
            }

            return gaebItem;
        }

        /// <summary>
        /// Works like GetItem; only the lookup map differs.
        /// </summary>
        tgItemQD GetItemFromMarkupItem(tgMarkupItem markupItem)
        {
            var gaebItem = new tgItemQD();
            gaebItem.ID = markupItem.ID;
            gaebItem.RNoIndex = markupItem.RNoIndex;
            gaebItem.RNoPart = markupItem.RNoPart;
            var position = _converterPlugin.PositionsByGaebMarkupPosition[markupItem];
            gaebItem.QtyDeterm = new tgQtyDeterm { Qty = position.Quantity };
            gaebItem.QtyDeterm.QDetermItem = new List<tgQDetermItem>();
            foreach (var rebRow in GetQtoRowsForPosition(position))
            {
                var determinationItem = new tgQDetermItem
                {
                    QTakeoff = new tgQDetermItemQTakeoff
                    {
                        Row = rebRow
                    }
                };

                gaebItem.QtyDeterm.QDetermItem.Add(determinationItem);
            }

            return gaebItem;
        }

        /// <summary>
        /// Lazy iterator, so addresses are taken only as rows are enumerated, and enumerating twice
        /// would advance the counter twice. For each component the description comes first, then
        /// either one takeoff row or the formula as text.
        /// </summary>
        IEnumerable<string> GetQtoRowsForPosition(Position position)
        {
            foreach (var quantity in position.QuantityComponents)
            {
                if (!string.IsNullOrWhiteSpace(quantity.Description))
                {
                    // Long texts are split by TextSplitUtility with a length of 56, and each piece
                    // gets its own text row and address.
                    foreach (var line in TextSplitUtility.SplitIntoLenght(quantity.Description, 56))
                    {
                        var textRow = new TextRow() { Address = GetNextRowAddress(), Text = line };
                        yield return RowSerializer.SerializeRow(textRow);
                    }
                }

                if (quantity.Valid && !string.IsNullOrWhiteSpace(quantity.Formula))
                {
                    var qtoRow = new QuantityTakeoffRow
                    {
                        Address = GetNextRowAddress(),
                        Formula = new FreeFormula { Content = quantity.Result.ToString(CultureInfo.InvariantCulture) + "=" },
                        ItemNumber = position.ItemNumber.StringRepresentation,
                        Mark = QuantityTakeoffRowMark.None
                    };
                    yield return RowSerializer.SerializeRow(qtoRow);
                }
                else if (!string.IsNullOrWhiteSpace(quantity.Formula))
                {
                    // If the sum of the quantities or quantity was invalid
                    // we do an export into a comment
                    foreach (var line in TextSplitUtility.SplitIntoLenght(quantity.Formula, 56))
                    {
                        var textRow = new TextRow() { Address = GetNextRowAddress(), Text = line };
                        yield return RowSerializer.SerializeRow(textRow);
                    }
                }
            }
        }

        /// <summary>
        /// Each call advances the shared counter by one step. The new-position flag affects a
        /// single step and is then cleared.
        /// </summary>
        RowAddress GetNextRowAddress()
        {
            _lastAddress = _lastAddress.GetNewNextHigher(_inNewPosition);
            _inNewPosition = false;
            return _lastAddress;
        }
    }
}
