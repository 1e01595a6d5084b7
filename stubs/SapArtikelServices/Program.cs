// Stand-in for the wholesaler's SAP SOAP 1.2 services (not the wholesaler's service) that 109 WellaLia calls:
// zartikel11 (operation ZSOA_ARTIKEL, article data) and zartikelpreise11 (ZSOA_ARTIKEL_PREISE, net prices),
// both on one HTTP server on 127.0.0.1, answering from a JSON file it is given:
//   dotnet stubs/SapArtikelServices/bin/Debug/net10.0/SapArtikelServices.dll --data FILE [--port 5083]
// FILE: { "serviceUser": "...", "servicePassword": "...",
//         "kunden": [ { "kundennr": "...", "benutzer": "...", "passwort": "..." } ],
//         "artikel": [ { "matnr": "123", "text1": "...", "text2": "...", "meins": "ST", "preis": 1.25 } ] }
// --port 0 takes a free port; the line "SapArtikelServices stand-in listening on http://127.0.0.1:PORT/" tells it once ready.
// The service user (HTTP Basic) must match, else 401. IV_VAR1..3 (customer number, user, password) must name a customer,
// else the RfcException fault LOGON_FAILED; an unknown article is MATNR_FAILED (ZSOA_ARTIKEL) or a price line with FEHLER.
// The response element takes the namespace of the request element (Mono's WCF client sends and reads it unqualified).
// Prices: SNETWR = price of one unit, GNETWR = SNETWR * WKMENGE; article numbers are compared without leading zeros.
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.Json.Nodes;
using System.Xml.Linq;

public static class Program
{
    static readonly XNamespace Soap = "http://www.w3.org/2003/05/soap-envelope";
    static JsonObject Data;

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
        if (data == null) { Console.Error.WriteLine("usage: SapArtikelServices --data FILE [--port N]"); return 2; }
        Data = JsonNode.Parse(File.ReadAllText(data)).AsObject();
        if (port == 0)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start(); port = ((IPEndPoint)probe.LocalEndpoint).Port; probe.Stop();
        }
        var listener = new HttpListener();
        listener.Prefixes.Add($"http://127.0.0.1:{port}/");
        listener.Start();
        Console.WriteLine($"SapArtikelServices stand-in listening on http://127.0.0.1:{port}/");
        Console.Out.Flush();
        while (true)
        {
            var ctx = listener.GetContext();
            ThreadPool.QueueUserWorkItem(_ => Handle(ctx));
        }
    }

    static void Handle(HttpListenerContext ctx)
    {
        try
        {
            string expected = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes($"{Data["serviceUser"]}:{Data["servicePassword"]}"));
            if (ctx.Request.Headers["Authorization"] != expected)
            {
                ctx.Response.StatusCode = 401;
                ctx.Response.AddHeader("WWW-Authenticate", "Basic realm=\"SAP\"");
                ctx.Response.Close();
                return;
            }
            XElement call;
            using (var reader = new StreamReader(ctx.Request.InputStream)) call = XDocument.Parse(reader.ReadToEnd()).Root.Element(Soap + "Body").Elements().First();
            XElement answer = call.Name.LocalName switch
            {
                "ZSOA_ARTIKEL" => Artikel(call),
                "ZSOA_ARTIKEL_PREISE" => Preise(call),
                _ => Fault("MATNR_FAILED", "Unbekannte Operation " + call.Name.LocalName)
            };
            bool fault = answer.Name == Soap + "Fault";
            var body = Encoding.UTF8.GetBytes(new XDocument(new XElement(Soap + "Envelope", new XAttribute(XNamespace.Xmlns + "env", Soap.NamespaceName),
                new XElement(Soap + "Body", answer))).ToString(SaveOptions.DisableFormatting));
            ctx.Response.StatusCode = fault ? 500 : 200;
            ctx.Response.ContentType = "application/soap+xml; charset=utf-8";
            ctx.Response.OutputStream.Write(body);
            ctx.Response.Close();
        }
        catch (Exception ex)
        {
            Console.Error.WriteLine(ex);
            ctx.Response.StatusCode = 400;
            ctx.Response.Close();
        }
    }

    static bool LoggedOn(XElement call) => Data["kunden"].AsArray().Any(k =>
        (string)k["kundennr"] == (string)call.Element("IV_VAR1") && (string)k["benutzer"] == (string)call.Element("IV_VAR2") && (string)k["passwort"] == (string)call.Element("IV_VAR3"));

    static JsonNode FindArtikel(string matnr) =>
        Data["artikel"].AsArray().FirstOrDefault(a => ((string)a["matnr"]).TrimStart('0') == (matnr ?? "").TrimStart('0'));

    static XElement Artikel(XElement call)
    {
        if (!LoggedOn(call)) return Fault("LOGON_FAILED", "Anmeldung fehlgeschlagen: Kundennummer, Benutzer oder Passwort falsch");
        var artikel = FindArtikel((string)call.Element("IV_MATNR"));
        if (artikel == null) return Fault("MATNR_FAILED", $"Artikel {(string)call.Element("IV_MATNR")} nicht gefunden");
        return new XElement(call.Name.Namespace + "ZSOA_ARTIKELResponse", new XElement("EVS_ARTIKEL",
            new XElement("MATNR", ((string)artikel["matnr"]).TrimStart('0')), new XElement("MAKTX_1", (string)artikel["text1"]),
            new XElement("MAKTX_2", (string)artikel["text2"]), new XElement("MEINS", (string)artikel["meins"])));
    }

    static XElement Preise(XElement call)
    {
        if (!LoggedOn(call)) return Fault("LOGON_FAILED", "Anmeldung fehlgeschlagen: Kundennummer, Benutzer oder Passwort falsch");
        var lines = new XElement("EVT_ARTIKEL_PREISE");
        foreach (var item in call.Element("IVT_ARTIKEL")?.Elements("item") ?? [])
        {
            string matnr = ((string)item.Element("MATNR") ?? "").TrimStart('0');
            decimal menge = decimal.Parse((string)item.Element("WKMENGE") ?? "0", CultureInfo.InvariantCulture);
            var artikel = FindArtikel(matnr);
            decimal preis = artikel == null ? 0 : (decimal)artikel["preis"];
            lines.Add(new XElement("item", new XElement("MATNR", matnr), new XElement("WKMENGE", menge.ToString(CultureInfo.InvariantCulture)),
                new XElement("VRKME", (string)item.Element("VRKME") ?? (string)artikel?["meins"]),
                new XElement("FEHLER", artikel == null ? "Artikel nicht gefunden" : ""),
                new XElement("GNETWR", (preis * menge).ToString(CultureInfo.InvariantCulture)), new XElement("SNETWR", preis.ToString(CultureInfo.InvariantCulture)),
                new XElement("KONWA", "EUR"), new XElement("KPEIN", "1"), new XElement("KMEIN", (string)artikel?["meins"] ?? "")));
        }
        return new XElement(call.Name.Namespace + "ZSOA_ARTIKEL_PREISEResponse", lines);
    }

    // The reason text is what the client reports (FaultException.Message); the fault names the RfcException
    // (LOGON_FAILED, MATNR_FAILED) in its code and carries no detail (Mono's WCF client reads no XmlSerializer fault detail).
    static XElement Fault(string name, string text) =>
        new XElement(Soap + "Fault",
            new XElement(Soap + "Code", new XElement(Soap + "Value", "env:Receiver"), new XElement(Soap + "Subcode", new XElement(Soap + "Value", name))),
            new XElement(Soap + "Reason", new XElement(Soap + "Text", new XAttribute(XNamespace.Xml + "lang", "de"), text)));
}
