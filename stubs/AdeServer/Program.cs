// Stand-in for the ADE tender-text catalogue web site and its API (v2), on 127.0.0.1, serving the catalogue file it is given:
//   mono AdeServer.exe --port 14349 --catalog katalog.json
// katalog.json: {"catalogs":[{"name":"…","title":"…","items":[{"id":"…","artNo":"…","shortText":"…","longText":"<p>…</p>",
//   "unit":"m2","quantity":1.5,"unitPrice":10.0,"pictures":["bild.png"]}]}]} (pictures beside the file).
// API (JSON answers; errors: HTTP status with errorCode, errorText, displayMessage):
//   /v2/connect?softwareid&location=startpage|catalog[&catalog]&viewmode&callbacks → session, startUri
//   /v2/export?session&source=list|marked|current|position&format=zip|gaebxml|brineria_gaebxml[&type][&withattachments] → resultUri
//   /v2/disconnect?session
// Web pages of a session (/s/{session}/…): start page, catalogue with search (?q=), item page, marking (mark/{catalog}/{item});
// their buttons call the host's scripting object "AdeApi" (Callback(method, json)) or navigate to adeapi://method?….
// Export sources: list = the items of the last search in the open catalogue, marked = the marked items, current = the whole
// open catalogue, position = the open item. The export is a GAEB DA XML 3.2 file (items with quantity, unit, prices, short and
// long text, article number; Brineria attachments: a link to the item's catalogue page, pictures as package files), phase from
// "type" (default 81), zipped with its pictures for format=zip.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Json;
using System.Text;
using System.Threading;
using System.Web;
using System.Xml.Linq;

namespace AdeServer
{
    public static class Program
    {
        private static readonly Dictionary<string, Session> Sessions = new Dictionary<string, Session>();
        private static readonly Dictionary<string, byte[]> Downloads = new Dictionary<string, byte[]>();
        private static CatalogFile Data;
        private static string DataFolder;
        private static string BaseUrl;

        public static void Main(string[] args)
        {
            string port = "14349", catalog = null;
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                if (args[i] == "--port") port = args[i + 1];
                if (args[i] == "--catalog") catalog = args[i + 1];
            }
            if (catalog == null) { Console.Error.WriteLine("usage: AdeServer --port P --catalog FILE"); Environment.Exit(1); }
            Start($"http://127.0.0.1:{port}/", catalog).Join();
        }

        /// <summary>Serves the catalogue file on the url (ending with "/") on a background thread.</summary>
        public static Thread Start(string url, string catalogFile)
        {
            using (var stream = File.OpenRead(catalogFile)) Data = (CatalogFile)new DataContractJsonSerializer(typeof(CatalogFile)).ReadObject(stream);
            DataFolder = Path.GetDirectoryName(Path.GetFullPath(catalogFile));
            BaseUrl = url.TrimEnd('/');
            var listener = new HttpListener();
            listener.Prefixes.Add(url);
            listener.Start();
            Console.WriteLine($"AdeServer on {url} ({Data.Catalogs.Count} catalogues)");
            var thread = new Thread(() =>
            {
                while (true)
                {
                    var context = listener.GetContext();
                    int status; string type; byte[] body;
                    try
                    {
                        lock (Sessions) (status, type, body) = Handle(context.Request);
                    }
                    catch (Exception ex)
                    {
                        (status, type, body) = Error(500, 600, ex.Message, "Interner Fehler");
                    }
                    Console.WriteLine($"{context.Request.Url.PathAndQuery} -> {status}");
                    context.Response.StatusCode = status;
                    context.Response.ContentType = type;
                    context.Response.OutputStream.Write(body, 0, body.Length);
                    context.Response.Close();
                }
            }) { IsBackground = true };
            thread.Start();
            return thread;
        }

        private static (int, string, byte[]) Handle(HttpListenerRequest request)
        {
            var q = request.QueryString;
            var path = request.Url.AbsolutePath.Trim('/').Split('/').Select(HttpUtility.UrlDecode).ToArray();
            if (path[0] == "v2" && path.Length == 2)
            {
                switch (path[1])
                {
                    case "connect": return Connect(q["softwareid"], q["location"], q["catalog"]);
                    case "export": return Export(q);
                    case "disconnect":
                        if (!Sessions.Remove(q["session"] ?? "")) return Error(404, 602, "session unknown", "Die Sitzung ist nicht bekannt.");
                        return Json(new Answer());
                }
            }
            if (path[0] == "download" && path.Length == 3 && Downloads.TryGetValue(path[1], out var file))
                return (200, "application/octet-stream", file);
            if (path[0] == "s" && path.Length >= 2 && Sessions.TryGetValue(path[1], out var session))
                return Page(session, path.Skip(2).ToArray(), q["q"]);
            return Error(404, 404, "not found: " + request.Url.AbsolutePath, "Die Seite wurde nicht gefunden.");
        }

