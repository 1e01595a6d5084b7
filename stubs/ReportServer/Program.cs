// Stand-in for the report server's web API (not the vendor's server): a small HTTP server on 127.0.0.1 for the routes
// that 139's client (evrilix.ReportServer.ClientApi) calls to list templates, export a report and keep report tasks.
//   dotnet stubs/ReportServer/bin/Debug/net10.0/ReportServer.dll --data FILE [--port 5083]
// --port 0 takes a free port; the line "ReportServer stand-in listening on http://127.0.0.1:PORT/" tells it once ready.
// FILE (JSON) holds what the server knows:
//   Users      [{ClientId, ClientToken, Name, Rights: ["UseTaskPlaner", …]}]  signed in by the headers
//              X-ReportServer-ClientId / X-ReportServer-ClientToken (else 401)
//   Templates  [{Id, Name, Description, DefaultExportProfileId, ParentFolderId, ProjectType, Rows: [{column: value}]}]
// Routes:
//   GET  api/v1/templates[?query=WORDS&folder=ID]      the templates (all words in name or description; in the folder)
//   GET  api/v1/templates/{id}
//   GET  api/v1/report/{id}/export[/{profile}]?nocache=&zip=&resulttype=pagelinks&NAME=VALUE…
//        writes the template's rows (those whose column NAME holds VALUE for each report parameter) as a CSV file,
//        answers its link (GET files/{export}/{file}); without nocache=true the same export again comes from the cache
//   GET  api/v1/tasks, GET/PUT/DELETE api/v1/tasks/{id}  report tasks (PUT of the empty ID creates one with a new ID)
//   GET/POST api/v1/tasks/{id}/triggers|actions, PUT/DELETE …/{itemId}   a task's triggers and actions
//   GET  api/v1/users/current/rights                    the rights of the signed-in user
// Everything made here stays in memory.
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.Json;
using System.Text.Json.Nodes;

