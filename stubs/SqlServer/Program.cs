// Stand-in for SQL Server (not the real product): a small TDS endpoint on 127.0.0.1 that keeps each
// database in one SQLite file of a data folder and translates the T-SQL that the suite sends.
//   dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll [--port 1433] [--data DIR]
//          [--user sa] [--password Velvelor!1] [--init NAME=FILE]...
// --port 0 takes a free port; the line "SqlServer stand-in listening on 127.0.0.1:PORT" tells it once ready.
using System.Net;
using System.Net.Sockets;

namespace SqlServerStandIn;

public static class Program
{
    public const string DefaultUser = "sa";
    public const string DefaultPassword = "Velvelor!1";

    public static int Main(string[] args)
    {
        int port = 1433;
        string data = Path.Combine(Directory.GetCurrentDirectory(), "sqldata");
        string user = DefaultUser, password = DefaultPassword;
        var inits = new List<(string Name, string File)>();
        for (int i = 0; i < args.Length; i++)
        {
            string Next() => i + 1 < args.Length ? args[++i] : throw new ArgumentException("value missing after " + args[i]);
            switch (args[i])
            {
                case "--port": port = int.Parse(Next()); break;
                case "--data": data = Next(); break;
                case "--user": user = Next(); break;
                case "--password": password = Next(); break;
                case "--init":
                    var v = Next(); int eq = v.IndexOf('=');
                    if (eq <= 0) { Console.Error.WriteLine("--init expects NAME=FILE"); return 2; }
                    inits.Add((v[..eq], v[(eq + 1)..])); break;
                default:
                    Console.Error.WriteLine("usage: SqlServer [--port N] [--data DIR] [--user U] [--password P] [--init NAME=FILE]...");
                    return 2;
            }
        }
        var server = new DataFolder(data);
        foreach (var (name, file) in inits)
        {
            try { server.InitFromScript(name, File.ReadAllText(file)); }
            catch (Exception ex) { Console.Error.WriteLine($"--init {name}={file} failed: {ex.Message}"); return 1; }
        }
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SqlServer stand-in listening on 127.0.0.1:{((IPEndPoint)listener.LocalEndpoint).Port} (data {server.Folder})");
        Console.Out.Flush();
        while (true)
        {
            var client = listener.AcceptTcpClient();
            client.NoDelay = true;
            var session = new TdsSession(client, server, user, password);
            new Thread(session.Run) { IsBackground = true }.Start();
        }
    }
}