        private static (int, string, byte[]) Connect(string softwareId, string location, string catalog)
        {
            if (string.IsNullOrEmpty(softwareId)) return Error(401, 401, "softwareid missing", "Die Software ist bei Ausschreiben.de nicht angemeldet.");
            var session = new Session { Id = Guid.NewGuid().ToString("N") };
            string start = $"{BaseUrl}/s/{session.Id}/";
            if (location == "catalog")
            {
                if (FindCatalog(catalog) == null) return Error(404, 404, "catalog unknown: " + catalog, $"Der Katalog \"{catalog}\" wurde nicht gefunden.");
                start += $"catalog/{Uri.EscapeDataString(catalog)}/";
            }
            Sessions[session.Id] = session;
            return Json(new Answer { Session = session.Id, StartUri = start });
        }

        private static (int, string, byte[]) Export(System.Collections.Specialized.NameValueCollection q)
        {
            if (!Sessions.TryGetValue(q["session"] ?? "", out var session)) return Error(401, 602, "session unknown", "Keine Verbindung zu Ausschreiben.de.");
            var catalog = FindCatalog(session.Catalog);
            List<(Catalog, Item)> items;
            switch (q["source"])
            {
                case "list":
                    items = catalog == null ? new List<(Catalog, Item)>() : Search(catalog, session.Query).Select(i => (catalog, i)).ToList();
                    break;
                case "marked":
                    items = session.Marked;
                    break;
                case "current":
                    items = catalog == null ? new List<(Catalog, Item)>() : catalog.Items.Select(i => (catalog, i)).ToList();
                    break;
                case "position":
                    items = session.Position.Item2 == null ? new List<(Catalog, Item)>() : new List<(Catalog, Item)> { session.Position };
                    break;
                default:
                    return Error(400, 400, "source unknown: " + q["source"], "Unbekannte Exportquelle.");
            }
            if (items.Count == 0) return Error(404, 404, "nothing to export", "Es sind keine Positionen zum Export ausgewählt.");
            var format = q["format"];
            if (format != "zip" && format != "gaebxml" && format != "brineria_gaebxml")
                return Error(501, 501, "format not served: " + format, $"Das Exportformat \"{format}\" wird nicht unterstützt.");
            var phase = q["type"] ?? "81";
            var withPictures = format == "zip" && q["withattachments"] == "true";
            var name = (catalog?.Name ?? "Export") + ".X" + phase;
            var pictures = new Dictionary<string, string>();
            var xml = Encoding.UTF8.GetBytes(GaebXml(items, phase, withPictures, pictures).ToString());
            byte[] file = xml;
            if (format == "zip")
            {
                name = Path.ChangeExtension(name, ".zip");
                using (var buffer = new MemoryStream())
                {
                    using (var zip = new ZipArchive(buffer, ZipArchiveMode.Create))
                    {
                        using (var entry = zip.CreateEntry((catalog?.Name ?? "Export") + ".X" + phase).Open()) entry.Write(xml, 0, xml.Length);
                        foreach (var picture in pictures) zip.CreateEntryFromFile(picture.Value, picture.Key);
                    }
                    file = buffer.ToArray();
                }
            }
            var id = Guid.NewGuid().ToString("N");
            Downloads[id] = file;
            return Json(new Answer { ResultUri = $"{BaseUrl}/download/{id}/{Uri.EscapeDataString(name)}" });
        }

