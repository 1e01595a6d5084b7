using System;
using System.Linq;
using System.Net;
using System.Text;
using HtmlAgilityPack;

namespace Dravitia.TextConverter.Html
{
    /// <summary>
    /// Wandelt HTML (auch die XHTML-Textelemente einer GAEB-XML-Datei) in reinen Text: Blockelemente
    /// (p, div, li, tr, h1-h6) und br beginnen eine neue Zeile, Entitäten werden aufgelöst.
    /// </summary>
    public static class HtmlToText
    {
        private static readonly string[] BlockElements = { "p", "div", "li", "tr", "h1", "h2", "h3", "h4", "h5", "h6", "table", "ul", "ol" };

        /// <param name="html">Der HTML-Text</param>
        /// <param name="trimLines">True: jede Zeile ohne führende/folgende Leerzeichen, ohne Leerzeilen am Anfang und Ende</param>
        public static string ConvertHtmlToPlaintext(string html, bool trimLines)
        {
            if (html == null) throw new ArgumentNullException(nameof(html));
            var doc = new HtmlDocument();
            doc.LoadHtml(html);
            var text = new StringBuilder();
            Append(doc.DocumentNode, text);
            var lines = text.ToString().Replace("\r\n", "\n").Split('\n');
            if (!trimLines) return string.Join(Environment.NewLine, lines);
            return string.Join(Environment.NewLine, lines.Select(l => l.Trim())).Trim('\r', '\n', ' ');
        }

        private static void Append(HtmlNode node, StringBuilder text)
        {
            switch (node.NodeType)
            {
                case HtmlNodeType.Text:
                    // Zeilenumbrüche im Quelltext sind Leerraum wie in HTML
                    text.Append(WebUtility.HtmlDecode(((HtmlTextNode)node).Text).Replace("\r", "").Replace('\n', ' '));
                    return;
                case HtmlNodeType.Comment:
                    return;
            }
            if (node.Name == "br")
            {
                text.Append('\n');
                return;
            }
            var block = BlockElements.Contains(node.Name);
            if (block) EndLine(text);
            foreach (var child in node.ChildNodes) Append(child, text);
            if (block) EndLine(text);
        }

        /// <summary>Ends the current line unless it is empty; a line of blanks only (whitespace between blocks) is dropped.</summary>
        private static void EndLine(StringBuilder text)
        {
            var end = text.Length;
            while (end > 0 && (text[end - 1] == ' ' || text[end - 1] == '\t')) end--;
            if (end == 0 || text[end - 1] == '\n')
            {
                text.Length = end;
                return;
            }
            text.Append('\n');
        }
    }
}
