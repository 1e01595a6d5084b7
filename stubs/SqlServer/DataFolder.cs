// Stand-in for SQL Server (not the real product): the data folder, one SQLite file per database
// (<Name>.sqlite), and --init scripts that create a database and fill it from a T-SQL script.
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

public sealed class DataFolder
{
    public string Folder { get; }
    readonly object _lock = new();

    public DataFolder(string folder)
    {
        Folder = Path.GetFullPath(folder);
        Directory.CreateDirectory(Folder);
        if (FileOf("master") == null) Create("master");
    }

    readonly Dictionary<string, long> _viewsVersions = new(StringComparer.OrdinalIgnoreCase);

    /// <summary>Counts changes of a database's views over other databases, so other sessions make them anew.</summary>
    public long ViewsVersion(string database) { lock (_lock) return _viewsVersions.GetValueOrDefault(database); }
    public long ChangeViews(string database) { lock (_lock) return _viewsVersions[database] = _viewsVersions.GetValueOrDefault(database) + 1; }

    public IEnumerable<string> Names() =>
        Directory.GetFiles(Folder, "*.sqlite").Select(Path.GetFileNameWithoutExtension).OrderBy(n => n, StringComparer.OrdinalIgnoreCase);

    /// <summary>Database names are case-insensitive, as on SQL Server.</summary>
    public string CanonicalName(string name) =>
        Names().FirstOrDefault(n => n.Equals(name, StringComparison.OrdinalIgnoreCase));

    public string FileOf(string name)
    {
        var n = CanonicalName(name);
        return n == null ? null : Path.Combine(Folder, n + ".sqlite");
    }

    public void Create(string name)
    {
        lock (_lock)
        {
            if (FileOf(name) != null) throw new SqlError(1801, $"Database '{name}' already exists. Choose a different database name.");
            if (name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0) throw new SqlError(102, $"Invalid database name '{name}'.");
            using var c = new Microsoft.Data.Sqlite.SqliteConnection($"Data Source={Path.Combine(Folder, name + ".sqlite")}");
            c.Open();
            using var cmd = c.CreateCommand();
            cmd.CommandText = "PRAGMA journal_mode=WAL;";
            cmd.ExecuteNonQuery();
        }
    }

    public void Drop(string name)
    {
        var file = FileOf(name) ?? throw new SqlError(3701, $"Cannot drop the database '{name}', because it does not exist or you do not have permission.");
        Microsoft.Data.Sqlite.SqliteConnection.ClearAllPools();
        foreach (var f in new[] { file, file + "-wal", file + "-shm" }) if (File.Exists(f)) File.Delete(f);
    }

    /// <summary>--init NAME=FILE: the database is made anew and the script runs in it, batch by batch (GO).</summary>
    public void InitFromScript(string name, string script)
    {
        if (FileOf(name) != null) Drop(name);
        Create(name);
        using var engine = new Engine(this, CanonicalName(name));
        foreach (var batch in Regex.Split(script, @"^\s*GO\s*;?\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
        {
            if (string.IsNullOrWhiteSpace(batch)) continue;
            var error = engine.RunScriptBatch(batch);
            if (error != null) throw new InvalidOperationException(error);
        }
    }
}

public sealed class SqlError(int number, string message, byte cls = 16) : Exception(message)
{
    public int Number { get; } = number;
    public byte Class { get; } = cls;
}
