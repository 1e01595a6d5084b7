// Stand-in for a wholesaler's IDS shop (not a real shop), for 050 IDSWrapper's action WKS, answering from a JSON file:
//   dotnet stubs/IDSShop/bin/Debug/net10.0/IDSShop.dll --data FILE [--port 5084]
// FILE: { "kunden": { "<name_kunde>": "<pw_kunde>", … }, "artikel": { "<ArtNo>": <net price>, … } }
// --port 0 takes a free port; the line "IDSShop stand-in listening on http://127.0.0.1:PORT/" tells it once ready.
//   POST /  multipart form name_kunde, pw_kunde, action=WKE, version, hookurl, warenkorb (cart XML): a known customer
//           gets 303 to /session/<id>; a wrong password or unknown customer gets 403 (no redirect).
//   GET /session/<id>  the shop page: the cart, priced from FILE (each ArtNo element gets a sibling NetPrice), in a form
//           that posts it back to the hookurl as multipart field "warenkorb" (what the shop's "back to the program" does).
using System.Collections.Concurrent;
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;
using System.Xml.Linq;

public static class Program
{
    static JsonObject Data;
    static readonly ConcurrentDictionary<string, (string Hook, string Cart)> Sessions = new();

    public static int Main(string[] args)
    {
        int port = 5084;
        string data = null;
        for (int i = 0; i < args.Length; i++)
        {
            if (args[i] == "--port" && i + 1 < args.Length) port = int.Parse(args[++i]);
            else if (args[i] == "--data" && i + 1 < args.Length) data = args[++i];
            else { data = null; break; }
        }
        if (data == null) { Console.Error.WriteLine("usage: IDSShop --data FILE [--port N]"); return 2; }
        Data = JsonNode.Parse(File.ReadAllText(data)).AsObject();
        if (port == 0)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start(); port = ((IPEndPoint)probe.LocalEndpoint).Port; probe.Stop();
        }
        var listener = new HttpListener();
        listener.Prefixes.Add($"http://127.0.0.1:{port}/");
        listener.Start();
        Console.WriteLine($"IDSShop stand-in listening on http://127.0.0.1:{port}/");
        Console.Out.Flush();
        while (true)
        {
            var ctx = listener.GetContext();
            ThreadPool.QueueUserWorkItem(_ => Handle(ctx));
        }
    }

    static void Handle(HttpListenerContext ctx)
    {
        var response = ctx.Response;
        try
        {
            string path = ctx.Request.Url.AbsolutePath.TrimEnd('/');
            if (ctx.Request.HttpMethod == "POST" && path == "")
            {
                var form = ReadForm(ctx.Request);
                string name = form.GetValueOrDefault("name_kunde"), password = form.GetValueOrDefault("pw_kunde");
                if (name == null || (string)Data["kunden"][name] != password) { Send(response, 403, "Anmeldung abgelehnt"); return; }
                string id = Guid.NewGuid().ToString("N");
                Sessions[id] = (form.GetValueOrDefault("hookurl"), form.GetValueOrDefault("warenkorb"));
                response.StatusCode = 303;
                response.RedirectLocation = $"http://127.0.0.1:{ctx.Request.Url.Port}/session/{id}";
                response.Close();
            }
            else if (ctx.Request.HttpMethod == "GET" && path.StartsWith("/session/") && Sessions.TryGetValue(path.Substring(9), out var session))
            {
                string cart = Priced(session.Cart);
                Send(response, 200, $"<html><body><h1>Warenkorb</h1><pre>{WebUtility.HtmlEncode(cart)}</pre>" +
                    $"<form method=\"post\" action=\"{WebUtility.HtmlEncode(session.Hook)}\" enctype=\"multipart/form-data\">" +
                    $"<input type=\"hidden\" name=\"warenkorb\" value=\"{WebUtility.HtmlEncode(cart)}\"/><button>Warenkorb übernehmen</button></form></body></html>", "text/html");
            }
            else Send(response, 404, "nicht gefunden");
        }
        catch (Exception ex)
        {
            Console.Error.WriteLine(ex);
            Send(response, 400, ex.Message);
        }
    }

    // Each ArtNo of the cart gets its net price from the data as a sibling NetPrice (unknown articles: none).
    static string Priced(string cart)
    {
        var doc = XDocument.Parse(cart);
        foreach (var artNo in doc.Descendants().Where(e => e.Name.LocalName == "ArtNo").ToList())
            if (Data["artikel"][artNo.Value.Trim()] is JsonNode price)
                artNo.AddAfterSelf(new XElement(artNo.Name.Namespace + "NetPrice", ((decimal)price).ToString(CultureInfo.InvariantCulture)));
        return doc.ToString();
    }

    static Dictionary<string, string> ReadForm(HttpListenerRequest request)
    {
        string boundary = Regex.Match(request.ContentType ?? "", "boundary=\"?([^\";]+)\"?").Groups[1].Value;
        string body = new StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd();
        var form = new Dictionary<string, string>();
        foreach (string part in body.Split("--" + boundary))
        {
            int headerEnd = part.IndexOf("\r\n\r\n");
            var name = Regex.Match(headerEnd < 0 ? "" : part.Substring(0, headerEnd), "name=\"?([^\";\r\n]+)\"?");
            if (name.Success) form[name.Groups[1].Value] = part.Substring(headerEnd + 4).TrimEnd('\r', '\n');
        }
        return form;
    }

    static void Send(HttpListenerResponse response, int status, string text, string type = "text/plain")
    {
        var body = Encoding.UTF8.GetBytes(text);
        response.StatusCode = status;
        response.ContentType = type + "; charset=utf-8";
        response.OutputStream.Write(body);
        response.Close();
    }
}
