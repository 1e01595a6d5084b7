// Stand-in for the vendor's cloud data server (the REST service that 074's CodexServices calls) and
// its web sync server (Dotmim.Sync server side, reached by stubs/Dotmim.Sync), on 127.0.0.1.
// Data server (api/v1, api/v2): rows posted to a table are kept in memory per customer (and company),
// keyed by the table's key column; "…/Aktuelle" drops the rows whose key is not in the posted list;
// a GET answers the rows of the table changed after lastUpdate; last-update times are stored as posted.
// Sync server (api/sync/): knows the scopes given with --scope NAME=TABLE,TABLE…; keeps the rows of their
// tables per server database ("<customer>.<database>") by key, each stamped with a timestamp counted up
// from 0. A sync (POST) takes the client's rows unless the server's row of that key changed since the
// client's last sync (then the server's row wins and goes back down), and answers the rows changed since
// then (except those just taken from the client; rows whose columns named like a parameter hold another
// value are left out) with the timestamp now.
//   dotnet DatenServer.dll --port 5090 [--scope Velvelor_v6=Velvelor_Mitarbeiter,XVELVELORGlobal_Sichten …]
using System.Net;
using System.Text;
using System.Text.Json;
using System.Text.Json.Nodes;

var port = 5090;
var scopes = new Dictionary<string, string[]>(StringComparer.OrdinalIgnoreCase);
for (int i = 0; i + 1 < args.Length; i += 2)
{
    if (args[i] == "--port") port = int.Parse(args[i + 1]);
    if (args[i] == "--scope") { var p = args[i + 1].Split('=', 2); scopes[p[0]] = p.Length > 1 ? p[1].Split(',') : []; }
}

var keys = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
{
    ["Mitarbeiter"] = "mitarbeiterGUID", ["Projekte"] = "prjNr", ["Reparaturen"] = "repNr", ["Sichten"] = "firmenNr",
    ["Synchros"] = "bereich|bezugAuf|firmenNr", ["Hauptkategorien"] = "hauptkategorieGUID", ["Unterkategorien"] = "unterkategorieGUID",
    ["Dokumente"] = "dokument.dokumentGUID", ["Zeitwerte"] = "recordNr",
};
var tables = new Dictionary<string, Dictionary<string, JsonNode>>();
var syncRows = new Dictionary<string, Dictionary<string, (long Timestamp, JsonNode Row)>>();
long syncTimestamp = 0;
var lastUpdates = new Dictionary<string, string>();
var nodeOptions = new JsonNodeOptions { PropertyNameCaseInsensitive = true };

var listener = new HttpListener();
listener.Prefixes.Add($"http://127.0.0.1:{port}/");
listener.Start();
Console.WriteLine($"DatenServer on http://127.0.0.1:{port}/ (data: api/v1/, sync: api/sync/)");

while (true)
{
    var context = await listener.GetContextAsync();
    var request = context.Request;
    int status = 200;
    string answer;
    try
    {
        lock (tables) (status, answer) = Handle(request, new StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd());
    }
    catch (Exception ex)
    {
        (status, answer) = (500, JsonSerializer.Serialize(new { success = false, message = ex.Message }));
    }
    Console.WriteLine($"{request.HttpMethod} {request.Url!.AbsolutePath} -> {status}");
    var bytes = Encoding.UTF8.GetBytes(answer);
    context.Response.StatusCode = status;
    context.Response.ContentType = "application/json";
    await context.Response.OutputStream.WriteAsync(bytes);
    context.Response.Close();
}