        private static XDocument GaebXml(List<(Catalog, Item)> items, string phase, bool withPictures, Dictionary<string, string> pictures)
        {
            XNamespace g = "http://www.gaeb.de/GAEB_DA_XML/DA" + phase + "/3.2";
            XNamespace b = "urn:brineria:ade:gaebxml";
            var attachments = new XElement(b + "Attachments");
            var list = new XElement(g + "Itemlist");
            int n = 0;
            foreach (var (catalog, item) in items)
            {
                n++;
                var refs = new List<XElement>();
                var linkId = "L" + n;
                attachments.Add(new XElement(b + "Attachment", new XAttribute("Id", linkId), new XAttribute("AdePicture", "No"), new XAttribute("Name", item.ShortText),
                    new XAttribute("Uri", $"{BaseUrl}/catalog/{catalog.Name}/catalogItem/{item.Id}")));
                refs.Add(new XElement(b + "AttachmentReference", new XAttribute("Id", linkId)));
                int p = 0;
                foreach (var picture in withPictures ? item.Pictures ?? new List<string>() : new List<string>())
                {
                    var id = $"P{n}_{++p}";
                    var entry = $"pictures/{item.Id}_{picture}";
                    pictures[entry] = Path.Combine(DataFolder, picture);
                    var ext = Path.GetExtension(picture).ToLowerInvariant();
                    attachments.Add(new XElement(b + "Attachment", new XAttribute("Id", id), new XAttribute("AdePicture", "Yes"), new XAttribute("Filename", picture),
                        new XAttribute("Name", Path.GetFileNameWithoutExtension(picture)), new XAttribute("Source", "package:///" + entry),
                        new XAttribute("MimeType", ext == ".jpg" ? "image/jpeg" : "image/" + ext.TrimStart('.'))));
                    refs.Add(new XElement(b + "AttachmentReference", new XAttribute("Id", id)));
                }
                var inv = CultureInfo.InvariantCulture;
                list.Add(new XElement(g + "Item", new XAttribute("ID", $"{catalog.Name}-{item.Id}"), new XAttribute("RNoPart", n.ToString("0000")),
                    new XElement(g + "Qty", item.Quantity.ToString("0.000", inv)),
                    new XElement(g + "QU", item.Unit),
                    new XElement(g + "UP", item.UnitPrice.ToString("0.00", inv)),
                    new XElement(g + "IT", (item.Quantity * item.UnitPrice).ToString("0.00", inv)),
                    new XElement(g + "ArtNo", item.ArtNo),
                    new XElement(g + "Description", new XElement(g + "CompleteText",
                        new XElement(g + "DetailTxt", new XElement(g + "Text", Html(item.LongText))),
                        new XElement(g + "OutlineText", new XElement(g + "OutlTxt", new XElement(g + "TextOutlTxt", new XElement(g + "span", item.ShortText)))))),
                    refs));
            }
            return new XDocument(new XElement(g + "GAEB", new XAttribute(XNamespace.Xmlns + "Brineria", b.NamespaceName),
                new XElement(g + "GAEBInfo", new XElement(g + "Version", "3.2"), new XElement(g + "ProgSystem", "ADE stand-in")),
                new XElement(g + "Award", new XElement(g + "DP", phase),
                    new XElement(g + "BoQ", new XElement(g + "BoQBody", list))),
                attachments));
        }

        /// <summary>The catalogue's long text (XHTML) as elements; text that is no XML stays text.</summary>
        private static object Html(string html)
        {
            try { return XElement.Parse("<t>" + (html ?? "") + "</t>").Nodes().ToList(); }
            catch (System.Xml.XmlException) { return html; }
        }

        private static (int, string, byte[]) Page(Session session, string[] path, string query)
        {
            var s = $"/s/{session.Id}";
            var html = new StringBuilder();
            string location;
            if (path.Length == 0)
            {
                location = "startpage";
                html.Append("<h1>Ausschreiben.de</h1><ul>");
                foreach (var c in Data.Catalogs) html.Append($"<li><a href=\"{s}/catalog/{c.Name}/\">{Encode(c.Title)}</a></li>");
                html.Append("</ul>");
            }
            else if (path[0] == "mark" && path.Length == 3 && FindItem(path[1], path[2]) is var marked && marked.Item2 != null)
            {
                var index = session.Marked.FindIndex(m => m.Item1 == marked.Item1 && m.Item2 == marked.Item2);
                if (index >= 0) session.Marked.RemoveAt(index); else session.Marked.Add(marked);
                return Page(session, new[] { "catalog", path[1] }, session.Query);
            }
            else if (path[0] == "catalog" && path.Length == 4 && path[2] == "catalogItem" && FindItem(path[1], path[3]) is var opened && opened.Item2 != null)
            {
                location = "catalog";
                session.Catalog = opened.Item1.Name;
                session.Position = opened;
                var item = opened.Item2;
                html.Append($"<h1>{Encode(item.ShortText)}</h1><p>{Encode(item.ArtNo)} · {item.Quantity.ToString(CultureInfo.InvariantCulture)} {Encode(item.Unit)}</p><div>{item.LongText}</div>");
                html.Append("<div draggable=\"true\" ondragstart=\"ade('dragstart',{source:'position'})\">Position hierher ziehen</div>");
                html.Append("<button onclick=\"ade('export',{source:'position'})\">Position übernehmen</button>");
            }
            else if (path[0] == "catalog" && path.Length == 2 && FindCatalog(path[1]) is Catalog catalog)
            {
                location = "catalog";
                session.Catalog = catalog.Name;
                session.Query = query;
                html.Append($"<h1>{Encode(catalog.Title)}</h1><form method=\"get\"><input name=\"q\" value=\"{Encode(query)}\"/><button>Suchen</button></form><ul>");
                foreach (var item in Search(catalog, query))
                {
                    var mark = session.Marked.Any(m => m.Item2 == item) ? "✔" : "☐";
                    html.Append($"<li><a href=\"{s}/mark/{catalog.Name}/{item.Id}\">{mark}</a> <a href=\"{s}/catalog/{catalog.Name}/catalogItem/{item.Id}\">{Encode(item.ArtNo)} {Encode(item.ShortText)}</a></li>");
                }
                html.Append("</ul><div draggable=\"true\" ondragstart=\"ade('dragstart',{source:'marked'})\">Markierte hierher ziehen</div>");
                html.Append("<button onclick=\"ade('export',{source:'list'})\">Liste übernehmen</button><button onclick=\"ade('export',{source:'marked'})\">Markierte übernehmen</button>");
                html.Append("<button onclick=\"ade('export',{source:'current'})\">Katalog übernehmen</button>");
            }
            else return Error(404, 404, "page unknown", "Die Seite wurde nicht gefunden.");
            var page = "<!DOCTYPE html><html><head><meta charset=\"utf-8\"><script>function ade(m,p){var j=JSON.stringify(p);" +
                "var o=window.chrome&&chrome.webview&&chrome.webview.hostObjects.AdeApi;if(o)o.Callback(m,j);" +
                "else location.href='adeapi://'+m+'?'+Object.keys(p).map(function(k){return k+'='+encodeURIComponent(p[k]);}).join('&');}" +
                $"window.onload=function(){{ade('locationchanged',{{location:'{location}'}});}};</script></head><body>{html}</body></html>";
            return (200, "text/html; charset=utf-8", Encoding.UTF8.GetBytes(page));
        }

