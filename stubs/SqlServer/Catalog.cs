// Stand-in for SQL Server (not the real product): the catalog — sys.* and INFORMATION_SCHEMA views,
// OBJECT_ID and friends, views with their T-SQL text (views over other databases live as temp views made
// anew in each session), and the system procedures sp_helptext and sp_columns.
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public sealed partial class Engine
{
    // ---- catalog ------------------------------------------------------------------------

    const string ViewsTable = "__standin_views"; // name, T-SQL text of each view, and whether it reads other databases

    void CreateCatalogViews()
    {
        string db = Database.Replace("'", "''");
        // Unlike SQL Server, sys_indexes gives is_primary_key 0 for every index, and sys_columns
        // marks any column whose SQLite type is INTEGER as an identity, whether or not it counts
        // up.
        Run($@"
CREATE TABLE IF NOT EXISTS main.{ViewsTable} (name TEXT PRIMARY KEY COLLATE NOCASE, tsql TEXT, other_db INT);
CREATE TEMP TABLE sys_databases (name TEXT COLLATE NOCASE, database_id INT, dbid INT, crdate DATETIME, create_date DATETIME, state INT, state_desc TEXT, compatibility_level INT);
CREATE TEMP VIEW standin_objects AS
  SELECT name, type, rowid AS id FROM main.sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite_%' AND name <> '{ViewsTable}'
  UNION ALL SELECT name, type, 1000000 + rowid FROM temp.sqlite_master WHERE type = 'view' AND name IN (SELECT name FROM main.{ViewsTable} WHERE other_db = 1);
CREATE TEMP VIEW ""INFORMATION_SCHEMA_TABLES"" AS SELECT '{db}' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name AS TABLE_NAME,
  CASE type WHEN 'table' THEN 'BASE TABLE' ELSE 'VIEW' END AS TABLE_TYPE FROM standin_objects;
CREATE TEMP VIEW ""INFORMATION_SCHEMA_VIEWS"" AS SELECT '{db}' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, o.name AS TABLE_NAME, v.tsql AS VIEW_DEFINITION
  FROM standin_objects o LEFT JOIN main.{ViewsTable} v ON v.name = o.name WHERE o.type = 'view';
CREATE TEMP VIEW ""INFORMATION_SCHEMA_COLUMNS"" AS SELECT '{db}' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, m.name AS TABLE_NAME, p.name AS COLUMN_NAME,
  p.cid + 1 AS ORDINAL_POSITION, p.dflt_value AS COLUMN_DEFAULT, CASE WHEN p.""notnull"" OR p.pk THEN 'NO' ELSE 'YES' END AS IS_NULLABLE,
  TSQL_TYPEINFO(p.type, 'name') AS DATA_TYPE, TSQL_TYPEINFO(p.type, 'length') AS CHARACTER_MAXIMUM_LENGTH,
  TSQL_TYPEINFO(p.type, 'precision') AS NUMERIC_PRECISION, TSQL_TYPEINFO(p.type, 'scale') AS NUMERIC_SCALE
  FROM standin_objects m JOIN pragma_table_info(m.name) p;
CREATE TEMP VIEW sys_objects AS SELECT name, id AS object_id, id, CASE type WHEN 'table' THEN 'U' ELSE 'V' END AS type,
  CASE type WHEN 'table' THEN 'USER_TABLE' ELSE 'VIEW' END AS type_desc, 1 AS schema_id, 0 AS parent_object_id FROM standin_objects;
CREATE TEMP VIEW sys_tables AS SELECT * FROM sys_objects WHERE type = 'U';
CREATE TEMP VIEW sys_views AS SELECT * FROM sys_objects WHERE type = 'V';
CREATE TEMP VIEW sysobjects AS SELECT name, object_id AS id, type AS xtype, type, 1 AS uid FROM sys_objects;
CREATE TEMP VIEW sys_columns AS SELECT m.id AS object_id, p.name, p.cid + 1 AS column_id, CASE WHEN p.""notnull"" THEN 0 ELSE 1 END AS is_nullable,
  CASE WHEN p.type = 'INTEGER' THEN 1 ELSE 0 END AS is_identity FROM standin_objects m JOIN pragma_table_info(m.name) p;
CREATE TEMP VIEW syscolumns AS SELECT object_id AS id, name, column_id AS colid FROM sys_columns;
CREATE TEMP VIEW sys_indexes AS SELECT i.name, t.rowid AS object_id, CASE WHEN i.sql LIKE 'CREATE UNIQUE%' THEN 1 ELSE 0 END AS is_unique, 0 AS is_primary_key
  FROM main.sqlite_master i JOIN main.sqlite_master t ON t.name = i.tbl_name AND t.type = 'table' WHERE i.type = 'index';");
        LoadOtherDatabaseViews();
    }

    long _viewsVersion = -1;

    /// <summary>Views over other databases can't live in the file (SQLite forbids it): each session makes them as temp views.</summary>
    void LoadOtherDatabaseViews()
    {
        long version = _data.ViewsVersion(Database);
        if (version == _viewsVersion) return;
        var views = new List<(string Name, string Tsql)>();
        using (var cmd = _conn.CreateCommand())
        {
            cmd.CommandText = $"SELECT name, tsql FROM main.{ViewsTable} WHERE other_db = 1";
            using var r = cmd.ExecuteReader();
            while (r.Read()) views.Add((r.GetString(0), r.GetString(1)));
        }
        foreach (var (name, tsql) in views)
        {
            try
            {
                Run($"DROP VIEW IF EXISTS temp.\"{name}\"");
                foreach (var sql in Translator.Translate(ViewHeader.Replace(tsql, $"CREATE VIEW \"{name}\" AS "), this))
                    Run(Regex.Replace(sql, @"^\s*CREATE\s+VIEW", "CREATE TEMP VIEW", RegexOptions.IgnoreCase));
            }
            catch (Exception ex) when (ex is SqliteException or SqlError) { Console.Error.WriteLine($"SqlServer stand-in: view {Database}.{name}: {ex.Message}"); }
        }
        _viewsVersion = version;
    }

    static readonly Regex ViewHeader = new(@"^\s*(?:CREATE\s+OR\s+ALTER|CREATE|ALTER)\s+VIEW\s+((?:\[[^\]]+\]|""[^""]+""|\w+)(?:\s*\.\s*(?:\[[^\]]+\]|""[^""]+""|\w+))*)\s+AS\s+", RegexOptions.IgnoreCase);
    static readonly Regex DropViewRx = new(@"^\s*DROP\s+VIEW\s+(IF\s+EXISTS\s+)?((?:\[[^\]]+\]|""[^""]+""|\w+)(?:\s*\.\s*(?:\[[^\]]+\]|""[^""]+""|\w+))*)\s*$", RegexOptions.IgnoreCase);
    static string LastName(string dotted) => dotted.Split('.')[^1].Trim().Trim('[', ']', '"');

    /// <summary>CREATE / ALTER / CREATE OR ALTER / DROP VIEW. False when stmt is none of them.</summary>
    bool ViewStatement(string stmt)
    {
        var m = ViewHeader.Match(stmt);
        if (m.Success)
        {
            string name = LastName(m.Groups[1].Value);
            bool exists = Scalar($"SELECT count(*) FROM temp.standin_objects WHERE name = '{name.Replace("'", "''")}' COLLATE NOCASE") is > 0L;
            if (exists && Regex.IsMatch(stmt, @"^\s*CREATE\s+VIEW", RegexOptions.IgnoreCase))
                throw new SqlError(2714, $"There is already an object named '{name}' in the database.");
            if (!exists && Regex.IsMatch(stmt, @"^\s*ALTER\s+VIEW", RegexOptions.IgnoreCase))
                throw new SqlError(208, $"Invalid object name '{name}'.");
            DropView(name);
            _otherDatabase = false;
            var sqls = Translator.Translate($"CREATE VIEW \"{name}\" AS " + stmt[m.Length..], this);
            bool other = _otherDatabase;
            foreach (var sql in sqls) Run(other ? Regex.Replace(sql, @"^\s*CREATE\s+VIEW", "CREATE TEMP VIEW", RegexOptions.IgnoreCase) : sql);
            using var cmd = Command($"INSERT OR REPLACE INTO main.{ViewsTable} (name, tsql, other_db) VALUES (@__name, @__tsql, {(other ? 1 : 0)})");
            cmd.Parameters.AddWithValue("@__name", name);
            cmd.Parameters.AddWithValue("@__tsql", Regex.Replace(stmt.Trim(), @"^\s*(CREATE\s+OR\s+ALTER|ALTER)", "CREATE", RegexOptions.IgnoreCase));
            cmd.ExecuteNonQuery();
            if (other) _viewsVersion = _data.ChangeViews(Database);
            return true;
        }
        if ((m = DropViewRx.Match(stmt)).Success)
        {
            string name = LastName(m.Groups[2].Value);
            if (!DropView(name) && !m.Groups[1].Success) throw new SqlError(3701, $"Cannot drop the view '{name}', because it does not exist or you do not have permission.");
            return true;
        }
        return false;
    }

    bool _otherDatabase; // set when a translation reached into another database

    bool DropView(string name)
    {
        string n = name.Replace("\"", "\"\"");
        bool existed = Scalar($"SELECT count(*) FROM temp.standin_objects WHERE type = 'view' AND name = '{name.Replace("'", "''")}' COLLATE NOCASE") is > 0L;
        bool other = Scalar($"SELECT other_db FROM main.{ViewsTable} WHERE name = '{name.Replace("'", "''")}'") is 1L;
        Run($"DROP VIEW IF EXISTS temp.\"{n}\"");
        Run($"DROP VIEW IF EXISTS main.\"{n}\"");
        Run($"DELETE FROM main.{ViewsTable} WHERE name = '{name.Replace("'", "''")}'");
        if (other) _viewsVersion = _data.ChangeViews(Database);
        return existed;
    }

    // ---- system procedures ---------------------------------------------------------------

    static readonly Regex SystemProcRx = new(@"^\s*(?:EXEC(?:UTE)?\s+)?(?:(?:master|sys|dbo)?\.{1,2})?(sp_helptext|sp_columns|sp_tablecollations_\d+)\b\s*([\s\S]*)$", RegexOptions.IgnoreCase);

    /// <summary>sp_tablecollations_100 (the collation of each text column), sp_helptext @objname (the view's T-SQL, line by line, column Text) and
    /// sp_columns @table_name (one row per column; TYPE_NAME says 'int identity' for an identity).</summary>
    bool SystemProcedure(string stmt, TdsWriter w, byte done)
    {
        var m = SystemProcRx.Match(stmt);
        if (!m.Success) return false;
        // Only the first argument is used, so further sp_columns arguments such as @table_owner or
        // @column_name are ignored here, where SQL Server filters by them.
        var arg = SplitTop(m.Groups[2].Value).Select(a => a.Trim()).FirstOrDefault(a => a.Length > 0)
            ?? throw new SqlError(201, $"Procedure or function '{m.Groups[1].Value}' expects a parameter, which was not supplied.");
        arg = Regex.Replace(arg, @"^@\w+\s*=\s*", "");
        // The argument is evaluated as an expression and only the last part of a dotted name is
        // kept, so a database or schema prefix given to sp_helptext or sp_columns is not checked,
        // unlike SQL Server.
        string name = LastName(Convert.ToString(Scalar("SELECT " + arg)) ?? "");
        var saved = _vars;
        _vars = new(StringComparer.OrdinalIgnoreCase) { ["@__name"] = name };
        try
        {
            // sp_tablecollations here reports Latin1_General_CI_AS for every character column,
            // whatever collation the column has, where SQL Server gives each column its own
            // collation.
            if (m.Groups[1].Value.Equals("sp_helptext", StringComparison.OrdinalIgnoreCase))
            {
                if (Scalar($"SELECT tsql FROM main.{ViewsTable} WHERE name = @__name") is not string tsql)
                    throw new SqlError(15009, $"The object '{name}' does not exist in database '{Database}' or is invalid for this operation.");
                var lines = Regex.Split(tsql, @"(?<=\n)");
                w.ColMetadata(new[] { new Column { Name = "Text", Kind = ColKind.NVarChar, Size = 255 } });
                foreach (var line in lines.Where(l => l.Length > 0)) w.Row(new[] { new Column { Name = "Text", Kind = ColKind.NVarChar, Size = 255 } }, new object[] { line });
                w.Done(0x01 | 0x10, 0xC1, lines.Length, done);
            }
            else if (m.Groups[1].Value.StartsWith("sp_tablecollations", StringComparison.OrdinalIgnoreCase)) // asked by SqlBulkCopy
                Execute(@"SELECT p.cid + 1 AS colid, p.name AS name,
  CASE WHEN TSQL_TYPEINFO(p.type, 'name') LIKE '%char%' OR TSQL_TYPEINFO(p.type, 'name') LIKE '%text%' THEN X'0904D00034' END AS tds_collation,
  CASE WHEN TSQL_TYPEINFO(p.type, 'name') LIKE '%char%' OR TSQL_TYPEINFO(p.type, 'name') LIKE '%text%' THEN 'Latin1_General_CI_AS' END AS collation_name
  FROM pragma_table_info(@__name) p ORDER BY p.cid", w, done);
            else
                Execute($@"SELECT '{Database.Replace("'", "''")}' AS TABLE_QUALIFIER, 'dbo' AS TABLE_OWNER, m.name AS TABLE_NAME, p.name AS COLUMN_NAME,
  TSQL_TYPEINFO(p.type, 'name') || CASE WHEN p.type = 'INTEGER' THEN ' identity' ELSE '' END AS TYPE_NAME,
  TSQL_TYPEINFO(p.type, 'precision') AS PRECISION, TSQL_TYPEINFO(p.type, 'length') AS LENGTH, TSQL_TYPEINFO(p.type, 'scale') AS SCALE,
  CASE WHEN p.""notnull"" OR p.pk THEN 0 ELSE 1 END AS NULLABLE, p.dflt_value AS COLUMN_DEF, p.cid + 1 AS ORDINAL_POSITION,
  CASE WHEN p.""notnull"" OR p.pk THEN 'NO' ELSE 'YES' END AS IS_NULLABLE
  FROM temp.standin_objects m JOIN pragma_table_info(m.name) p WHERE m.name = @__name COLLATE NOCASE ORDER BY p.cid", w, done);
        }
        finally { _vars = saved; }
        return true;
    }

    void RefreshDatabases()
    {
        Run("DELETE FROM temp.sys_databases");
        int id = 0;
        foreach (var n in _data.Names())
        {
            id++;
            using var cmd = _conn.CreateCommand();
            cmd.Transaction = _tx;
            // Every database is listed as ONLINE with compatibility level 150, and its creation
            // date is taken from its file's creation time.
            cmd.CommandText = "INSERT INTO temp.sys_databases VALUES (@n, @id, @id, @d, @d, 0, 'ONLINE', 150)";
            cmd.Parameters.AddWithValue("@n", n);
            cmd.Parameters.AddWithValue("@id", id);
            cmd.Parameters.AddWithValue("@d", Values.DateText(File.GetCreationTime(_data.FileOf(n))));
            cmd.ExecuteNonQuery();
        }
    }

    public long? ObjectId(string name)
    {
        var parts = name.Split('.').Select(p => p.Trim().Trim('[', ']', '"')).ToArray();
        string table = parts[^1];
        // The schema part of a name is ignored, so OBJECT_ID('other.t') finds t where SQL Server
        // returns NULL for an unknown schema; a name starting with # is looked up among temp
        // objects, and a third part naming another known database attaches that database first.
        string schema = table.StartsWith('#') ? "temp" : parts.Length >= 3 && parts[0].Length > 0 && !parts[0].Equals(Database, StringComparison.OrdinalIgnoreCase) ? parts[0] : "main";
        if (schema != "main" && schema != "temp") { if (_data.FileOf(schema) == null) return null; Attach(schema); }
        using var cmd = _conn.CreateCommand();
        cmd.Transaction = _tx;
        cmd.CommandText = $"SELECT rowid FROM \"{schema}\".sqlite_master WHERE name = @n COLLATE NOCASE AND type IN ('table','view','index')";
        cmd.Parameters.AddWithValue("@n", table);
        return cmd.ExecuteScalar() as long?;
    }

    /// <summary>INDEXPROPERTY(object_id, index, …): the index's id when the table has an index of that name, else NULL.</summary>
    public long? IndexId(long? objectId, string index)
    {
        using var cmd = _conn.CreateCommand();
        cmd.Transaction = _tx;
        cmd.CommandText = "SELECT i.rowid FROM sqlite_master i JOIN sqlite_master t ON t.name = i.tbl_name WHERE i.type = 'index' AND i.name = @i COLLATE NOCASE AND t.rowid = @t";
        cmd.Parameters.AddWithValue("@i", index);
        cmd.Parameters.AddWithValue("@t", (object)objectId ?? DBNull.Value);
        return cmd.ExecuteScalar() as long?;
    }

    public long? ColLength(string table, string column)
    {
        using var cmd = _conn.CreateCommand();
        cmd.Transaction = _tx;
        cmd.CommandText = "SELECT type FROM pragma_table_info(@t) WHERE name = @c COLLATE NOCASE";
        cmd.Parameters.AddWithValue("@t", table.Split('.')[^1].Trim('[', ']', '"'));
        cmd.Parameters.AddWithValue("@c", column);
        if (cmd.ExecuteScalar() is not string type) return null;
        var m = Regex.Match(type, @"_(\d+|MAX)");
        bool unicode = type.StartsWith("N", StringComparison.OrdinalIgnoreCase);
        // Unlike COL_LENGTH in SQL Server, which gives a type's own size (4 for int, 1 for bit),
        // this returns 8 for every type without a length and 16 for text types; MAX gives -1, and
        // an N type doubles its declared length, so NVARCHAR_50 gives 100.
        return m.Success ? (m.Groups[1].Value == "MAX" ? -1 : long.Parse(m.Groups[1].Value) * (unicode ? 2 : 1)) : type.Contains("TEXT", StringComparison.OrdinalIgnoreCase) ? 16 : 8;
    }

    public long? DbId(string name) => _data.Names().Select((n, i) => (n, i)).Where(x => x.n.Equals(name, StringComparison.OrdinalIgnoreCase)).Select(x => (long?)x.i + 1).FirstOrDefault();

}