(int, string) Handle(HttpListenerRequest request, string body)
{
    var path = request.Url!.AbsolutePath.Trim('/').Split('/');
    string Q(string name) => request.QueryString[name] ?? "";
    string Ok(string message = "") => JsonSerializer.Serialize(new { success = true, message });

    if (path.Length >= 2 && path[1] == "sync")
    {
        if (!scopes.TryGetValue(Q("scope"), out var scopeTables)) return (404, $"Scope {Q("scope")} unknown");
        if (request.HttpMethod == "GET") return (200, JsonSerializer.Serialize(new { name = Q("scope"), tables = scopeTables }));
        var sync = JsonNode.Parse(body, nodeOptions)!;
        var lastSync = (long)sync["timestamp"]!;
        var parameters = sync["parameters"]!.AsArray().Select(p => (Name: (string)p!["Name"]!, Value: p["Value"]?.ToString())).ToList();
        var taken = new HashSet<string>();
        foreach (var (syncTable, syncTableRows) in sync["changes"]!.AsObject())
            foreach (var (key, row) in syncTableRows!.AsObject())
            {
                var kept = SyncRows($"{Q("db")}/{syncTable}");
                // the server's row wins over a client row of the same key when it changed after the client's last sync
                if (kept.TryGetValue(key, out var old) && old.Timestamp > lastSync) continue;
                kept[key] = (++syncTimestamp, row!.DeepClone());
                taken.Add(syncTable + "|" + key);
            }
        var changes = new JsonObject();
        foreach (var syncTable in scopeTables)
            changes[syncTable] = new JsonObject(SyncRows($"{Q("db")}/{syncTable}")
                .Where(r => r.Value.Timestamp > lastSync && !taken.Contains(syncTable + "|" + r.Key) && parameters.All(p => r.Value.Row[p.Name] is not JsonNode v || v.ToString() == p.Value))
                .Select(r => KeyValuePair.Create(r.Key, (JsonNode?)r.Value.Row.DeepClone())));
        var downloaded = changes.Sum(t => t.Value!.AsObject().Count);
        return (200, new JsonObject { ["changesDownloaded"] = downloaded, ["changesUploaded"] = taken.Count, ["timestamp"] = syncTimestamp, ["changes"] = changes }.ToJsonString());
    }
    if (string.IsNullOrEmpty(request.Headers["Authorization"])) return (401, "no credentials");
    if (path.Length < 3) return (404, "");
    if (path[1] == "v2") return (200, Ok($"Datenbank {path[3]} von Kunde {Q("kundeNr")} ist aktuell"));

    var table = path[2];
    if (table == "Zeitstempel") return (200, JsonSerializer.Serialize(new { dateTime = DateTime.Now }));
    if (table == "LastUpdate")
    {
        var key = $"{Q("kundeNr")}|{Q("programm")}|{Q("abgleichWas")}|{Q("firmenNr")}|{Q("upload")}";
        if (request.HttpMethod == "POST") { lastUpdates[key] = Q("aktuellerAbgleich"); return (200, Ok()); }
        return (200, JsonSerializer.Serialize(new { dateTime = lastUpdates.GetValueOrDefault(key, "1900-01-01T00:00:00") }));
    }
    if (!keys.ContainsKey(table)) return (404, $"table {table} unknown");
    var rows = Rows($"{Q("kundeNr")}/{table}/{Q("firmenNr")}");

    if (request.HttpMethod == "DELETE")
    {
        // Dokumente/Auftraege: drop the documents filed under the posted job keys
        var auftragKeys = JsonSerializer.Deserialize<List<string>>(body) ?? [];
        var gone = rows.Where(r => auftragKeys.Contains((string?)r.Value["verzeichniss"]?["auftragKey"] ?? "")).Select(r => r.Key).ToList();
        gone.ForEach(k => rows.Remove(k));
        return (200, gone.Count.ToString());
    }
    if (request.HttpMethod == "POST" && path.Length > 3 && path[3] == "Aktuelle")
    {
        var current = (JsonNode.Parse(body)?.AsArray() ?? []).Select(n => n!.ToString()).ToHashSet();
        var gone = rows.Keys.Where(k => !current.Contains(k)).ToList();
        gone.ForEach(k => rows.Remove(k));
        return (200, Ok($"{gone.Count} gelöscht"));
    }
    if (request.HttpMethod == "POST")
    {
        var posted = JsonNode.Parse(body, nodeOptions)!.AsArray();
        foreach (var row in posted) rows[Key(table, row!)] = row!.DeepClone();
        return (200, Ok($"{posted.Count} gespeichert"));
    }
    var since = DateTime.TryParse(Q("lastUpdate"), out var d) ? d : DateTime.MinValue;
    var changed = rows.Values.Where(r => !DateTime.TryParse((string?)(r["geaendertWann"] ?? r["bearbeitetWann"]), out var w) || w > since);
    return (200, new JsonArray(changed.Select(r => r.DeepClone()).ToArray()).ToJsonString());
}

Dictionary<string, (long Timestamp, JsonNode Row)> SyncRows(string name) => syncRows.TryGetValue(name, out var r) ? r : syncRows[name] = new();

Dictionary<string, JsonNode> Rows(string name) => tables.TryGetValue(name, out var r) ? r : tables[name] = new();

string Key(string table, JsonNode row) => string.Join("|", keys[table].Split('|').Select(part =>
    part.Split('.').Aggregate((JsonNode?)row, (n, p) => n?[p])?.ToString() ?? ""));