        /// <summary>The items whose article number, short or long text holds every word of the query (no query: all).</summary>
        private static IEnumerable<Item> Search(Catalog catalog, string query)
        {
            var words = (query ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            return catalog.Items.Where(i => words.All(w => $"{i.ArtNo} {i.ShortText} {i.LongText}".IndexOf(w, StringComparison.OrdinalIgnoreCase) >= 0));
        }

        private static Catalog FindCatalog(string name) => Data.Catalogs.FirstOrDefault(c => string.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase));

        private static (Catalog, Item) FindItem(string catalogName, string id)
        {
            var catalog = FindCatalog(catalogName);
            return (catalog, catalog?.Items.FirstOrDefault(i => i.Id == id));
        }

        private static string Encode(string text) => WebUtility.HtmlEncode(text ?? "");

        private static (int, string, byte[]) Json(Answer answer)
        {
            using (var buffer = new MemoryStream())
            {
                new DataContractJsonSerializer(typeof(Answer)).WriteObject(buffer, answer);
                return (200, "application/json", buffer.ToArray());
            }
        }

        private static (int, string, byte[]) Error(int status, int code, string text, string message)
        {
            var (_, type, body) = Json(new Answer { ErrorCode = code, ErrorText = text, DisplayMessage = message });
            return (status, type, body);
        }

        private class Session
        {
            public string Id;
            public string Catalog;
            public string Query;
            public (Catalog, Item) Position;
            public List<(Catalog, Item)> Marked = new List<(Catalog, Item)>();
        }

        [DataContract]
        private class Answer
        {
            [DataMember(Name = "session", EmitDefaultValue = false)] public string Session;
            [DataMember(Name = "startUri", EmitDefaultValue = false)] public string StartUri;
            [DataMember(Name = "resultUri", EmitDefaultValue = false)] public string ResultUri;
            [DataMember(Name = "errorCode", EmitDefaultValue = false)] public int ErrorCode;
            [DataMember(Name = "errorText", EmitDefaultValue = false)] public string ErrorText;
            [DataMember(Name = "displayMessage", EmitDefaultValue = false)] public string DisplayMessage;
        }

        [DataContract]
        private class CatalogFile
        {
            [DataMember(Name = "catalogs")] public List<Catalog> Catalogs;
        }

        [DataContract]
        private class Catalog
        {
            [DataMember(Name = "name")] public string Name;
            [DataMember(Name = "title")] public string Title;
            [DataMember(Name = "items")] public List<Item> Items;
        }

        [DataContract]
        private class Item
        {
            [DataMember(Name = "id")] public string Id;
            [DataMember(Name = "artNo")] public string ArtNo;
            [DataMember(Name = "shortText")] public string ShortText;
            [DataMember(Name = "longText")] public string LongText;
            [DataMember(Name = "unit")] public string Unit;
            [DataMember(Name = "quantity")] public double Quantity;
            [DataMember(Name = "unitPrice")] public double UnitPrice;
            [DataMember(Name = "pictures")] public List<string> Pictures;
        }
    }
}
