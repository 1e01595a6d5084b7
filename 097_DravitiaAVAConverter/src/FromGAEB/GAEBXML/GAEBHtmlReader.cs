using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.TextConverter.Html;

namespace Dravitia.AVA.Converter.FromGAEB.GAEBXML
{
    /// <summary>
    /// Reads the texts of a GAEB XML description (element Description as XML): the outline text as plain short text,
    /// the detail text as HTML long text (its p / span paragraphs) and the kind of a text complement in it.
    /// </summary>
    internal static class GAEBHtmlReader
    {
        internal class DescriptionTexts
        {
            public string ShortText { get; set; }
            public string HtmlLongText { get; set; }
            public AdditionType AdditionType { get; set; }
        }

        /// <summary>
        /// The plain text of a formatted GAEB XML text such as a label (LblTx): its p / span paragraphs, one a line.
        /// </summary>
        internal static string GetPlainText(IEnumerable<XmlNode> paragraphs)
            => paragraphs == null ? null : HtmlToText.ConvertHtmlToPlaintext(string.Concat(paragraphs.Select(p => p.OuterXml)), true);

        /// <param name="htmlPostProcessor">Applied to the HTML long text when given.</param>
        internal static DescriptionTexts DeserializeDescription(string descriptionXml, Func<string, string> htmlPostProcessor = null)
        {
            var result = new DescriptionTexts { AdditionType = AdditionType.Unspecified };
            if (string.IsNullOrWhiteSpace(descriptionXml))
            {
                return result;
            }
            var description = XElement.Parse(descriptionXml);
            var outline = description.Descendants().FirstOrDefault(e => e.Name.LocalName == "TextOutlTxt");
            if (outline != null)
            {
                result.ShortText = HtmlToText.ConvertHtmlToPlaintext(string.Concat(outline.Nodes()), true);
            }
            var detail = description.Descendants().FirstOrDefault(e => e.Name.LocalName == "DetailTxt")?.Elements().FirstOrDefault(e => e.Name.LocalName == "Text");
            if (detail != null)
            {
                var html = string.Concat(detail.Nodes());
                result.HtmlLongText = htmlPostProcessor != null ? htmlPostProcessor(html) : html;
            }
            var kind = description.Descendants().FirstOrDefault(e => e.Name.LocalName == "TextComplement")?.Attribute("Kind")?.Value;
            if (string.Equals(kind, "Owner", StringComparison.OrdinalIgnoreCase))
            {
                result.AdditionType = AdditionType.Owner;
            }
            else if (string.Equals(kind, "Bidder", StringComparison.OrdinalIgnoreCase))
            {
                result.AdditionType = AdditionType.Bidder;
            }
            return result;
        }
    }
}
