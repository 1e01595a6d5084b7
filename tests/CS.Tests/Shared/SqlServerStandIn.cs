// Test fixture: starts the SQL Server stand-in (stubs/SqlServer) on a free port with a temporary data folder,
// runs the given init scripts ("NAME=FILE", FILE relative to the repo root) and stops it on Dispose.
// For xunit class fixtures derive from it: class VelvelorDb : SqlServerStandIn { public VelvelorDb() : base("Velvelor=db/Velvelor.sql") { } }
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace CS.Tests.Shared
{
    public class SqlServerStandIn : IDisposable
    {
        public const string User = "sa";
        public const string Password = "Velvelor!1";

        readonly Process _process;
        readonly StringBuilder _log = new StringBuilder();

        public int Port { get; }
        public string DataFolder { get; }

        public SqlServerStandIn() : this(new string[0]) { }

        public SqlServerStandIn(params string[] inits)
        {
            string dll = Path.Combine(RepoRoot, "stubs", "SqlServer", "bin", "Debug", "net10.0", "SqlServer.dll");
            if (!File.Exists(dll)) throw new FileNotFoundException("Build stubs/SqlServer first (dotnet build stubs/SqlServer/SqlServer.csproj).", dll);
            DataFolder = Path.Combine(Path.GetTempPath(), "sqlstandin-" + Guid.NewGuid().ToString("N"));
            var args = new StringBuilder($"\"{dll}\" --port 0 --data \"{DataFolder}\"");
            foreach (var init in inits)
            {
                int eq = init.IndexOf('=');
                args.Append($" --init \"{init.Substring(0, eq)}={Path.Combine(RepoRoot, init.Substring(eq + 1))}\"");
            }
            _process = new Process
            {
                StartInfo = new ProcessStartInfo("dotnet", args.ToString())
                {
                    UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, CreateNoWindow = true,
                },
            };
            int port = 0;
            var ready = new ManualResetEvent(false);
            _process.OutputDataReceived += (s, e) =>
            {
                if (e.Data == null) { ready.Set(); return; }
                var m = Regex.Match(e.Data, @"listening on 127\.0\.0\.1:(\d+)");
                if (m.Success) { port = int.Parse(m.Groups[1].Value); ready.Set(); }
            };
            _process.ErrorDataReceived += (s, e) => { if (e.Data != null) lock (_log) _log.AppendLine(e.Data); };
            _process.Start();
            _process.BeginOutputReadLine();
            _process.BeginErrorReadLine();
            if (!ready.WaitOne(TimeSpan.FromSeconds(120)) || port == 0)
            {
                Dispose();
                throw new InvalidOperationException("The SQL Server stand-in did not start: " + Log);
            }
            Port = port;
        }

        /// <summary>What the stand-in wrote to stderr (failed init scripts, skipped statements).</summary>
        public string Log { get { lock (_log) return _log.ToString(); } }

        public string DataSource => "127.0.0.1," + Port;

        public string ConnectionString(string database = "master") =>
            $"Data Source={DataSource};Initial Catalog={database};User ID={User};Password={Password}";

        /// <summary>The folder holding Enterprise.sln, found by walking up from the test assembly's folder.</summary>
        public static string RepoRoot
        {
            get
            {
                string start = Path.GetDirectoryName(typeof(SqlServerStandIn).Assembly.Location);
                var dir = new DirectoryInfo(start);
                while (dir != null && !File.Exists(Path.Combine(dir.FullName, "Enterprise.sln"))) dir = dir.Parent;
                if (dir == null) throw new DirectoryNotFoundException("Enterprise.sln not found above " + start);
                return dir.FullName;
            }
        }

        public void Dispose()
        {
            try { if (!_process.HasExited) { _process.Kill(); _process.WaitForExit(10000); } } catch (InvalidOperationException) { }
            _process.Dispose();
            // a later stand-in may get this port again: pooled connections to this one must not be handed to it
            System.Data.SqlClient.SqlConnection.ClearAllPools();
            try { if (Directory.Exists(DataFolder)) Directory.Delete(DataFolder, true); } catch (IOException) { }
        }
    }
}
