// Stand-in for the DokManServicesNET web service (not the vendor's service): a small HTTP server on 127.0.0.1
// that keeps what is posted in memory and hands it out again, for the routes 134's client calls.
//   dotnet stubs/DokManServicesNET/bin/Debug/net10.0/DokManServicesNET.dll [--port 5081]
// --port 0 takes a free port; the line "DokManServicesNET stand-in listening on http://127.0.0.1:PORT/" tells it once ready.
//   POST /api/Upload                      {dokument, kennung, pwd, sekret}  stores a document (FuerGeraet: to the devices,
//                                          else an upload from a device); answers "" or the error text
//   GET  /api/DokumentFromManagement/{kennung}/{pwd}/{kundenNr}/{secret}
//                                          the device uploads of that customer not yet taken over, at most PageSize a call;
//                                          they count as taken over once handed out, WeitereDaten tells that more wait
//   GET  /api/Geraet/{kundenNr}            the documents sent to the devices of that customer (to read back what was sent)
//   POST /api/Angebot/PostBoegen, /api/Angebot/PostPositionenJeBogen   stores offer-entry sheets / their positions
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.Json;
using System.Text.Json.Nodes;

public static class Program
{
    const int PageSize = 10;
    static readonly JsonSerializerOptions Json = new(JsonSerializerDefaults.Web);
    static readonly object Lock = new();
    static readonly List<JsonObject> Dokumente = new();
    static readonly List<JsonObject> Boegen = new();
    static readonly List<JsonObject> Positionen = new();
    static long _NextId = 1;

    public static int Main(string[] args)
    {
        int port = 5081;
        for (int i = 0; i < args.Length; i++)
        {
            if (args[i] == "--port" && i + 1 < args.Length) port = int.Parse(args[++i]);
            else { Console.Error.WriteLine("usage: DokManServicesNET [--port N]"); return 2; }
        }
        if (port == 0)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start(); port = ((IPEndPoint)probe.LocalEndpoint).Port; probe.Stop();
        }
        var listener = new HttpListener();
        listener.Prefixes.Add($"http://127.0.0.1:{port}/");
        listener.Start();
        Console.WriteLine($"DokManServicesNET stand-in listening on http://127.0.0.1:{port}/");
        Console.Out.Flush();
        while (true)
        {
            var ctx = listener.GetContext();
            ThreadPool.QueueUserWorkItem(_ => Handle(ctx));
        }
    }

    static void Handle(HttpListenerContext ctx)
    {
        int status = 200;
        object answer;
        try
        {
            string[] path = ctx.Request.Url.AbsolutePath.Trim('/').Split('/').Select(Uri.UnescapeDataString).ToArray();
            string route = string.Join("/", path.Take(2)).ToLowerInvariant();
            string method = ctx.Request.HttpMethod;
            JsonObject body = null;
            if (method == "POST")
            {
                using var reader = new StreamReader(ctx.Request.InputStream, Encoding.UTF8);
                body = JsonNode.Parse(reader.ReadToEnd())?.AsObject() ?? throw new ArgumentException("Kein Inhalt.");
            }
            if (method == "POST" && route == "api/upload") answer = Upload(body);
            else if (method == "POST" && route == "api/angebot" && path.Length == 3) answer = Angebot(path[2].ToLowerInvariant(), body);
            else if (method == "GET" && route == "api/dokumentfrommanagement" && path.Length == 6) answer = DeviceUploads(path[4]);
            else if (method == "GET" && route == "api/geraet" && path.Length == 3) answer = SentToDevices(path[2]);
            else { status = 404; answer = "Unbekannte Route: " + method + " " + ctx.Request.Url.AbsolutePath; }
        }
        catch (Exception ex)
        {
            status = 400; answer = ex.Message;
        }
        byte[] bytes = Encoding.UTF8.GetBytes(JsonSerializer.Serialize(answer, Json));
        ctx.Response.StatusCode = status;
        ctx.Response.ContentType = "application/json; charset=utf-8";
        ctx.Response.ContentLength64 = bytes.Length;
        ctx.Response.OutputStream.Write(bytes);
        ctx.Response.Close();
    }

    static string Upload(JsonObject body)
    {
        var dok = body["dokument"]?.AsObject() ?? throw new ArgumentException("Dokument fehlt.");
        if (string.IsNullOrEmpty((string)dok["kundeNr"])) return "KundeNr fehlt.";
        if (string.IsNullOrEmpty((string)dok["filename"])) return "Filename fehlt.";
        lock (Lock)
        {
            var copy = JsonNode.Parse(dok.ToJsonString())!.AsObject();
            copy["id"] = _NextId++;
            Dokumente.Add(copy);
        }
        return "";
    }

    static object DeviceUploads(string kundenNr)
    {
        lock (Lock)
        {
            var offen = Dokumente.Where(d => (string)d["kundeNr"] == kundenNr && !(bool)(d["fuerGeraet"] ?? false) && !(bool)(d["inKundensystemUebernommen"] ?? false)).ToList();
            var seite = offen.Take(PageSize).ToList();
            foreach (var d in seite) d["inKundensystemUebernommen"] = true;
            return new
            {
                resultOK = true,
                resultMessage = "",
                kennungOK = true,
                weitereDaten = offen.Count > seite.Count,
                dokumente = seite.Select(d => JsonNode.Parse(d.ToJsonString())).ToList()
            };
        }
    }

    static object SentToDevices(string kundenNr)
    {
        lock (Lock)
            return Dokumente.Where(d => (string)d["kundeNr"] == kundenNr && (bool)(d["fuerGeraet"] ?? false)).Select(d => JsonNode.Parse(d.ToJsonString())).ToList();
    }

    static string Angebot(string action, JsonObject body)
    {
        string kundeNr = (string)body["kundeNr"];
        int firmenNr = (int?)body["firmenNr"] ?? 0;
        if (string.IsNullOrEmpty(kundeNr) || firmenNr == 0) return "KundeNr oder FirmenNr fehlt.";
        var (liste, key) = action switch
        {
            "postboegen" => (Boegen, "boegen"),
            "postpositionenjebogen" => (Positionen, "positionen"),
            _ => throw new ArgumentException("Unbekannte Aktion " + action)
        };
        var items = body[key]?.AsArray() ?? throw new ArgumentException(key + " fehlt.");
        lock (Lock)
        {
            if (key == "positionen")
            {
                // the positions of one sheet replace the ones sent before for it
                int nummer = (int?)body["nummerBogen"] ?? 0;
                liste.RemoveAll(p => (string)p["kundeNr"] == kundeNr && (int?)p["firmenNr"] == firmenNr && (int?)p["nummer"] == nummer);
            }
            foreach (var item in items) liste.Add(JsonNode.Parse(item!.ToJsonString())!.AsObject());
        }
        return "";
    }
}