public static class Program
{
    const string NullGuid = "00000000-0000-0000-0000-000000000000";
    static readonly object Lock = new();
    static JsonObject _Data;
    static string _BaseUrl;
    static readonly string Files = Path.Combine(Path.GetTempPath(), "reportserver-" + Guid.NewGuid().ToString("N"));
    static readonly Dictionary<string, JsonObject> ExportCache = new();
    static readonly List<JsonObject> Tasks = new();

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
        if (data == null) { Console.Error.WriteLine("usage: ReportServer --data FILE [--port N]"); return 2; }
        _Data = JsonNode.Parse(File.ReadAllText(data)).AsObject();
        if (port == 0)
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start(); port = ((IPEndPoint)probe.LocalEndpoint).Port; probe.Stop();
        }
        _BaseUrl = $"http://127.0.0.1:{port}/";
        var listener = new HttpListener();
        listener.Prefixes.Add(_BaseUrl);
        listener.Start();
        Console.WriteLine($"ReportServer stand-in listening on {_BaseUrl}");
        Console.Out.Flush();
        while (true)
        {
            var ctx = listener.GetContext();
            ThreadPool.QueueUserWorkItem(_ => Handle(ctx));
        }
    }

    sealed class HttpError(int status, string message) : Exception(message)
    {
        public int Status { get; } = status;
    }

    static void Handle(HttpListenerContext ctx)
    {
        int status = 200;
        string contentType = "application/json; charset=utf-8";
        byte[] answer;
        try
        {
            string[] path = ctx.Request.Url.AbsolutePath.Trim('/').Split('/').Select(Uri.UnescapeDataString).ToArray();
            string method = ctx.Request.HttpMethod;
            if (path.Length == 3 && path[0] == "files")
            {
                answer = File.ReadAllBytes(Path.Combine(Files, Path.GetFileName(path[1]), Path.GetFileName(path[2])));
                contentType = "text/csv; charset=utf-8";
            }
            else
            {
                var user = SignedInUser(ctx.Request);
                string body = new StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd();
                JsonNode result;
                lock (Lock) result = Route(method, path, ctx.Request.QueryString, body, user);
                answer = Encoding.UTF8.GetBytes(result?.ToJsonString() ?? "");
            }
        }
        catch (HttpError ex)
        {
            status = ex.Status; contentType = "text/plain; charset=utf-8"; answer = Encoding.UTF8.GetBytes(ex.Message);
        }
        catch (Exception ex) when (ex is FileNotFoundException or DirectoryNotFoundException)
        {
            status = 404; contentType = "text/plain; charset=utf-8"; answer = Encoding.UTF8.GetBytes("Not found.");
        }
        catch (Exception ex)
        {
            status = 400; contentType = "text/plain; charset=utf-8"; answer = Encoding.UTF8.GetBytes(ex.Message);
        }
        ctx.Response.StatusCode = status;
        ctx.Response.ContentType = contentType;
        ctx.Response.ContentLength64 = answer.Length;
        ctx.Response.OutputStream.Write(answer);
        ctx.Response.Close();
    }

    static JsonObject SignedInUser(HttpListenerRequest request)
    {
        string id = request.Headers["X-ReportServer-ClientId"], token = request.Headers["X-ReportServer-ClientToken"];
        return _Data["Users"].AsArray().Select(u => u.AsObject())
                   .FirstOrDefault(u => id != null && (string)u["ClientId"] == id && (string)u["ClientToken"] == token)
               ?? throw new HttpError(401, "Unknown client or wrong token.");
    }

    static JsonNode Route(string method, string[] path, System.Collections.Specialized.NameValueCollection query, string body, JsonObject user)
    {
        string route = string.Join("/", path.Take(3)), call = method + " " + route + " " + path.Length;
        switch (call)
        {
            case "GET api/v1/templates 3":
                return new JsonArray(Templates(query["query"], query["folder"]).Select(TemplateEntry).ToArray<JsonNode>());
            case "GET api/v1/templates 4":
                return TemplateEntry(Template(path[3]));
            case "GET api/v1/report 5":
            case "GET api/v1/report 6":
                if (path[4] != "export") break;
                return Export(Template(path[3]), path.Length == 6 ? path[5] : null, query);
            case "GET api/v1/users 5":
                if (path[3] != "current" || path[4] != "rights") break;
                return user["Rights"].DeepClone();
            case "GET api/v1/tasks 3":
                return new JsonArray(Tasks.Select(t => t.DeepClone()).ToArray());
            case "GET api/v1/tasks 4":
                return Task(path[3]).DeepClone();
            case "PUT api/v1/tasks 4":
                return PutTask(path[3], JsonNode.Parse(body).AsObject(), user);
            case "DELETE api/v1/tasks 4":
                Tasks.Remove(Task(path[3]));
                return null;
            case "GET api/v1/tasks 5":
            case "POST api/v1/tasks 5":
            case "PUT api/v1/tasks 6":
            case "DELETE api/v1/tasks 6":
                if (path[4] != "triggers" && path[4] != "actions") break;
                return TaskItems(method, Task(path[3]), path[4], path.Length == 6 ? path[5] : null, body);
        }
        throw new HttpError(404, "Unknown route: " + method + " " + string.Join("/", path));
    }

    static IEnumerable<JsonObject> Templates(string words, string folder)
    {
        var templates = _Data["Templates"].AsArray().Select(t => t.AsObject());
        if (!string.IsNullOrEmpty(folder)) templates = templates.Where(t => string.Equals((string)t["ParentFolderId"], folder, StringComparison.OrdinalIgnoreCase));
        foreach (var word in (words ?? "").Split(' ', StringSplitOptions.RemoveEmptyEntries))
            templates = templates.Where(t => ((string)t["Name"] + " " + (string)t["Description"]).Contains(word, StringComparison.OrdinalIgnoreCase));
        return templates;
    }

    static JsonObject Template(string id) =>
        Templates(null, null).FirstOrDefault(t => string.Equals((string)t["Id"], id, StringComparison.OrdinalIgnoreCase))
        ?? throw new HttpError(404, $"The report template '{id}' does not exist.");

    /// <summary>A template as the API hands it out: without its data, dates in the sortable format.</summary>
    static JsonObject TemplateEntry(JsonObject template)
    {
        var entry = new JsonObject();
        foreach (var p in template.Where(p => p.Key != "Rows")) entry[p.Key] = p.Value?.DeepClone();
        entry["CreatedOnUtc"] ??= "2026-01-05T08:00:00";
        entry["ModifiedOnUtc"] ??= entry["CreatedOnUtc"].DeepClone();
        return entry;
    }

    static JsonObject Export(JsonObject template, string profile, System.Collections.Specialized.NameValueCollection query)
    {
        var filter = query.AllKeys.Where(k => k != null && k is not ("nocache" or "zip" or "resulttype") && !string.IsNullOrEmpty(query[k])).ToList();
        string key = (string)template["Id"] + "|" + profile + "|" + string.Join("&", filter.Select(k => k + "=" + query[k]));
        if (query["nocache"] != "true" && ExportCache.TryGetValue(key, out var cached))
        {
            var again = cached.DeepClone().AsObject();
            again["IsFromCache"] = true;
            return again;
        }
        var rows = template["Rows"]?.AsArray().Select(r => r.AsObject())
                       .Where(r => filter.All(k => string.Equals(Text(r[k]), query[k], StringComparison.OrdinalIgnoreCase))).ToList() ?? new();
        var columns = rows.SelectMany(r => r.Select(p => p.Key)).Distinct().ToList();
        var csv = new StringBuilder(string.Join(";", columns)).Append("\r\n");
        foreach (var row in rows) csv.Append(string.Join(";", columns.Select(c => Text(row[c])))).Append("\r\n");
        string export = Guid.NewGuid().ToString("N"), file = (string)template["Name"] + ".csv";
        Directory.CreateDirectory(Path.Combine(Files, export));
        File.WriteAllText(Path.Combine(Files, export, file), csv.ToString(), Encoding.UTF8);
        var result = new JsonObject
        {
            ["IsFromCache"] = false,
            ["FirstPageFilePath"] = file,
            ["FileUrls"] = new JsonArray(_BaseUrl + "files/" + export + "/" + Uri.EscapeDataString(file)),
            ["RelativeFilePaths"] = new JsonArray(file),
            ["ExpiresOnUtc"] = DateTime.UtcNow.AddHours(1).ToString("s", CultureInfo.InvariantCulture),
        };
        ExportCache[key] = result;
        return result;
    }

    static string Text(JsonNode value) => value == null ? "" : value.GetValueKind() == JsonValueKind.String ? (string)value : value.ToJsonString();

    static JsonObject Task(string id) =>
        Tasks.FirstOrDefault(t => string.Equals((string)t["Id"], id, StringComparison.OrdinalIgnoreCase))
        ?? throw new HttpError(404, $"The report task '{id}' does not exist.");

    /// <summary>Creates (empty ID or a new one) or replaces a task; the server keeps owner and times.</summary>
    static JsonObject PutTask(string id, JsonObject entry, JsonObject user)
    {
        Template((string)entry["ReportTemplateId"]);
        var old = Tasks.FirstOrDefault(t => (string)t["Id"] == id);
        string now = DateTime.UtcNow.ToString("s", CultureInfo.InvariantCulture);
        entry["Id"] = id == NullGuid ? Guid.NewGuid().ToString() : id;
        entry["Owner"] = old != null ? old["Owner"].DeepClone() : (string)user["Name"];
        entry["CreatedOnUtc"] = old != null ? old["CreatedOnUtc"].DeepClone() : now;
        entry["ModifiedOnUtc"] = now;
        entry["ModifiedBy"] = (string)user["Name"];
        entry["Triggers"] = old != null ? old["Triggers"].DeepClone() : new JsonArray();
        entry["Actions"] = old != null ? old["Actions"].DeepClone() : new JsonArray();
        if (old != null) Tasks.Remove(old);
        Tasks.Add(entry);
        var answer = entry.DeepClone().AsObject();
        answer.Remove("Triggers"); answer.Remove("Actions");
        return answer;
    }

    /// <summary>A task's triggers or actions: listed, added with a new ID, replaced or deleted by their ID.</summary>
    static JsonNode TaskItems(string method, JsonObject task, string kind, string itemId, string body)
    {
        var items = task[kind == "triggers" ? "Triggers" : "Actions"].AsArray();
        if (method == "GET" && itemId == null) return items.DeepClone();
        if (method == "POST")
        {
            var created = JsonNode.Parse(body).AsObject();
            created["Id"] = Guid.NewGuid().ToString();
            created["TaskId"] = (string)task["Id"];
            items.Add(created);
            return created.DeepClone();
        }
        var old = items.FirstOrDefault(i => string.Equals((string)i["Id"], itemId, StringComparison.OrdinalIgnoreCase))
                  ?? throw new HttpError(404, $"The {kind.TrimEnd('s')} '{itemId}' does not exist.");
        int index = items.IndexOf(old);
        items.RemoveAt(index);
        if (method == "DELETE") return null;
        var replaced = JsonNode.Parse(body).AsObject();
        replaced["Id"] = itemId;
        items.Insert(index, replaced);
        return replaced.DeepClone();
    }
}
