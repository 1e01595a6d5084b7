// Stand-in for the web services of the weather tile (not OpenWeatherMap's or Google's services): a small HTTP server on
// 127.0.0.1 answering the calls of Calvario.OpenWeatherMap and of the Geocoding stand-in from a JSON file it is given.
//   dotnet stubs/WeatherWebServices/bin/Debug/net10.0/WeatherWebServices.dll --data FILE [--port 5083]
// FILE: { "places": [ { "postal_code", "country", "name", "lat", "lon" } … ],
//         "forecasts": [ { "lat", "lon", "city": { "name", "timezone" }, "list": [ day … ] } … ],   (OpenWeatherMap's day form)
//         "icons": "FOLDER with ICON.png" }
// --port 0 takes a free port; the line "WeatherWebServices stand-in listening on http://127.0.0.1:PORT/" tells it once ready.
//   GET maps/api/geocode/json?address=&components=country:CC|postal_code:PLZ&key=   the places of that country and postal code
//   GET data/2.5/forecast/daily?lat=&lon=&cnt=&appid=&lang=&units=                 the first cnt days of the nearest forecast
//   GET img/wn/ICON.png (ICON@2x.png)                                              the icon file
// It refuses a call without key/appid (REQUEST_DENIED / 401) and answers 404 for what it holds nothing for.
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.Json.Nodes;

public static class Program
{
    static JsonObject Data;
    static string DataDir;

    public static int Main(string[] args)
    {
        int port = 5083;
        string data = null;
        for (int i = 0; i < args.Length; i++)
        {
            if (args[i] == "--port" && i + 1 < args.Length) port = int.Parse(args[++i]);
            else if (args[i] == "--data" && i + 1 < args.Length) data = args[++i];
            else { data = null; break; }
        }
        if (data == null) { Console.Error.WriteLine("usage: WeatherWebServices --data FILE [--port N]"); return 2; }
        Data = JsonNode.Parse(File.ReadAllText(data)).AsObject();
        DataDir = Path.GetDirectoryName(Path.GetFullPath(data));
        if (port == 0)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start(); port = ((IPEndPoint)probe.LocalEndpoint).Port; probe.Stop();
        }
        var listener = new HttpListener();
        listener.Prefixes.Add($"http://127.0.0.1:{port}/");
        listener.Start();
        Console.WriteLine($"WeatherWebServices stand-in listening on http://127.0.0.1:{port}/");
        Console.Out.Flush();
        while (true)
        {
            var ctx = listener.GetContext();
            ThreadPool.QueueUserWorkItem(_ => Handle(ctx));
        }
    }

    static double Num(JsonNode n) => n.GetValue<double>();
    static double Query(HttpListenerRequest r, string name) => double.Parse(r.QueryString[name] ?? "0", CultureInfo.InvariantCulture);

    static void Handle(HttpListenerContext ctx)
    {
        var request = ctx.Request;
        string path = request.Url.AbsolutePath.Trim('/');
        int status = 200;
        string type = "application/json; charset=utf-8";
        byte[] body;
        if (path == "maps/api/geocode/json")
        {
            var filter = (request.QueryString["components"] ?? "").Split('|').Select(c => c.Split(':')).Where(c => c.Length == 2).ToDictionary(c => c[0], c => c[1]);
            var results = new JsonArray();
            if (!string.IsNullOrEmpty(request.QueryString["key"]))
                foreach (var p in Data["places"]?.AsArray() ?? new JsonArray())
                    if ((!filter.TryGetValue("country", out var cc) || cc.Equals((string)p["country"], StringComparison.OrdinalIgnoreCase))
                        && (!filter.TryGetValue("postal_code", out var plz) || plz == (string)p["postal_code"]))
                        results.Add(new JsonObject
                        {
                            ["formatted_address"] = $"{p["postal_code"]} {p["name"]}, {p["country"]}",
                            ["geometry"] = new JsonObject { ["location"] = new JsonObject { ["lat"] = Num(p["lat"]), ["lng"] = Num(p["lon"]) } },
                            ["address_components"] = new JsonArray(
                                new JsonObject { ["long_name"] = (string)p["postal_code"], ["short_name"] = (string)p["postal_code"], ["types"] = new JsonArray("postal_code") },
                                new JsonObject { ["long_name"] = (string)p["name"], ["short_name"] = (string)p["name"], ["types"] = new JsonArray("locality") },
                                new JsonObject { ["long_name"] = (string)p["country"], ["short_name"] = (string)p["country"], ["types"] = new JsonArray("country") }),
                        });
            string state = string.IsNullOrEmpty(request.QueryString["key"]) ? "REQUEST_DENIED" : results.Count == 0 ? "ZERO_RESULTS" : "OK";
            body = Encoding.UTF8.GetBytes(new JsonObject { ["status"] = state, ["results"] = results }.ToJsonString());
        }
        else if (path == "data/2.5/forecast/daily")
        {
            double lat = Query(request, "lat"), lon = Query(request, "lon");
            int cnt = int.Parse(request.QueryString["cnt"] ?? "7");
            var forecast = (Data["forecasts"]?.AsArray() ?? new JsonArray()).OrderBy(f => Math.Pow(Num(f["lat"]) - lat, 2) + Math.Pow(Num(f["lon"]) - lon, 2)).FirstOrDefault();
            if (string.IsNullOrEmpty(request.QueryString["appid"])) { status = 401; body = Encoding.UTF8.GetBytes("{\"cod\":401,\"message\":\"Invalid API key.\"}"); }
            else if (forecast == null || Math.Abs(Num(forecast["lat"]) - lat) > 0.5 || Math.Abs(Num(forecast["lon"]) - lon) > 0.5)
            { status = 404; body = Encoding.UTF8.GetBytes("{\"cod\":\"404\",\"message\":\"city not found\"}"); }
            else
            {
                var days = new JsonArray(forecast["list"].AsArray().Take(cnt).Select(d => d.DeepClone()).ToArray());
                body = Encoding.UTF8.GetBytes(new JsonObject { ["city"] = forecast["city"].DeepClone(), ["cnt"] = days.Count, ["list"] = days }.ToJsonString());
            }
        }
        else if (path.StartsWith("img/wn/") && File.Exists(Path.Combine(DataDir, (string)Data["icons"] ?? "", Path.GetFileName(path))))
        {
            type = "image/png";
            body = File.ReadAllBytes(Path.Combine(DataDir, (string)Data["icons"] ?? "", Path.GetFileName(path)));
        }
        else { status = 404; type = "text/plain; charset=utf-8"; body = Encoding.UTF8.GetBytes("Nicht gefunden: " + path); }
        Console.WriteLine($"{path} -> {status}");
        ctx.Response.StatusCode = status;
        ctx.Response.ContentType = type;
        ctx.Response.ContentLength64 = body.Length;
        ctx.Response.OutputStream.Write(body);
        ctx.Response.Close();
    }
}
