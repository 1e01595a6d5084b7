// Stand-in for SQL Server (not the real product): runs the statements of one session's batches on
// SQLite — control flow (IF/ELSE, BEGIN…END), variables, transactions, USE, CREATE/DROP DATABASE,
// the catalog views — and writes the TDS reply.
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public sealed partial class Engine : IDisposable, ITranslationContext
{
    readonly DataFolder _data;
    SqliteConnection _conn;
    SqliteTransaction _tx;
    readonly HashSet<string> _attached = new(StringComparer.OrdinalIgnoreCase);
    Dictionary<string, object> _vars = new(StringComparer.OrdinalIgnoreCase);
    long _rowCount;
    bool _browse, _fmtOnly, _noCount;
    static long _nextTx;
    static int _nextSpid = 50;
    readonly int _spid = Interlocked.Increment(ref _nextSpid);

    public string Database { get; private set; }
    public long TransactionId { get; private set; }

    public Engine(DataFolder data, string database)
    {
        _data = data;
        Open(database);
    }

    void Open(string database)
    {
        var file = _data.FileOf(database) ?? throw new SqlError(911, $"Database '{database}' does not exist. Make sure that the name is entered correctly.");
        if (_tx != null) throw new SqlError(226, "USE is not allowed in a transaction.");
        _conn?.Dispose();
        _attached.Clear();
        Database = _data.CanonicalName(database);
        _conn = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = file, Pooling = false, DefaultTimeout = 30 }.ToString());
        _conn.Open();
        Values.Register(_conn, this);
        // Foreign keys are not enforced on this connection, unlike SQL Server, which checks
        // FOREIGN KEY constraints on every insert, update and delete by default.
        Run("PRAGMA foreign_keys=OFF");
        _viewsVersion = -1;
        CreateCatalogViews();
    }

    public void Dispose() { _tx?.Dispose(); _conn?.Dispose(); }

    /// <summary>sp_reset_connection: back to the login's database, no open transaction, default SET options.</summary>
    public void Reset(string database)
    {
        if (_tx != null) Rollback();
        _browse = _fmtOnly = _noCount = false;
        if (!database.Equals(Database, StringComparison.OrdinalIgnoreCase)) Open(database);
    }

    void Run(string sql)
    {
        using var cmd = _conn.CreateCommand();
        cmd.Transaction = _tx;
        cmd.CommandText = sql;
        cmd.ExecuteNonQuery();
    }

    public void Attach(string database)
    {
        if (database.Equals("temp", StringComparison.OrdinalIgnoreCase)) return;
        _otherDatabase = true;
        if (_attached.Contains(database)) return;
        var file = _data.FileOf(database) ?? throw new SqlError(208, $"Invalid object name: database '{database}' does not exist.");
        using var cmd = _conn.CreateCommand();
        cmd.CommandText = "ATTACH DATABASE @f AS \"" + _data.CanonicalName(database) + "\"";
        cmd.Parameters.AddWithValue("@f", file);
        cmd.ExecuteNonQuery();
        _attached.Add(database);
    }

    Dictionary<string, object> _args;
    public bool IsStringParameter(string name) => (_args != null && _args.TryGetValue(name, out var v) || _vars.TryGetValue(name, out v)) && v is string;

    long _schemaVersion = -1;
    Dictionary<string, List<(string Name, string Type, bool Identity)>> _tables;

    /// <summary>Declared column types of the current database, read again when its schema changed.</summary>
    Dictionary<string, List<(string Name, string Type, bool Identity)>> Tables()
    {
        using var v = _conn.CreateCommand();
        v.Transaction = _tx;
        v.CommandText = "PRAGMA schema_version";
        long version = (long)v.ExecuteScalar();
        if (_tables != null && version == _schemaVersion) return _tables;
        _tables = new(StringComparer.OrdinalIgnoreCase);
        v.CommandText = "SELECT m.name, p.name, p.type, p.pk, m.sql FROM main.sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table' ORDER BY m.name, p.cid";
        using var r = v.ExecuteReader();
        while (r.Read())
        {
            if (!_tables.TryGetValue(r.GetString(0), out var list)) _tables[r.GetString(0)] = list = new();
            string type = r.GetString(2);
            bool identity = r.GetInt64(3) == 1 && type.Equals("INTEGER", StringComparison.OrdinalIgnoreCase);
            if (identity) // "ID" INTEGER /*bigint*/ PRIMARY KEY: the T-SQL type, see Translator.CreateTable
            {
                var m = Regex.Match(r.GetString(4), $@"(?:""{Regex.Escape(r.GetString(1))}""|\b{Regex.Escape(r.GetString(1))})\s+INTEGER\s*/\*(\w+)\*/", RegexOptions.IgnoreCase);
                type = m.Success ? m.Groups[1].Value : "int";
            }
            list.Add((r.GetString(1), type, identity));
        }
        _schemaVersion = version;
        return _tables;
    }

    public IReadOnlyList<(string Name, string Type, bool Identity)> Columns(string table) => Tables().TryGetValue(table, out var list) ? list : null;

    public string ColumnType(string column)
    {
        var types = Tables().Values.SelectMany(l => l).Where(c => c.Name.Equals(column, StringComparison.OrdinalIgnoreCase))
            .Select(c => Regex.Match(c.Type.ToUpperInvariant(), @"^[A-Z0-9]+").Value).Distinct().ToList();
        return types.Count == 1 ? types[0] : null;
    }

    // ---- transactions -------------------------------------------------------------------

    public void Begin()
    {
        if (_tx != null) { _tranNesting++; return; }
        // BEGIN TRAN takes SQLite's write lock on the whole database file at once, so a second
        // session's BEGIN TRAN waits until the first one ends; SQL Server locks only the rows and
        // pages a transaction touches.
        _tx = _conn.BeginTransaction(deferred: false); // IMMEDIATE: two writers wait for each other instead of deadlocking
        TransactionId = Interlocked.Increment(ref _nextTx);
        _tranNesting = 1;
    }
    int _tranNesting;

    public void Commit()
    {
        if (_tx == null) throw new SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        if (--_tranNesting > 0) return;
        _tx.Commit(); _tx.Dispose(); _tx = null; TransactionId = 0;
    }

    public void Rollback()
    {
        if (_tx == null) throw new SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        _tx.Rollback(); _tx.Dispose(); _tx = null; TransactionId = 0; _tranNesting = 0;
    }

    // ---- batches ------------------------------------------------------------------------

    /// <summary>Runs a batch (or the statement of sp_executesql with its arguments) and writes the reply.
    /// The first failing statement ends the batch with an ERROR token.</summary>
    public TdsWriter ExecuteBatch(string sql, Dictionary<string, object> args, bool rpc)
    {
        var w = new TdsWriter();
        byte doneToken = rpc ? TdsWriter.TokDoneInProc : TdsWriter.TokDone;
        _vars = new(StringComparer.OrdinalIgnoreCase);
        _args = args;
        try
        {
            var pieces = Splitter.Split(sql);
            // The first failing statement ends the whole batch here, unlike SQL Server, where most
            // statement errors, such as a constraint violation, end only that statement and the
            // batch goes on.
            try { for (int i = 0; i < pieces.Count;) i = Step(pieces, i, true, w, doneToken); }
            catch (ReturnException) { }
            if (rpc) { w.ReturnStatus(0); w.Done(0, 0, 0, TdsWriter.TokDoneProc); }
            else w.Done(0, 0, 0, TdsWriter.TokDone);
        }
        catch (Exception ex)
        {
            var (number, cls, msg) = ErrorOf(ex);
            w.Error(number, 1, cls, msg);
            w.Done(0x02, 0, 0, rpc ? TdsWriter.TokDoneProc : TdsWriter.TokDone);
            if (Environment.GetEnvironmentVariable("SQLSTANDIN_TRACE") == "1") Console.Error.WriteLine($"error {number}: {msg}\n  in: {sql}\n{ex.StackTrace}");
        }
        finally { _args = null; }
        return w;
    }

    /// <summary>For --init scripts: null when the batch ran, else the error.</summary>
    public string RunScriptBatch(string sql)
    {
        try
        {
            _vars = new(StringComparer.OrdinalIgnoreCase);
            var pieces = Splitter.Split(sql);
            var w = new TdsWriter();
            for (int i = 0; i < pieces.Count;) i = Step(pieces, i, true, w, TdsWriter.TokDone);
            return null;
        }
        catch (Exception ex) { return ErrorOf(ex).Message + "\n  in: " + sql.Trim(); }
    }

    /// <summary>
    /// Any SQLite error that no case below maps comes back as number 50000, which SQL Server uses
    /// for RAISERROR with a message string, rather than the engine's own error number for that
    /// failure.
    /// </summary>
    static (int Number, byte Class, string Message) ErrorOf(Exception ex) => ex switch
    {
        SqlError e => (e.Number, e.Class, e.Message),
        SqliteException e when e.Message.Contains("no such table") =>
            (208, 16, $"Invalid object name '{Regex.Match(e.Message, @"no such table: (?:\w+\.)?(.*)$").Groups[1].Value.TrimEnd('.', '\'')}'."),
        SqliteException e when e.Message.Contains("no such column") =>
            (207, 16, $"Invalid column name '{Regex.Match(e.Message, @"no such column: (.*?)'?\.?$").Groups[1].Value}'."),
        SqliteException e when e.SqliteErrorCode == 19 && e.Message.Contains("UNIQUE") => (2627, 14, "Violation of PRIMARY KEY or UNIQUE KEY constraint. " + e.Message),
        SqliteException e when e.SqliteErrorCode == 19 && e.Message.Contains("NOT NULL") =>
            (515, 16, $"Cannot insert the value NULL into column '{Regex.Match(e.Message, @"NOT NULL constraint failed: (.*?)'?\.?$").Groups[1].Value}'; column does not allow nulls."),
        SqliteException e when e.SqliteErrorCode == 1 && e.Message.Contains("syntax error") => (102, 15, "Incorrect syntax: " + e.Message),
        SqliteException e => (50000, 16, e.Message),
        InvalidOperationException e when e.Message.StartsWith("Must add values for the following parameters") =>
            (137, 15, $"Must declare the scalar variable \"{Regex.Match(e.Message, @"@\w+").Value}\"."),
        _ => (50000, 16, ex.Message),
    };

    static string Head(string piece) => Regex.Match(piece, @"^\s*(\w+)").Groups[1].Value.ToUpperInvariant();

    /// <summary>Runs (or, when run is false, skips) the piece at i with what belongs to it; returns the index after.</summary>
    int Step(List<string> p, int i, bool run, TdsWriter w, byte done)
    {
        string head = Head(p[i]);
        if (head == "IF")
        {
            bool cond = run && Condition(Regex.Replace(p[i], @"^\s*IF\b", "", RegexOptions.IgnoreCase));
            int next = i + 1 < p.Count ? Step(p, i + 1, run && cond, w, done) : i + 1;
            if (next < p.Count && Head(p[next]) == "ELSE") next = next + 1 < p.Count ? Step(p, next + 1, run && !cond, w, done) : next + 1;
            return next;
        }
        if (head == "BEGIN" && Regex.IsMatch(p[i], @"^\s*BEGIN\s*$", RegexOptions.IgnoreCase))
        {
            i++;
            while (i < p.Count && !Regex.IsMatch(p[i], @"^\s*END\s*$", RegexOptions.IgnoreCase)) i = Step(p, i, run, w, done);
            return i + 1;
        }
        // SQL Server runs WHILE loops; here any WHILE fails the batch with error 50000.
        if (head == "WHILE") throw new SqlError(50000, "WHILE is not supported by the SQL Server stand-in.");
        if (run) Statement(p[i], w, done);
        return i + 1;
    }

    bool Condition(string cond)
    {
        var v = Scalar($"SELECT CASE WHEN {cond} THEN 1 ELSE 0 END");
        return v is long l && l != 0;
    }

    object Scalar(string tsql)
    {
        object result = null;
        foreach (var sql in Translator.Translate(tsql, this))
        {
            using var cmd = Command(sql);
            result = cmd.ExecuteScalar();
        }
        return result is DBNull ? null : result;
    }

    SqliteCommand Command(string sql)
    {
        LoadOtherDatabaseViews();
        if (sql.Contains("sys_databases", StringComparison.OrdinalIgnoreCase)) RefreshDatabases();
        var cmd = _conn.CreateCommand();
        cmd.Transaction = _tx;
        cmd.CommandText = sql;
        var all = new Dictionary<string, object>(_args ?? new(), StringComparer.OrdinalIgnoreCase);
        foreach (var (k, v) in _vars) all[k] = v; // a name may be bound once only
        all["@__rowcount"] = _rowCount;
        all["@__trancount"] = _tx == null ? 0 : _tranNesting;
        all["@__spid"] = _spid;
        foreach (var (k, v) in all) cmd.Parameters.AddWithValue(k, Values.ToSqlite(v));
        return cmd;
    }

    /// <summary>
    /// Apart from NOCOUNT, FMTONLY and NO_BROWSETABLE, which Statement records first, these SET
    /// options are accepted and change nothing. So are GRANT, DENY, REVOKE, ALTER DATABASE,
    /// CHECKPOINT and DBCC. SQL Server applies all of them; for example, IDENTITY_INSERT and
    /// XACT_ABORT have no effect here.
    /// </summary>
    static readonly Regex NoOp = new(@"^\s*(SET\s+(NOCOUNT|ANSI_\w+|QUOTED_IDENTIFIER|DATEFORMAT|DATEFIRST|XACT_ABORT|TRANSACTION|LANGUAGE|ARITHABORT|CONCAT_NULL_YIELDS_NULL|NUMERIC_ROUNDABORT|FMTONLY|NO_BROWSETABLE|TEXTSIZE|IDENTITY_INSERT|LOCK_TIMEOUT|DEADLOCK_PRIORITY|IMPLICIT_TRANSACTIONS|CURSOR_CLOSE_ON_COMMIT|ROWCOUNT\s+0)\b|GRANT\b|DENY\b|REVOKE\b|ALTER\s+DATABASE\b|CHECKPOINT\b|DBCC\b)", RegexOptions.IgnoreCase);

    void Statement(string stmt, TdsWriter w, byte done)
    {
        string head = Head(stmt);
        Match m;
        if ((m = Regex.Match(stmt, @"^\s*SET\s+(NO_BROWSETABLE|FMTONLY)\s+(ON|OFF)\s*$", RegexOptions.IgnoreCase)).Success)
        {
            bool on = m.Groups[2].Value.Equals("ON", StringComparison.OrdinalIgnoreCase);
            if (m.Groups[1].Value.Equals("FMTONLY", StringComparison.OrdinalIgnoreCase)) _fmtOnly = on; else _browse = on;
        }
        if ((m = Regex.Match(stmt, @"^\s*SET\s+NOCOUNT\s+(ON|OFF)\s*$", RegexOptions.IgnoreCase)).Success)
            _noCount = m.Groups[1].Value.Equals("ON", StringComparison.OrdinalIgnoreCase);
        if (NoOp.IsMatch(stmt)) { w.Done(0x01, 0, 0, done); return; }
        if (_fmtOnly && head != "SELECT") { w.Done(0x01, 0, 0, done); return; } // FMTONLY: describe result sets, change nothing
        if ((m = AlterTableRx.Match(stmt)).Success && AlterTable(m.Groups[1].Value.Split('.')[^1].Trim().Trim('[', ']', '"'), m.Groups[2].Value.Trim()))
        {
            w.Done(0x01, 0, 0, done);
            return;
        }
        if ((m = Regex.Match(stmt, @"^\s*USE\s+\[?([^\]\s;]+)\]?\s*$", RegexOptions.IgnoreCase)).Success)
        {
            string old = Database;
            Open(m.Groups[1].Value);
            w.EnvChange(1, Database, old);
            w.Info(5701, 2, 0, $"Changed database context to '{Database}'.");
            w.Done(0x01, 0, 0, done);
            return;
        }
        if ((m = Regex.Match(stmt, @"^\s*(CREATE|DROP)\s+DATABASE\s+\[?([^\]\s;]+)\]?", RegexOptions.IgnoreCase)).Success)
        {
            if (m.Groups[1].Value.Equals("CREATE", StringComparison.OrdinalIgnoreCase)) _data.Create(m.Groups[2].Value);
            else
            {
                if (m.Groups[2].Value.Equals(Database, StringComparison.OrdinalIgnoreCase)) throw new SqlError(3702, $"Cannot drop database \"{Database}\" because it is currently in use.");
                _data.Drop(m.Groups[2].Value);
            }
            w.Done(0x01, 0, 0, done);
            return;
        }
        if ((m = Regex.Match(stmt, @"^\s*(BEGIN\s+(?:DISTRIBUTED\s+)?TRAN(?:SACTION)?|COMMIT|ROLLBACK)\b", RegexOptions.IgnoreCase)).Success)
        {
            if (head == "BEGIN") Begin(); else if (head == "COMMIT") Commit(); else Rollback();
            w.Done(0x01, 0, 0, done);
            return;
        }
        if (head == "DECLARE")
        {
            // SQL Server supports table variables and cursors; here declaring either one fails
            // with error 50000.
            if (Regex.IsMatch(stmt, @"@\w+\s+(AS\s+)?TABLE\b|\bCURSOR\b", RegexOptions.IgnoreCase)) throw new SqlError(50000, "Table variables and cursors are not supported by the SQL Server stand-in.");
            foreach (var decl in SplitTop(Regex.Replace(stmt, @"^\s*DECLARE\s+", "", RegexOptions.IgnoreCase)))
            {
                var d = Regex.Match(decl, @"^\s*(@\w+)\s+(?:AS\s+)?([\w]+(?:\s*\([^)]*\))?)\s*(?:=\s*([\s\S]+))?$");
                if (!d.Success) throw new SqlError(102, $"Incorrect syntax near '{decl.Trim()}'.");
                _vars[d.Groups[1].Value] = d.Groups[3].Success ? Typed(d.Groups[2].Value, Scalar("SELECT " + d.Groups[3].Value)) : null;
            }
            w.Done(0x01, 0, 0, done);
            return;
        }
        if ((m = Regex.Match(stmt, @"^\s*SET\s+(@\w+)\s*=\s*([\s\S]+)$", RegexOptions.IgnoreCase)).Success)
        {
            // The value is stored as the expression yields it and is not converted to the
            // variable's declared type, unlike SQL Server, which converts on every assignment.
            // Only DECLARE … = converts here.
            _vars[m.Groups[1].Value] = Scalar("SELECT " + m.Groups[2].Value);
            w.Done(0x01, 0, 0, done);
            return;
        }
        if ((m = Regex.Match(stmt, @"^\s*SELECT\s+(@\w+\s*=[\s\S]*)$", RegexOptions.IgnoreCase)).Success)
        {
            SelectIntoVariables(m.Groups[1].Value);
            w.Done(0x01, 0, 0, done);
            return;
        }
        if (head == "PRINT")
        {
            w.Info(0, 1, 0, Convert.ToString(Scalar("SELECT " + stmt.Trim()[5..])) ?? "");
            w.Done(0x01, 0, 0, done);
            return;
        }
        if (head == "RAISERROR" && (m = Regex.Match(stmt, @"^\s*RAISERROR\s*\(\s*(N?'(?:[^']|'')*'|@\w+)\s*,\s*(\d+)", RegexOptions.IgnoreCase)).Success)
        {
            string msg = Convert.ToString(Scalar("SELECT " + m.Groups[1].Value));
            int severity = int.Parse(m.Groups[2].Value);
            // A severity above 10 ends the batch as an error here. SQL Server's RAISERROR outside
            // TRY…CATCH sends the error and continues with the next statement. The state, any
            // further arguments and printf-style substitution in the message are ignored here.
            if (severity > 10) throw new SqlError(50000, msg, (byte)severity);
            w.Info(50000, 1, (byte)severity, msg);
            w.Done(0x01, 0, 0, done);
            return;
        }
        if ((m = Regex.Match(stmt, @"^\s*EXEC(?:UTE)?\s+(?:dbo\.)?sp_executesql\s+(N?'(?:[^']|'')*')\s*(?:,\s*N?'(?:[^']|'')*'\s*((?:,[\s\S]*)?))?$", RegexOptions.IgnoreCase)).Success)
        {
            ExecuteSql(Convert.ToString(Scalar("SELECT " + m.Groups[1].Value)), m.Groups[2].Value, w, done);
            return;
        }
        if (ViewStatement(stmt)) { w.Done(0x01, 0, 0, done); return; }
        if ((m = Regex.Match(stmt, @"^\s*INSERT\s+BULK\s+((?:\[[^\]]+\]|""[^""]+""|\w+)(?:\s*\.\s*(?:\[[^\]]+\]|""[^""]+""|\w+))*)[\s\S]*?(?:\bWITH\s*\(([^)]*)\))?\s*$", RegexOptions.IgnoreCase)).Success)
        {
            _bulk = (LastName(m.Groups[1].Value), Regex.IsMatch(m.Groups[2].Value, @"\bKEEPIDENTITY\b", RegexOptions.IgnoreCase), Regex.IsMatch(m.Groups[2].Value, @"\bKEEP_NULLS\b", RegexOptions.IgnoreCase));
            w.Done(0x01, 0, 0, done);
            return;
        }
        if (SystemProcedure(stmt, w, done)) return;
        // Every other procedure call fails with 2812, because CREATE PROCEDURE keeps nothing here.
        // Only sp_executesql and what SystemProcedure accepts can run.
        if (head is "EXEC" or "EXECUTE")
            throw new SqlError(2812, $"Could not find stored procedure '{Regex.Match(stmt, @"^\s*EXEC(?:UTE)?\s+(?:@\w+\s*=\s*)?([^\s(]+)", RegexOptions.IgnoreCase).Groups[1].Value}'.");
        if (head == "RETURN") throw new ReturnException();
        // CREATE or ALTER of procedures, functions, triggers, types, schemas, users, logins, roles
        // and synonyms is only logged to stderr and reported as done, whereas SQL Server creates
        // or changes the object.
        if (Regex.IsMatch(stmt, @"^\s*(CREATE|ALTER)\s+(PROC|PROCEDURE|FUNCTION|TRIGGER|TYPE|SCHEMA|USER|LOGIN|ROLE|SYNONYM)\b", RegexOptions.IgnoreCase))
        {
            Console.Error.WriteLine("SqlServer stand-in: skipped (not supported): " + stmt.Trim().Split('\n')[0]);
            w.Done(0x01, 0, 0, done);
            return;
        }

        var types = ExpressionTypes(stmt);
        foreach (var sql in Translator.Translate(stmt, this)) Execute(sql, w, done, types);
    }

    /// <summary>Runs one SQLite statement and writes its result set or row count.</summary>
    void Execute(string sql, TdsWriter w, byte done, (Dictionary<string, string> ByName, Dictionary<int, string> ByPosition) types = default)
    {
        using var cmd = Command(sql);
        using var reader = cmd.ExecuteReader();
        if (reader.FieldCount == 0)
        {
            _rowCount = Math.Max(0, reader.RecordsAffected);
            bool dml = Regex.IsMatch(sql, @"^\s*(INSERT|UPDATE|DELETE|REPLACE)\b", RegexOptions.IgnoreCase); // DDL has no row count
            if (dml && reader.RecordsAffected >= 0 && !_noCount) w.Done(0x01 | 0x10, 0xC3, reader.RecordsAffected, done);
            else w.Done(0x01, 0, 0, done);
            return;
        }
        var declared = Enumerable.Range(0, reader.FieldCount).Select(reader.GetDataTypeName).ToArray();
        var rows = new List<object[]>();
        while (reader.Read())
        {
            var row = new object[reader.FieldCount];
            for (int c = 0; c < row.Length; c++) row[c] = reader.IsDBNull(c) ? null : reader.GetValue(c);
            rows.Add(row);
        }
        for (int c = 0; c < declared.Length; c++) // an expression's type from its CAST / CONVERT, as SQL Server types it
            if (declared[c] is "INTEGER" or "TEXT" or "REAL" or "BLOB"
                && (types.ByPosition?.TryGetValue(c, out var t) == true || types.ByName?.TryGetValue(reader.GetName(c), out t) == true))
                declared[c] = t;
        var cols = Enumerable.Range(0, reader.FieldCount).Select(c => Values.ColumnFor(ColumnName(reader.GetName(c)), declared[c], rows.Select(r => r[c]))).ToList();
        DescribeBaseColumns(reader, cols);
        w.ColMetadata(cols, _browse);
        if (_browse) w.BrowseInfo(cols);
        if (_fmtOnly) rows.Clear();
        foreach (var row in rows) w.Row(cols, row.Select((v, c) => Values.Convert(cols[c], v)).ToArray());
        _rowCount = rows.Count;
        w.Done(_noCount ? 0x01 : 0x01 | 0x10, 0xC1, rows.Count, done);
    }

    static readonly string TypeName = @"((?:big|small|tiny)?int|bit|float|real|decimal|numeric|money|smallmoney|n?varchar|n?char|n?text|datetime2?|smalldatetime|date|time|uniqueidentifier|varbinary|binary)(?:\s*\(\s*(\d+|max)\s*(?:,\s*(\d+)\s*)?\))?";
    static readonly Regex CastAlias = new($@"\bAS\s+{TypeName}\s*\)\s*(?:END\s+)?(?:AS\s+)?(\[[^\]]+\]|""[^""]+""|\w+)", RegexOptions.IgnoreCase | RegexOptions.Compiled);
    static readonly Regex ConvertAlias = new($@"\bCONVERT\s*\(\s*{TypeName}\s*,[^()]*(?:\([^()]*\)[^()]*)*\)\s*(?:END\s+)?(?:AS\s+)?(\[[^\]]+\]|""[^""]+""|\w+)", RegexOptions.IgnoreCase | RegexOptions.Compiled);

    /// <summary>SQLite gives expressions no type. Result columns named after a CAST(… AS type) / CONVERT(type, …) /
    /// CASE … THEN CAST(…) END (also inside derived tables), and SCOPE_IDENTITY() (numeric(38,0)) get SQL Server's
    /// type, in the declared-type form of Values.ColumnFor.</summary>
    static (Dictionary<string, string>, Dictionary<int, string>) ExpressionTypes(string stmt)
    {
        var byName = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        var byPosition = new Dictionary<int, string>();
        if (!Regex.IsMatch(stmt, @"^\s*SELECT\b", RegexOptions.IgnoreCase)) return (byName, byPosition);
        static string Declared(Match m) => m.Groups[1].Value.ToUpperInvariant() + (m.Groups[2].Success ? "_" + m.Groups[2].Value.ToUpperInvariant() : "") + (m.Groups[3].Success ? "_" + m.Groups[3].Value : "");
        foreach (Match m in CastAlias.Matches(stmt)) byName.TryAdd(m.Groups[4].Value.Trim('[', ']', '"'), Declared(m));
        foreach (Match m in ConvertAlias.Matches(stmt)) byName.TryAdd(m.Groups[4].Value.Trim('[', ']', '"'), Declared(m));
        string list = Regex.Replace(stmt, @"^\s*SELECT\s+", "", RegexOptions.IgnoreCase);
        for (int k = 0, depth = 0; k < list.Length; k++) // the select list ends at the FROM outside parentheses
        {
            if (list[k] == '(') depth++;
            else if (list[k] == ')') depth--;
            else if (list[k] == '\'') k = list.IndexOf('\'', k + 1) is int q and >= 0 ? q : list.Length;
            else if (depth == 0 && k > 0 && char.IsWhiteSpace(list[k - 1]) && Regex.IsMatch(list[k..Math.Min(list.Length, k + 5)], @"^FROM\s", RegexOptions.IgnoreCase)) { list = list[..k]; break; }
        }
        int i = 0;
        foreach (var item in SplitTop(list))
        {
            var id = Regex.Match(item, @"^\s*(SCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY|IDENT_CURRENT\s*\([^)]*\))(\s+(AS\s+)?\S+)?\s*$", RegexOptions.IgnoreCase);
            Match cast;
            if (id.Success) byPosition[i] = "NUMERIC_38_0";
            else if ((cast = Regex.Match(item, $@"\bAS\s+{TypeName}\s*\)\s*(?:END\s*)?(?:(?:AS\s+)?(?:\[[^\]]+\]|""[^""]+""|\w+))?\s*$", RegexOptions.IgnoreCase)).Success
                  || (cast = Regex.Match(item, $@"^\s*CONVERT\s*\(\s*{TypeName}\s*,", RegexOptions.IgnoreCase)).Success)
                byPosition[i] = Declared(cast); // CAST(… AS bit), CASE … THEN CAST(1 AS bit) … END without an alias
            i++;
        }
        return (byName, byPosition);
    }

    /// <summary>Nullability, identity, key and base table of the columns that come straight from a table.</summary>
    void DescribeBaseColumns(SqliteDataReader reader, List<Column> cols)
    {
        var schema = reader.GetSchemaTable();
        for (int i = 0; i < cols.Count && i < schema.Rows.Count; i++)
        {
            var r = schema.Rows[i];
            if (r["BaseTableName"] is not string table || table.Length == 0 || r["BaseColumnName"] is not string column) continue;
            cols[i].BaseTable = table;
            cols[i].BaseColumn = column;
            cols[i].Nullable = r["AllowDBNull"] is not false;
            cols[i].Key = r["IsKey"] is true;
            cols[i].Identity = r["IsAutoIncrement"] is true;
            if (cols[i].Identity && Columns(table)?.FirstOrDefault(c => c.Name.Equals(column, StringComparison.OrdinalIgnoreCase)).Type is string type)
                cols[i].Kind = type switch { "bigint" => ColKind.BigInt, "smallint" => ColKind.SmallInt, "tinyint" => ColKind.TinyInt, _ => ColKind.Int };
        }
    }

    /// <summary>An expression without alias has no name on SQL Server.</summary>
    static string ColumnName(string sqliteName) => Regex.IsMatch(sqliteName, @"^[\p{L}_#@][\p{L}\d_#$@ ]*$") ? sqliteName : "";

    void SelectIntoVariables(string body)
    {
        // SELECT @a = expr, @b = expr [FROM …]: the last row's values
        var items = new List<(string Var, string Expr)>();
        string list = body, rest = "";
        int depth = 0;
        for (int i = 0; i < body.Length; i++)
        {
            if (body[i] == '(') depth++; else if (body[i] == ')') depth--;
            else if (depth == 0 && Regex.IsMatch(body[i..Math.Min(body.Length, i + 6)], @"^\s(FROM|WHERE|ORDER)\s", RegexOptions.IgnoreCase)) { list = body[..i]; rest = body[i..]; break; }
        }
        foreach (var part in SplitTop(list))
        {
            var m = Regex.Match(part, @"^\s*(@\w+)\s*=\s*([\s\S]+)$");
            if (!m.Success) throw new SqlError(141, "A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.");
            items.Add((m.Groups[1].Value, m.Groups[2].Value));
        }
        foreach (var sql in Translator.Translate("SELECT " + string.Join(", ", items.Select(x => x.Expr)) + " " + rest, this))
        {
            using var cmd = Command(sql);
            using var reader = cmd.ExecuteReader();
            int n = 0;
            while (reader.Read())
            {
                n++;
                for (int c = 0; c < items.Count; c++) _vars[items[c].Var] = reader.IsDBNull(c) ? null : reader.GetValue(c);
            }
            _rowCount = n;
        }
    }

    /// <summary>EXEC sp_executesql N'stmt', N'@a type', @a = value, … inside a batch.</summary>
    void ExecuteSql(string sql, string assignments, TdsWriter w, byte done)
    {
        var inner = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        foreach (var a in SplitTop(assignments.TrimStart(',')).Where(a => a.Trim().Length > 0))
        {
            // OUTPUT arguments are evaluated as plain inputs and never copied back, unlike SQL
            // Server, where sp_executesql sets the caller's OUTPUT variables when the statement
            // ends.
            var m = Regex.Match(a, @"^\s*(@\w+)\s*=\s*([\s\S]+?)(?:\s+OUT(?:PUT)?)?\s*$", RegexOptions.IgnoreCase);
            if (!m.Success) throw new SqlError(102, $"Incorrect syntax near '{a.Trim()}'.");
            inner[m.Groups[1].Value] = Scalar("SELECT " + m.Groups[2].Value);
        }
        var saved = _vars;
        _vars = inner;
        try
        {
            var pieces = Splitter.Split(sql);
            for (int i = 0; i < pieces.Count;) i = Step(pieces, i, true, w, done);
        }
        finally { _vars = saved; }
    }

    static object Typed(string type, object v) => v == null ? null : Values.ConvertTo(type, v, 0);

    static IEnumerable<string> SplitTop(string s)
    {
        int depth = 0, start = 0;
        bool inStr = false;
        for (int i = 0; i < s.Length; i++)
        {
            if (s[i] == '\'') inStr = !inStr;
            else if (inStr) continue;
            else if (s[i] == '(') depth++;
            else if (s[i] == ')') depth--;
            else if (s[i] == ',' && depth == 0) { yield return s[start..i]; start = i + 1; }
        }
        yield return s[start..];
    }

    sealed class ReturnException : Exception { }
}
