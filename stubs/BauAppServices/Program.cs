// Stand-in for the BauApp data web service (not the vendor's service): a small HTTP server on 127.0.0.1 that
// serves the Velvelor employees and companies of a customer from a JSON file it is given, for the calls of 112's client.
//   dotnet stubs/BauAppServices/bin/Debug/net10.0/BauAppServices.dll --data FILE [--port 5082]
// FILE: { "<kundeNr>": { "mitarbeiter": [ {Velvelor_Mitarbeiter…} ], "firmen": [ {XVELVELORGlobal_Sichten…} ] }, … }
// --port 0 takes a free port; the line "BauAppServices stand-in listening on http://127.0.0.1:PORT/" tells it once ready.
//   GET /api/Mitarbeiter/V1/GetMitarbeiterByKunde?kundeNr=&mitarbeiterNr=&mitarbeiterPWD=&appCode=&secret=
//   GET /api/Firmen/V1/GetFirmenByKunde?(same)
// It refuses a call without app code or secret (401) and a customer it holds no data for (404).
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.Json.Nodes;

public static class Program
{
    static JsonObject Kunden;

    public static int Main(string[] args)
    {
        int port = 5082;
        string data = null;
        for (int i = 0; i < args.Length; i++)
        {
            if (args[i] == "--port" && i + 1 < args.Length) port = int.Parse(args[++i]);
            else if (args[i] == "--data" && i + 1 < args.Length) data = args[++i];
            else { data = null; break; }
        }
        if (data == null) { Console.Error.WriteLine("usage: BauAppServices --data FILE [--port N]"); return 2; }
        Kunden = JsonNode.Parse(File.ReadAllText(data)).AsObject();
        if (port == 0)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start(); port = ((IPEndPoint)probe.LocalEndpoint).Port; probe.Stop();
        }
        var listener = new HttpListener();
        listener.Prefixes.Add($"http://127.0.0.1:{port}/");
        listener.Start();
        Console.WriteLine($"BauAppServices stand-in listening on http://127.0.0.1:{port}/");
        Console.Out.Flush();
        while (true)
        {
            var ctx = listener.GetContext();
            ThreadPool.QueueUserWorkItem(_ => Handle(ctx));
        }
    }

    static void Handle(HttpListenerContext ctx)
    {
        var request = ctx.Request;
        string route = request.HttpMethod + " " + request.Url.AbsolutePath.Trim('/').ToLowerInvariant();
        string liste = route switch
        {
            "GET api/mitarbeiter/v1/getmitarbeiterbykunde" => "mitarbeiter",
            "GET api/firmen/v1/getfirmenbykunde" => "firmen",
            _ => null,
        };
        string kundeNr = request.QueryString["kundeNr"] ?? "";
        int status = 200;
        string answer;
        if (liste == null) { status = 404; answer = "Unbekannte Route: " + route; }
        else if (string.IsNullOrEmpty(request.QueryString["appCode"]) || string.IsNullOrEmpty(request.QueryString["secret"]))
        { status = 401; answer = "Zugang verweigert: appCode und secret fehlen."; }
        else if (Kunden[kundeNr] is not JsonObject kunde) { status = 404; answer = $"Kunde {kundeNr} nicht gefunden."; }
        else answer = (kunde[liste] ?? new JsonArray()).ToJsonString();
        Console.WriteLine($"{route} kundeNr={kundeNr} -> {status}");
        byte[] bytes = Encoding.UTF8.GetBytes(answer);
        ctx.Response.StatusCode = status;
        ctx.Response.ContentType = status == 200 ? "application/json; charset=utf-8" : "text/plain; charset=utf-8";
        ctx.Response.ContentLength64 = bytes.Length;
        ctx.Response.OutputStream.Write(bytes);
        ctx.Response.Close();
    }
}
