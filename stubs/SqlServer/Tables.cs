// Stand-in for SQL Server (not the real product): what SQLite's own ALTER TABLE can't do (ALTER COLUMN,
// ADD DEFAULT … FOR, ADD PRIMARY KEY / UNIQUE: the table is made anew) and SqlBulkCopy's BULK LOAD.
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public sealed partial class Engine
{
    static readonly Regex AlterTableRx = new(@"^\s*ALTER\s+TABLE\s+((?:\[[^\]]+\]|""[^""]+""|\w+)(?:\s*\.\s*(?:\[[^\]]+\]|""[^""]+""|\w+))*)\s+(?:WITH\s+(?:NO)?CHECK\s+)?([\s\S]+)$", RegexOptions.IgnoreCase);
    static readonly Regex NameRx = new(@"^\s*(\[[^\]]+\]|""[^""]+""|\w+)");
    static string NameOf(string part) => NameRx.Match(part).Groups[1].Value.Trim('[', ']', '"');

    /// <summary>What SQLite's ALTER TABLE can't do — ALTER COLUMN, ADD … DEFAULT … FOR, ADD PRIMARY KEY / UNIQUE —
    /// is done by making the table anew with the changed definition. Other constraints (FOREIGN KEY, CHECK)
    /// are not kept. False when the statement is one for the translator (ADD column, DROP COLUMN, RENAME).</summary>
    bool AlterTable(string table, string action)
    {
        Match m;
        if ((m = Regex.Match(action, @"^ALTER\s+COLUMN\s+([\s\S]+)$", RegexOptions.IgnoreCase)).Success)
        {
            string column = NameOf(m.Groups[1].Value);
            ChangeTable(table, parts =>
            {
                int at = FindColumn(parts, column, table);
                if (!Regex.IsMatch(parts[at], @"\bPRIMARY\s+KEY\b", RegexOptions.IgnoreCase)) // an identity keeps its definition
                    parts[at] = " " + Translator.ColumnDefinition(m.Groups[1].Value, this);
            });
            return true;
        }
        if ((m = Regex.Match(action, @"^ADD\s+(?:CONSTRAINT\s+\S+\s+)?DEFAULT\s+([\s\S]+?)\s+FOR\s+(\S+)\s*$", RegexOptions.IgnoreCase)).Success)
        {
            string expr = Translator.Translate("SELECT " + m.Groups[1].Value, this)[0].Trim()[7..];
            ChangeTable(table, parts =>
            {
                int at = FindColumn(parts, NameOf(m.Groups[2].Value), table);
                parts[at] = Regex.Replace(parts[at], @"\s+(CONSTRAINT\s+\S+\s+)?DEFAULT\s+(\([^()]*(\([^()]*\)[^()]*)*\)|\S+)", "", RegexOptions.IgnoreCase) + $" DEFAULT ({expr})";
            });
            return true;
        }
        if ((m = Regex.Match(action, @"^ADD\s+(?:CONSTRAINT\s+\S+\s+)?(PRIMARY\s+KEY|UNIQUE)(?:\s+(?:NON)?CLUSTERED)?\s*\(([^)]*)\)", RegexOptions.IgnoreCase)).Success)
        {
            var columns = m.Groups[2].Value.Split(',').Select(c => "\"" + NameOf(Regex.Replace(c, @"\s+(ASC|DESC)\s*$", "", RegexOptions.IgnoreCase)) + "\"").ToList();
            ChangeTable(table, parts =>
            {
                bool hasKey = parts.Any(p => Regex.IsMatch(p, @"\bPRIMARY\s+KEY\b", RegexOptions.IgnoreCase));
                bool primary = m.Groups[1].Value.StartsWith("P", StringComparison.OrdinalIgnoreCase);
                if (primary && hasKey && columns.Count == 1 && parts.Any(p => NameOf(p).Equals(columns[0].Trim('"'), StringComparison.OrdinalIgnoreCase) && p.Contains("PRIMARY KEY", StringComparison.OrdinalIgnoreCase)))
                    return; // the identity column is the key already
                // A second PRIMARY KEY becomes a UNIQUE constraint here, while SQL Server refuses
                // to add a primary key to a table that already has one and raises an error.
                parts.Add($" {(primary && !hasKey ? "PRIMARY KEY" : "UNIQUE")} ({string.Join(", ", columns)})");
            });
            return true;
        }
        if (Regex.IsMatch(action, @"^(ADD\s+CONSTRAINT\s+\S+\s+(FOREIGN\s+KEY|CHECK)|ADD\s+(FOREIGN\s+KEY|CHECK)|(NO)?CHECK\s+CONSTRAINT|DROP\s+CONSTRAINT|ENABLE|DISABLE)\b", RegexOptions.IgnoreCase))
            return true; // constraints the stand-in does not keep
        return false;
    }

    static int FindColumn(List<string> parts, string column, string table)
    {
        int at = parts.FindIndex(p => NameOf(p).Equals(column, StringComparison.OrdinalIgnoreCase));
        // A missing column in ADD DEFAULT … FOR also gets this ALTER COLUMN error number and text,
        // while SQL Server reports that case with its own error about the default constraint.
        return at >= 0 ? at : throw new SqlError(4924, $"ALTER TABLE ALTER COLUMN failed because column '{column}' does not exist in table '{table}'.");
    }

    /// <summary>Makes the table anew from its CREATE TABLE, changed, and copies its rows, indexes and identity seed.</summary>
    void ChangeTable(string table, Action<List<string>> change)
    {
        string name = table.Replace("'", "''");
        if (Scalar($"SELECT sql FROM sqlite_master WHERE type = 'table' AND name = '{name}' COLLATE NOCASE") is not string sql)
            throw new SqlError(4902, $"Cannot find the object \"{table}\" because it does not exist or you do not have permissions.");
        table = (string)Scalar($"SELECT name FROM sqlite_master WHERE type = 'table' AND name = '{name}' COLLATE NOCASE");
        int open = sql.IndexOf('('), close = sql.LastIndexOf(')'), depth = 0, start = open + 1;
        var parts = new List<string>();
        for (int i = open + 1; i < close; i++)
        {
            if (sql[i] == '(') depth++; else if (sql[i] == ')') depth--;
            else if (sql[i] == ',' && depth == 0) { parts.Add(sql[start..i]); start = i + 1; }
        }
        parts.Add(sql[start..close]);
        change(parts);
        // Only the table's indexes are made again. Triggers on the table go with SQLite's DROP
        // TABLE and are not recreated, while SQL Server's ALTER TABLE leaves a table's triggers in
        // place.
        var indexes = new List<string>();
        using (var cmd = Command($"SELECT sql FROM sqlite_master WHERE type = 'index' AND tbl_name = '{table.Replace("'", "''")}' AND sql IS NOT NULL"))
        using (var r = cmd.ExecuteReader()) while (r.Read()) indexes.Add(r.GetString(0));
        object seq = Scalar("SELECT count(*) FROM sqlite_master WHERE name = 'sqlite_sequence'") is 0L ? null
            : Scalar($"SELECT seq FROM sqlite_sequence WHERE name = '{table.Replace("'", "''")}'");
        string q = "\"" + table.Replace("\"", "\"\"") + "\"";
        Run("PRAGMA legacy_alter_table = ON");
        Run("SAVEPOINT alter_table");
        try
        {
            Run($"CREATE TABLE \"__alter_table\" ({string.Join(",", parts)}{sql[close..]}");
            Run($"INSERT INTO \"__alter_table\" SELECT * FROM {q}");
            Run($"DROP TABLE {q}");
            Run($"ALTER TABLE \"__alter_table\" RENAME TO {q}");
            foreach (var index in indexes) Run(index);
            if (seq is long s) Run($"UPDATE sqlite_sequence SET seq = max(seq, {s}) WHERE name = '{table.Replace("'", "''")}'");
            Run("RELEASE alter_table");
        }
        catch (SqliteException ex)
        {
            Run("ROLLBACK TO alter_table"); Run("RELEASE alter_table");
            var (number, cls, message) = ErrorOf(ex);
            throw new SqlError(number, message.Replace("__alter_table", table), cls);
        }
        finally { Run("PRAGMA legacy_alter_table = OFF"); }
    }

    (string Table, bool KeepIdentity, bool KeepNulls)? _bulk;

    /// <summary>SqlBulkCopy: after INSERT BULK t, the BULK LOAD message brings COLMETADATA and ROW tokens; the rows are
    /// inserted in one transaction. Without KEEPIDENTITY the identity is made anew; without KEEP_NULLS a NULL takes the default.</summary>
    public TdsWriter BulkLoad(byte[] msg)
    {
        var w = new TdsWriter();
        try
        {
            var (table, keepIdentity, keepNulls) = _bulk ?? throw new SqlError(4022, "Bulk load data was expected but not sent. The batch will be terminated.");
            _bulk = null;
            var r = new TdsReader(msg, 0);
            if (r.Byte() != 0x81) throw new SqlError(4804, "While reading current row from host, a premature end-of-message was encountered.");
            var cols = new List<(string Name, TdsReader.TypeInfo Type)>();
            for (int n = r.UShort(); n > 0; n--)
            {
                r.Int(); r.UShort();
                var type = r.Type(withTableName: true);
                cols.Add((r.Chars(r.Byte()), type));
            }
            var identity = Columns(table)?.Where(c => c.Identity).Select(c => c.Name).ToHashSet(StringComparer.OrdinalIgnoreCase) ?? new();
            long count = 0;
            Run("SAVEPOINT bulk_load");
            try
            {
                while (!r.End && r.Byte() == 0xD1)
                {
                    var values = cols.Select(c => r.Value(c.Type, rowText: true)).ToList();
                    var use = Enumerable.Range(0, cols.Count).Where(i => (keepIdentity || !identity.Contains(cols[i].Name)) && (keepNulls || values[i] != null)).ToList();
                    using var cmd = _conn.CreateCommand();
                    cmd.Transaction = _tx;
                    cmd.CommandText = use.Count == 0 ? $"INSERT INTO \"{table}\" DEFAULT VALUES"
                        : $"INSERT INTO \"{table}\" ({string.Join(", ", use.Select(i => "\"" + cols[i].Name + "\""))}) VALUES ({string.Join(", ", use.Select(i => "@p" + i))})";
                    foreach (int i in use) cmd.Parameters.AddWithValue("@p" + i, values[i] ?? DBNull.Value);
                    cmd.ExecuteNonQuery();
                    count++;
                }
                Run("RELEASE bulk_load");
            }
            catch { Run("ROLLBACK TO bulk_load"); Run("RELEASE bulk_load"); throw; }
            w.Done(0x10, 0, count, TdsWriter.TokDone);
        }
        catch (Exception ex)
        {
            var (number, cls, message) = ErrorOf(ex);
            w.Error(number, 1, cls, message);
            w.Done(0x02, 0, 0, TdsWriter.TokDone);
        }
        return w;
    }
}
