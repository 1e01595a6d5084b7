/*
 * Turns a trade-order article into a Position. The plugin's start hook runs on the empty position,
 * then ID, quantity, one unit price and unit are copied and the description texts are read, and
 * the end hook runs last. No item number is set.
 */
using System;
using System.Globalization;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.GAEB.GAEBXML.Schemas.V3_3;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML.From_3_3.ServiceSpecification.Elements
{
    /// <summary>
    /// Reads an article of a trade order (OrderItem) as a position: quantity, unit, unit price and texts.
    /// </summary>
    internal class GetPositionFromOrderItem
    {
        private readonly tgOrderItem _orderItem;

        internal GetPositionFromOrderItem(Project parentProject, tgOrderItem orderItem)
        {
            _orderItem = orderItem ?? throw new ArgumentNullException(nameof(orderItem));
        }

        internal Position Get(IConverterPlugin importPlugin)
        {
            var position = new Position();
            importPlugin?.HandlePositionStart(position, _orderItem);
            position.GaebXmlId = _orderItem.ID;
            // Invariant culture keeps the decimal point, so a quantity of 12.5 becomes the formula
            // "12.5" in any locale.
            position.QuantityComponents.Add(new Calculation { Formula = _orderItem.Qty.ToString(CultureInfo.InvariantCulture) });
            position.PriceComponents.Add(new PriceComponent());
            position.PriceComponents[0].Values.Add(new Calculation { Formula = _orderItem.UP.ToString(CultureInfo.InvariantCulture) });
            position.UnitTag = _orderItem.QU;
            // A null description skips Serialize, and DeserializeDescription then returns empty
            // texts, so the short text below falls back to the article number.
            var texts = GAEBHtmlReader.DeserializeDescription(_orderItem.Description?.Serialize());
            position.ShortText = string.IsNullOrWhiteSpace(texts.ShortText) ? _orderItem.ArtNo : texts.ShortText;
            position.HtmlLongText = texts.HtmlLongText;
            importPlugin?.HandlePositionEnd(position, _orderItem);
            return position;
        }
    }
}
