/*
 * Builds one Position from either an Item or a MarkupItem of a bill body, chosen by the
 * constructor used, so exactly one of _item and _markupItem is set. Get composes the dotted item
 * number, copies quantity, unit, optional unit price, GUID, addendum number and texts, and applies
 * the group's tax rate. It then records the position's Id under its item number in a dictionary
 * shared with the other elements of the same body. Only the Item constructor sets the repetition
 * helper, so only Items take part in repetition handling.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Dravitia.AVA.Contents;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Converter.FromGAEB.ConversionFinalizer;
using Dravitia.GAEB.GAEBXML.Schemas.V3_2.Y2013;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_2_2013.ServiceSpecification.Elements
{
    /// <summary>
    /// Reads a position (Item or MarkupItem): item number from the preceding one, RNoPart and RNoIndex, quantity,
    /// unit, unit price, texts; a tax rate of its group makes it a position with its own tax rate.
    /// </summary>
    internal class GetPosition
    {
        private readonly tgItem _item;
        private readonly tgMarkupItem _markupItem;
        private readonly Finalizer _finalizer;
        /// <summary>
        /// Item number of the enclosing group, or empty at the top level; it becomes the first
        /// dotted segment.
        /// </summary>
        private readonly string _precedingItemNumber;
        private readonly decimal? _taxRate;
        /// <summary>
        /// Shared with sibling elements of the same body and maps each item number to the Id of the
        /// position that carries it.
        /// </summary>
        private readonly Dictionary<string, Guid> _basePositionIdsByGroupIdentifier;
        private readonly RepetitionPositionHelper _repetitionPositionHelper;
        private readonly int _hierarchyLevel;

        internal GetPosition(Project parentProject, tgItem item, Finalizer finalizer, string precedingItemNumber, decimal? taxRate, Dictionary<string, Guid> basePositionIdsByGroupIdentifier, RepetitionPositionHelper repetitionPositionHelper, int hierarchyLevel)
        {
            _item = item ?? throw new ArgumentNullException(nameof(item));
            _finalizer = finalizer;
            _precedingItemNumber = precedingItemNumber;
            _taxRate = taxRate;
            _basePositionIdsByGroupIdentifier = basePositionIdsByGroupIdentifier;
            _repetitionPositionHelper = repetitionPositionHelper;
            _hierarchyLevel = hierarchyLevel;
        }

        /// <summary>
        /// This constructor sets no repetition helper, so _repetitionPositionHelper stays null and
        /// Get skips repetition handling for MarkupItems.
        /// </summary>
        internal GetPosition(Project parentProject, tgMarkupItem markupItem, Finalizer finalizer, string precedingItemNumber, decimal? taxRate, Dictionary<string, Guid> basePositionIdsByGroupIdentifier, int hierarchyLevel)
        {
            _markupItem = markupItem ?? throw new ArgumentNullException(nameof(markupItem));
            _finalizer = finalizer;
            _precedingItemNumber = precedingItemNumber;
            _taxRate = taxRate;
            _basePositionIdsByGroupIdentifier = basePositionIdsByGroupIdentifier;
            _hierarchyLevel = hierarchyLevel;
        }

        internal Position Get(IConverterPlugin importPlugin)
        {
            var position = new Position();
            // Whichever source object is set goes to both plugin hooks, so a plugin sees the raw
            // Item or MarkupItem.
            object gaebPosition = (object)_item ?? _markupItem;
            importPlugin?.HandlePositionStart(position, gaebPosition);

            var rNoPart = _item != null ? _item.RNoPart : _markupItem.RNoPart;
            var rNoIndex = _item != null ? _item.RNoIndex : _markupItem.RNoIndex;
            // Empty segments are dropped so no stray dots appear: preceding "01.02" and RNoPart
            // "0010" with no RNoIndex give "01.02.0010"; with RNoIndex "A" the result is
            // "01.02.0010.A"; at the top level it is just "0010".
            var itemNumber = string.Join(".", new[] { _precedingItemNumber, rNoPart, rNoIndex }.Where(s => !string.IsNullOrEmpty(s)));
            position.ItemNumber = new ItemNumber(itemNumber) { HierarchyLevel = _hierarchyLevel };
            position.GaebXmlId = _item != null ? _item.ID : _markupItem.ID;
            // Quantity and unit price as the calculations they are summed from, one price component for the unit price.
            position.QuantityComponents.Add(new Calculation { Formula = (_item != null ? _item.Qty : _markupItem.Qty).ToString(CultureInfo.InvariantCulture) });
            position.UnitTag = _item != null ? _item.QU : _markupItem.QU;
            // One empty price component is always added so that index 0 exists; for a MarkupItem,
            // or an Item without UP, it keeps no values.
            position.PriceComponents.Add(new PriceComponent());
            if (_item != null)
            {
                if (_item.UPSpecified)
                {
                    // Invariant culture keeps the period as the decimal separator, so 12.5 is
                    // written as "12.5" whatever the current culture.
                    position.PriceComponents[0].Values.Add(new Calculation { Formula = _item.UP.ToString(CultureInfo.InvariantCulture) });
                }
                // An absent or unparsable GUID leaves the Id the new Position was created with.
                if (Guid.TryParse(_item.GUID, out var id))
                {
                    position.Id = id;
                }
                // A blank or whitespace-only addendum number is stored as null.
                position.AddendumNumber = string.IsNullOrWhiteSpace(_item.CONo) ? null : _item.CONo;
            }
            if (_taxRate.HasValue)
            {
                position.UseDifferentTaxRate = true;
                position.TaxRate = _taxRate.Value;
            }
            var description = _item != null ? _item.Description : _markupItem.Description;
            if (description != null)
            {
                var texts = GAEBHtmlReader.DeserializeDescription(description.Serialize());
                position.ShortText = texts.ShortText;
                position.HtmlLongText = texts.HtmlLongText;
                // The plain long text is derived from the HTML long text and stays null when there
                // is none.
                position.LongText = texts.HtmlLongText == null ? null : Dravitia.TextConverter.Html.HtmlToText.ConvertHtmlToPlaintext(texts.HtmlLongText, true);
            }
            // This runs after the GUID is applied, so the stored Id is the final one. The indexer
            // overwrites, so a later position with the same item number replaces the earlier
            // entry.
            _basePositionIdsByGroupIdentifier[itemNumber] = position.Id;
            if (_repetitionPositionHelper != null)
            {
                _repetitionPositionHelper.AddPosition(position);
                // _item is non-null here because only the Item constructor supplies a helper. Only
                // Items that point to another position through RefRNo are registered as
                // repetitions.
                if (_item.RefRNo != null)
                {
                    _repetitionPositionHelper.AddRepetition(position, _item.RefRNo.IDRef, _finalizer);
                }
            }
            // The end hook sees the fully populated position.
            importPlugin?.HandlePositionEnd(position, gaebPosition);
            return position;
        }
    }
}
