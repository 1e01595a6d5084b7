// Stand-in for SQL Server (not the real product): splits a T-SQL batch into statements and rewrites
// each statement into SQLite's dialect. The rewrites are one ordered list (Rules); to support another
// construct, add a rule there, or a step in Translate for what needs more than a regex.
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

public enum TokKind { Ws, Word, Str, Quoted, Num, Var, Op, LParen, RParen, Semi }

public record Tok(TokKind Kind, string Text, int Pos);

public interface ITranslationContext
{
    string Database { get; }
    /// <summary>Makes another database reachable under its own name (three-part names).</summary>
    void Attach(string database);
    bool IsStringParameter(string name);
    /// <summary>A table's columns with their declared types (null when there is no such table).</summary>
    IReadOnlyList<(string Name, string Type, bool Identity)> Columns(string table);
    /// <summary>The declared type of a column name, when all tables that have it agree; else null.</summary>
    string ColumnType(string column);
}

public static class Lexer
{
    static readonly Regex Token = new(
        @"\G(?:(?<ws>\s+|--[^\n]*|/\*[\s\S]*?\*/)|(?<str>N?'(?:[^']|'')*')|(?<q>\[(?:[^\]]|\]\])*\]|""(?:[^""]|"""")*"")" +
        @"|(?<num>0x[0-9A-Fa-f]*|\d+\.?\d*(?:[eE][+-]?\d+)?|\.\d+)|(?<var>@@?[\w#$]+)|(?<word>[\p{L}_#][\p{L}\d_#$]*|\x01\d+\x01)" +
        @"|(?<op><>|!=|<=|>=|\|\||[-+*/%=<>.,!~&|^:])|(?<lp>\()|(?<rp>\))|(?<semi>;))", RegexOptions.Compiled);

    public static List<Tok> Lex(string sql)
    {
        var list = new List<Tok>();
        int pos = 0;
        while (pos < sql.Length)
        {
            var m = Token.Match(sql, pos);
            if (!m.Success) throw new SqlError(102, $"Incorrect syntax near '{sql.Substring(pos, Math.Min(20, sql.Length - pos))}'.");
            var kind = m.Groups["ws"].Success ? TokKind.Ws : m.Groups["str"].Success ? TokKind.Str : m.Groups["q"].Success ? TokKind.Quoted
                : m.Groups["num"].Success ? TokKind.Num : m.Groups["var"].Success ? TokKind.Var : m.Groups["word"].Success ? TokKind.Word
                : m.Groups["op"].Success ? TokKind.Op : m.Groups["lp"].Success ? TokKind.LParen : m.Groups["rp"].Success ? TokKind.RParen : TokKind.Semi;
            list.Add(new Tok(kind, m.Value, pos));
            pos += m.Length;
        }
        return list;
    }
}

public static class Splitter
{
    static readonly HashSet<string> Starters = new(StringComparer.OrdinalIgnoreCase)
    {
        "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "IF", "ELSE", "BEGIN", "END", "DECLARE", "SET", "EXEC",
        "EXECUTE", "USE", "PRINT", "COMMIT", "ROLLBACK", "TRUNCATE", "RETURN", "WHILE", "GRANT", "DENY", "REVOKE", "RAISERROR", "MERGE",
    };

    /// <summary>Statements of a batch: split at ';' and where a new statement's keyword starts one.
    /// IF conditions, ELSE, BEGIN and END come out as pieces of their own.</summary>
    public static List<string> Split(string batch)
    {
        var toks = Lexer.Lex(batch);
        var result = new List<string>();
        int start = -1, last = -1, depth = 0, caseDepth = 0;
        string first = null, prev = null;
        bool sawValues = false, forceSplit = false, wholeBatch = false, viewOnly = false;

        void Flush()
        {
            if (start >= 0) result.Add(batch[toks[start].Pos..(toks[last].Pos + toks[last].Text.Length)]);
            start = -1; first = null; prev = null; sawValues = false;
        }

        for (int i = 0; i < toks.Count; i++)
        {
            var t = toks[i];
            if (t.Kind == TokKind.Ws) continue;
            if (wholeBatch && !(viewOnly && t.Kind == TokKind.Semi)) { last = i; continue; }
            if (wholeBatch) { Flush(); wholeBatch = false; continue; }
            string u = t.Kind == TokKind.Word ? t.Text.ToUpperInvariant() : null;
            if (t.Kind == TokKind.Semi && depth == 0) { Flush(); forceSplit = false; continue; }
            if (depth == 0 && start >= 0 && (forceSplit || (u != null && Starters.Contains(u) && StartsNew(u, first, prev, sawValues, caseDepth))))
                Flush();
            forceSplit = false;
            if (start < 0) { start = i; first = u; }
            last = i;
            if (t.Kind == TokKind.LParen) depth++;
            else if (t.Kind == TokKind.RParen) depth--;
            else if (u == "CASE") caseDepth++;
            else if (u == "END" && caseDepth > 0) caseDepth--;
            else if (u == "VALUES") sawValues = true;
            else if (depth == 0 && u is "ELSE" or "END" && first == u) forceSplit = Next(toks, i) is not ("TRY" or "CATCH");
            else if (depth == 0 && u == "BEGIN" && first == "BEGIN") forceSplit = Next(toks, i) is not ("TRAN" or "TRANSACTION" or "TRY" or "CATCH" or "DISTRIBUTED");
            else if (u is "TRY" or "CATCH" && prev is "BEGIN" or "END") forceSplit = true;
            else if (u is "PROCEDURE" or "PROC" or "FUNCTION" or "TRIGGER" or "VIEW" && prev is "CREATE" or "ALTER" && (first is "CREATE" or "ALTER"))
            {
                wholeBatch = true; // their body runs to the end of the batch; a view's may end at ';'
                viewOnly = u == "VIEW";
            }
            prev = u ?? t.Text;
        }
        Flush();
        return result;
    }

    static string Next(List<Tok> toks, int i)
    {
        for (int j = i + 1; j < toks.Count; j++) if (toks[j].Kind != TokKind.Ws) return toks[j].Text.ToUpperInvariant();
        return null;
    }

    static bool StartsNew(string kw, string first, string prev, bool sawValues, int caseDepth)
    {
        if (first is "GRANT" or "DENY" or "REVOKE" or "MERGE") return false;
        switch (kw)
        {
            case "SELECT":
                return !(first == "INSERT" && !sawValues) && prev is not ("UNION" or "ALL" or "EXCEPT" or "INTERSECT" or "AS" or "FOR" or "DISTINCT");
            case "INSERT": case "UPDATE": case "DELETE":
                return prev is not ("ON" or "FOR" or "AFTER" or "," or "OF" or "INSTEAD");
            case "SET": return first is not ("UPDATE" or "ALTER");
            case "DROP": case "ALTER": return first != "ALTER";
            case "END": case "ELSE": return caseDepth == 0;
            default: return true;
        }
    }
}

public static class Translator
{
    public delegate string Rewrite(Match m, ITranslationContext ctx);

    public record Rule(string Name, Regex Pattern, Rewrite Replace);

    static Rule R(string name, string pattern, string replacement) =>
        new(name, new Regex(pattern, RegexOptions.IgnoreCase | RegexOptions.Compiled), (m, _) => m.Result(replacement));
    static Rule R(string name, string pattern, Rewrite replace) =>
        new(name, new Regex(pattern, RegexOptions.IgnoreCase | RegexOptions.Compiled), replace);

    const string Ident = @"(?:\w+|""[^""]+"")";
    static string Unquote(string s) => s.Trim().Trim('"');

    /// <summary>Regex rewrites, applied in this order to a statement whose string literals are set aside
    /// (as \x01n\x01) and whose [names] are already "names".</summary>
    public static readonly List<Rule> Rules = new()
    {
        R("table hints", @"\bWITH\s*\(\s*(?:NOLOCK|ROWLOCK|UPDLOCK|HOLDLOCK|READPAST|TABLOCKX?|READUNCOMMITTED|XLOCK|PAGLOCK)(?:\s*,\s*\w+)*\s*\)", ""),
        R("bare (NOLOCK)", @"\(\s*NOLOCK\s*\)", ""),
        R("sys.databases", @"\b(?:master\s*\.\s*(?:dbo\s*)?\.\s*)?(?:sys\s*\.\s*(?:sys)?databases|sysdatabases)\b", "temp.sys_databases"),
        R("INFORMATION_SCHEMA", @"\b(?:\w+\s*\.\s*)?INFORMATION_SCHEMA\s*\.\s*(TABLES|COLUMNS|VIEWS)\b", (m, _) => $"temp.\"INFORMATION_SCHEMA_{m.Groups[1].Value.ToUpperInvariant()}\""),
        R("sys catalog views", @"\b(?:\w+\s*\.\s*)?sys\s*\.\s*(tables|objects|columns|views|indexes)\b", (m, _) => $"temp.\"sys_{m.Groups[1].Value.ToLowerInvariant()}\""),
        R("sysobjects", @"\b(?:dbo\s*\.\s*)?(sysobjects|syscolumns)\b", (m, _) => $"temp.\"{m.Groups[1].Value.ToLowerInvariant()}\""),
        R("three-part names", $@"(?<![\w.""])({Ident})\s*\.\s*({Ident})?\s*\.\s*({Ident})", (m, ctx) =>
        {
            string a = Unquote(m.Groups[1].Value), b = Unquote(m.Groups[2].Value);
            if (a.Equals("dbo", StringComparison.OrdinalIgnoreCase)) return $"{m.Groups[2].Value}.{m.Groups[3].Value}";
            if (b.Length > 0 && !b.Equals("dbo", StringComparison.OrdinalIgnoreCase)) return m.Value;
            if (a.Equals(ctx.Database, StringComparison.OrdinalIgnoreCase)) return m.Groups[3].Value;
            ctx.Attach(a);
            return $"\"{a}\".{m.Groups[3].Value}";
        }),
        R("dbo.", @"(?<![\w.""])(?:dbo|""dbo"")\s*\.\s*", ""),
        R("#temp tables", @"(?<![\w"".])(#\w+)", "temp.\"$1\""),
        R("SELECT … INTO t", @"^\s*SELECT\s+([\s\S]*?)\s+INTO\s+((?:temp\.)?" + Ident + @")\s+FROM\b", "CREATE TABLE $2 AS SELECT $1 FROM"),
        R("GETDATE()", @"\b(?:GETDATE|SYSDATETIME)\s*\(\s*\)|\bCURRENT_TIMESTAMP\b", "TSQL_GETDATE()"),
        R("GETUTCDATE()", @"\b(?:GETUTCDATE|SYSUTCDATETIME)\s*\(\s*\)", "TSQL_GETUTCDATE()"),
        R("NEWID()", @"\bNEWID\s*\(\s*\)", "TSQL_NEWID()"),
        R("ISNULL", @"\bISNULL\s*\(", "IFNULL("),
        R("LEN/LEFT/RIGHT/SPACE", @"\b(LEN|LEFT|RIGHT|SPACE)\s*\(", "TSQL_$1("),
        R("SUBSTRING", @"\bSUBSTRING\s*\(", "SUBSTR("),
        R("OUTPUT INSERTED.x (INSERT … OUTPUT … VALUES)", @"^(\s*INSERT\s+INTO\s+\S+\s*(?:\([^)]*\))?)\s*OUTPUT\s+([\s\S]+?)\s+((?:VALUES|SELECT|DEFAULT\s+VALUES)\b[\s\S]*?);?\s*$",
            (m, _) => $"{m.Groups[1].Value} {m.Groups[3].Value} RETURNING {Regex.Replace(m.Groups[2].Value, @"\b(?:INSERTED|DELETED)\s*\.\s*", "", RegexOptions.IgnoreCase)}"),
        R("OUTPUT in UPDATE / DELETE", @"^(\s*(?:UPDATE|DELETE)\b[\s\S]*?)\s+OUTPUT\s+([\s\S]+?)(\s+(?:WHERE|FROM)\b[\s\S]*?)?;?\s*$",
            (m, _) => $"{m.Groups[1].Value}{m.Groups[3].Value} RETURNING {Regex.Replace(m.Groups[2].Value, @"\b(?:INSERTED|DELETED)\s*\.\s*", "", RegexOptions.IgnoreCase)}"),
        R("COUNT_BIG", @"\bCOUNT_BIG\s*\(", "COUNT("),
        R("DATALENGTH", @"\bDATALENGTH\s*\(", "LENGTH("),
        R("SCOPE_IDENTITY()", @"\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY\b|\bIDENT_CURRENT\s*\([^)]*\)", "NULLIF(last_insert_rowid(), 0)"),
        R("@@ROWCOUNT", @"@@ROWCOUNT\b", "@__rowcount"),
        R("@@TRANCOUNT", @"@@TRANCOUNT\b", "@__trancount"),
        R("@@ERROR", @"@@ERROR\b", "0"),
        R("@@SPID", @"@@SPID\b", "@__spid"),
        R("@@VERSION", @"@@VERSION\b", "'SQL Server stand-in 15.0 (SQLite)'"),
        R("@@SERVERNAME", @"@@SERVERNAME\b", "'localhost'"),
        R("user names", @"\b(?:SUSER_SNAME|SUSER_NAME|USER_NAME)\s*\(\s*\)|\b(?:CURRENT_USER|SYSTEM_USER)\b", "'dbo'"),
        R("date parts", @"\b(DATEADD|DATEDIFF|DATEPART)\s*\(\s*(\w+)\s*,", "$1('$2',"),
        R("CONVERT", @"\b(TRY_)?CONVERT\s*\(\s*(\w+(?:\s*\(\s*(?:\d+|max)\s*(?:,\s*\d+\s*)?\))?)\s*,",
            (m, _) => $"TSQL_{(m.Groups[1].Success ? "TRY" : "")}CONVERT('{m.Groups[2].Value}',"),
        R("COLLATE", @"\bCOLLATE\s+(\w+)", (m, _) => m.Groups[1].Value.Contains("_CS_", StringComparison.OrdinalIgnoreCase) ? "COLLATE BINARY" : "COLLATE NOCASE"),
        R("INSERT without INTO", @"^\s*INSERT\s+(?!INTO\b)", "INSERT INTO "),
        R("DELETE TOP (n)", $@"^\s*DELETE\s+TOP\s*\(?\s*(\d+|@\w+)\s*\)?\s+(?:FROM\s+)?((?:temp\.)?{Ident})([\s\S]*)$",
            (m, _) => $"DELETE FROM {m.Groups[2].Value} WHERE rowid IN (SELECT rowid FROM {m.Groups[2].Value} {m.Groups[3].Value} LIMIT {m.Groups[1].Value})"),
        R("UPDATE TOP (n)", $@"^\s*UPDATE\s+TOP\s*\(?\s*(\d+|@\w+)\s*\)?\s+((?:temp\.)?{Ident})\s+SET\s+([\s\S]*?)(?:\s+WHERE\s+([\s\S]*))?$",
            (m, _) => $"UPDATE {m.Groups[2].Value} SET {m.Groups[3].Value} WHERE rowid IN (SELECT rowid FROM {m.Groups[2].Value}{(m.Groups[4].Success ? " WHERE " + m.Groups[4].Value : "")} LIMIT {m.Groups[1].Value})"),
        R("UPDATE alias SET … FROM a JOIN b ON …", $@"^\s*UPDATE\s+(\w+)\s+SET\s+([\s\S]*?)\s+FROM\s+({Ident})(?:\s+AS)?\s+(\w+)\s+(?:INNER\s+)?JOIN\s+({Ident})(?:\s+AS)?\s+(\w+)\s+ON\s+([\s\S]*?)(?:\s+WHERE\s+([\s\S]*))?$",
            (m, _) =>
            {
                // SQLite's UPDATE … FROM: the target table comes after UPDATE, SET names its own columns unqualified,
                // the other table goes into FROM and the join condition into WHERE.
                string target = m.Groups[1].Value;
                bool first = target.Equals(m.Groups[4].Value, StringComparison.OrdinalIgnoreCase);
                string set = Regex.Replace(m.Groups[2].Value, $@"(^|,)\s*{Regex.Escape(target)}\s*\.\s*", "$1 ", RegexOptions.IgnoreCase);
                string where = $"({m.Groups[7].Value})" + (m.Groups[8].Success ? $" AND ({m.Groups[8].Value})" : "");
                return first ? $"UPDATE {m.Groups[3].Value} AS {target} SET{set} FROM {m.Groups[5].Value} AS {m.Groups[6].Value} WHERE {where}"
                             : $"UPDATE {m.Groups[5].Value} AS {target} SET{set} FROM {m.Groups[3].Value} AS {m.Groups[4].Value} WHERE {where}";
            }),
        R("DELETE without FROM", @"^\s*DELETE\s+(?!FROM\b)", "DELETE FROM "),
        R("TRUNCATE TABLE", @"^\s*TRUNCATE\s+TABLE\s+", "DELETE FROM "),
        R("DROP INDEX i ON t", $@"^\s*DROP\s+INDEX\s+({Ident})\s+ON\s+(?:temp\.)?{Ident}\s*;?\s*$", "DROP INDEX $1"),
        R("(NON)CLUSTERED", @"\b(?:NON)?CLUSTERED\b", ""),
        R("ON [PRIMARY]", @"\b(?:ON|TEXTIMAGE_ON)\s+""?PRIMARY""?(?=\s|$|;)", ""),
        R("index options", @"\bWITH\s*\(\s*(?:PAD_INDEX|STATISTICS_NORECOMPUTE|IGNORE_DUP_KEY|ALLOW_ROW_LOCKS|ALLOW_PAGE_LOCKS|FILLFACTOR|SORT_IN_TEMPDB|DROP_EXISTING|ONLINE|OPTIMIZE_FOR_SEQUENTIAL_KEY|DATA_COMPRESSION)[^)]*\)", ""),
        R("INCLUDE (cols)", @"\bINCLUDE\s*\([^)]*\)", ""),
        R("OFFSET … FETCH", @"\bOFFSET\s+(\d+|@\w+)\s+ROWS?\s+FETCH\s+(?:NEXT|FIRST)\s+(\d+|@\w+)\s+ROWS?\s+ONLY\b", "LIMIT $2 OFFSET $1"),
        R("OFFSET … ROWS", @"\bOFFSET\s+(\d+|@\w+)\s+ROWS?\b", "LIMIT -1 OFFSET $1"),
        R("TOP 100 PERCENT", @"\bTOP\s*\(?\s*100\s*\)?\s*PERCENT\b", ""),
    };

    /// <summary>Rules for column definitions, used in CREATE TABLE and ALTER TABLE … ADD only.</summary>
    const string AfterName = @"(?<=(?:\w|"")\s+)"; // a type follows its column's name

    /// <summary>
    /// Text columns get COLLATE NOCASE, which in SQLite folds only ASCII letters, so non-ASCII text
    /// compares case-sensitively, unlike SQL Server's case-insensitive collations. ROWGUIDCOL and
    /// NOT FOR REPLICATION are dropped without effect.
    /// </summary>
    public static readonly List<Rule> DdlRules = new()
    {
        R("[type] after a column name", @"(?<=(?:\w|"")\s+)""(\w+)""(?=\s*[(,)\s]|$)", (m, _) => SqlTypes.Contains(m.Groups[1].Value) ? m.Groups[1].Value : m.Value),
        R("type(n), (p,s), (MAX) → type_n, type_p_s, type_MAX (SQLite keeps it as the declared type)", AfterName +
            @"\b(N?VARCHAR|N?CHAR|VARBINARY|BINARY|DECIMAL|NUMERIC|DATETIME2|DATETIMEOFFSET|TIME|FLOAT)\s*\(\s*(\d+|MAX)\s*(?:,\s*(\d+)\s*)?\)",
            (m, _) => $"{m.Groups[1].Value}_{m.Groups[2].Value.ToUpperInvariant()}{(m.Groups[3].Success ? "_" + m.Groups[3].Value : "")}"),
        R("TEXT", AfterName + @"\bTEXT\b", "NTEXT"),
        R("text types ignore case", AfterName + @"\b((?:N?VAR)?N?CHAR(?:_\w+)?|N?TEXT|SYSNAME|UNIQUEIDENTIFIER)\b(?!\s+COLLATE)", "$1 COLLATE NOCASE"),
        R("ROWGUIDCOL", @"\bROWGUIDCOL\b", ""),
        R("NOT FOR REPLICATION", @"\bNOT\s+FOR\s+REPLICATION\b", ""),
    };

    static readonly HashSet<string> SqlTypes = new(StringComparer.OrdinalIgnoreCase)
    {
        "int", "bigint", "smallint", "tinyint", "bit", "float", "real", "decimal", "numeric", "money", "smallmoney", "char", "varchar", "nchar",
        "nvarchar", "text", "ntext", "xml", "sysname", "datetime", "smalldatetime", "datetime2", "datetimeoffset", "date", "time",
        "uniqueidentifier", "binary", "varbinary", "image", "timestamp", "rowversion",
    };

    static readonly HashSet<string> StringFunctions = new(StringComparer.OrdinalIgnoreCase)
    {
        "TSQL_LEFT", "TSQL_RIGHT", "SUBSTR", "LTRIM", "RTRIM", "TRIM", "UPPER", "LOWER", "REPLACE", "CHAR", "NCHAR", "TSQL_SPACE",
        "REPLICATE", "CONCAT", "TSQL_NEWID", "QUOTENAME", "FORMAT", "STR",
    };

    /// <summary>T-SQL statement → SQLite statements (mostly one; none for what SQLite has no need of).</summary>
    public static List<string> Translate(string stmt, ITranslationContext ctx)
    {
        var literals = new List<string>();
        var sb = new StringBuilder();
        foreach (var t in Lexer.Lex(stmt))
        {
            switch (t.Kind)
            {
                case TokKind.Ws: sb.Append(t.Text.StartsWith("--") || t.Text.StartsWith("/*") ? " " : t.Text); break;
                case TokKind.Str: literals.Add(t.Text[0] is 'N' or 'n' ? t.Text[1..] : t.Text); sb.Append('\x01').Append(literals.Count - 1).Append('\x01'); break;
                case TokKind.Quoted when t.Text[0] == '[': sb.Append('"').Append(t.Text[1..^1].Replace("]]", "]").Replace("\"", "\"\"")).Append('"'); break;
                case TokKind.Num when t.Text.StartsWith("0x", StringComparison.OrdinalIgnoreCase):
                    var hex = t.Text[2..]; sb.Append("X'").Append(hex.Length % 2 == 1 ? "0" + hex : hex).Append('\''); break;
                default: sb.Append(t.Text); break;
            }
        }
        string s = sb.ToString();
        // Several rules give fixed results where SQL Server gives live ones. @@ERROR is always 0,
        // @@VERSION and @@SERVERNAME are fixed strings, and every user-name function gives 'dbo'.
        // Table hints are dropped. Any COLLATE becomes NOCASE, or BINARY when the name contains
        // _CS_. SCOPE_IDENTITY, @@IDENTITY and IDENT_CURRENT all become the connection's last
        // inserted rowid, which ignores scope and IDENT_CURRENT's table argument.
        foreach (var rule in Rules) s = rule.Pattern.Replace(s, m => rule.Replace(m, ctx));
        s = Literals.Coerce(s, literals, ctx);

        var output = new List<string>();
        var ddl = Regex.Match(s, @"^\s*(CREATE\s+TABLE|ALTER\s+TABLE)\s+((?:temp\.|""[^""]+""\.)?" + Ident + @")\s*", RegexOptions.IgnoreCase);
        if (ddl.Success)
        {
            foreach (var rule in DdlRules) s = rule.Pattern.Replace(s, m => rule.Replace(m, ctx));
            if (ddl.Groups[1].Value.StartsWith("CREATE", StringComparison.OrdinalIgnoreCase)) output.AddRange(CreateTable(s, ddl.Groups[2].Value));
            else output.AddRange(AlterTable(s, ddl.Groups[2].Value, s[ddl.Length..]));
        }
        else
        {
            s = Regex.Replace(s, @"^\s*CREATE\s+TABLE\s+(temp\.)", "CREATE TABLE $1", RegexOptions.IgnoreCase);
            output.Add(s);
        }
        return output.Select(o => Restore(Concat(Casts(Top(o)), ctx), literals)).ToList();
    }

    static string Restore(string s, List<string> literals) => Regex.Replace(s, @"\x01(\d+)\x01", m => literals[int.Parse(m.Groups[1].Value)]);

    // ---- CREATE TABLE / ALTER TABLE ------------------------------------------------------

    static readonly Regex IdentityColumn = new(
        $@"({Ident})\s+((?:BIG|SMALL|TINY)?INT(?:EGER)?)\s+(?:NOT\s+NULL\s+)?IDENTITY(?:\s*\(\s*(-?\d+)\s*,\s*-?\d+\s*\))?(?:\s+NOT\s+NULL)?(?:\s+NULL)?(\s+(?:CONSTRAINT\s+{Ident}\s+)?PRIMARY\s+KEY(?:\s+(?:ASC|DESC))?)?",
        RegexOptions.IgnoreCase | RegexOptions.Compiled);

    static IEnumerable<string> CreateTable(string s, string table)
    {
        var id = IdentityColumn.Match(s);
        if (!id.Success) { yield return s; yield break; }
        string col = Unquote(id.Groups[1].Value);
        // SQLite's identity must be declared INTEGER; a comment keeps the T-SQL type (bigint, smallint) for the results
        string type = id.Groups[2].Value.ToUpperInvariant() is "INT" or "INTEGER" ? "" : $" /*{id.Groups[2].Value.ToLowerInvariant()}*/";
        // The identity's increment is matched but dropped, so values step by one whatever SQL
        // Server was told. The identity column also becomes the table's primary key, and a
        // table-level PRIMARY KEY naming other columns is turned into UNIQUE below.
        s = s[..id.Index] + id.Groups[1].Value + " INTEGER" + type + " PRIMARY KEY AUTOINCREMENT" + s[(id.Index + id.Length)..];
        // the table's own PRIMARY KEY: dropped when it names the identity column alone, else kept as UNIQUE
        s = Regex.Replace(s, $@",\s*(?:CONSTRAINT\s+{Ident}\s+)?PRIMARY\s+KEY\s*\(([^)]*)\)", m =>
        {
            var cols = m.Groups[1].Value.Split(',').Select(c => Unquote(Regex.Replace(c, @"\s+(ASC|DESC)\s*$", "", RegexOptions.IgnoreCase))).ToList();
            return cols.Count == 1 && cols[0].Equals(col, StringComparison.OrdinalIgnoreCase) ? "" : $", UNIQUE ({m.Groups[1].Value})";
        }, RegexOptions.IgnoreCase);
        yield return s;
        if (id.Groups[3].Success && long.Parse(id.Groups[3].Value) != 1)
            yield return $"INSERT INTO sqlite_sequence(name, seq) VALUES ('{Unquote(table.Replace("temp.", ""))}', {long.Parse(id.Groups[3].Value) - 1})";
    }

    /// <summary>A column definition ("Name nvarchar(20) NULL") in SQLite's form.</summary>
    public static string ColumnDefinition(string def, ITranslationContext ctx)
    {
        var list = Translate("CREATE TABLE x (" + def + ")", ctx);
        var s = list[0];
        return s[(s.IndexOf('(') + 1)..s.LastIndexOf(')')].Trim();
    }

    static IEnumerable<string> AlterTable(string s, string table, string rest)
    {
        var add = Regex.Match(rest, @"^ADD(?>\s+)(?!CONSTRAINT\b|PRIMARY\b|FOREIGN\b|UNIQUE\b|CHECK\b|DEFAULT\b)([\s\S]*)$", RegexOptions.IgnoreCase);
        if (add.Success)
        {
            foreach (var col in SplitTopLevel(add.Groups[1].Value))
                yield return $"ALTER TABLE {table} ADD COLUMN {col.Trim()}";
            yield break;
        }
        // Anything else, including ALTER COLUMN, yields no statement and so succeeds without
        // changing the table, whereas SQL Server changes the column or the constraint.
        if (Regex.IsMatch(rest, @"^(DROP\s+COLUMN|RENAME)\b", RegexOptions.IgnoreCase)) yield return s;
        // ADD/DROP CONSTRAINT, ALTER COLUMN, CHECK/NOCHECK: SQLite keeps no such constraints; nothing to do
    }

    static IEnumerable<string> SplitTopLevel(string s)
    {
        int depth = 0, start = 0;
        for (int i = 0; i < s.Length; i++)
        {
            if (s[i] == '(') depth++;
            else if (s[i] == ')') depth--;
            else if (s[i] == ',' && depth == 0) { yield return s[start..i]; start = i + 1; }
        }
        yield return s[start..];
    }

    // ---- TOP n → LIMIT n ------------------------------------------------------------------

    static readonly Regex TopRx = new(@"\bSELECT\s+(DISTINCT\s+)?TOP\s*(?:\(\s*(\d+|@\w+)\s*\)|(\d+))", RegexOptions.IgnoreCase | RegexOptions.Compiled);

    static string Top(string s)
    {
        for (var m = TopRx.Match(s); m.Success; m = TopRx.Match(s))
        {
            string n = m.Groups[2].Success ? m.Groups[2].Value : m.Groups[3].Value;
            int end = m.Index + m.Length, depth = 0, i = end;
            for (; i < s.Length; i++)
            {
                if (s[i] == '(') depth++;
                else if (s[i] == ')' && --depth < 0) break;
            }
            s = s[..m.Index] + "SELECT " + m.Groups[1].Value + s[end..i].TrimEnd() + " LIMIT " + n + s[i..];
        }
        return s;
    }

    // ---- CAST(x AS type) → TSQL_CONVERT('type', x) ------------------------------------------

    static string Casts(string s)
    {
        var rx = new Regex(@"\b(TRY_)?CAST\s*\(", RegexOptions.IgnoreCase);
        var matches = rx.Matches(s);
        for (int k = matches.Count - 1; k >= 0; k--)
        {
            var m = matches[k];
            int open = m.Index + m.Length, depth = 0, asAt = -1, i = open;
            for (; i < s.Length; i++)
            {
                if (s[i] == '(') depth++;
                else if (s[i] == ')') { if (depth-- == 0) break; }
                else if (depth == 0 && i > open && Regex.IsMatch(s[(i - 1)..Math.Min(s.Length, i + 3)], @"^\sAS\s", RegexOptions.IgnoreCase)) asAt = i;
            }
            if (asAt < 0 || i >= s.Length) continue;
            string expr = s[open..(asAt - 1)], type = s[(asAt + 2)..i].Trim();
            s = s[..m.Index] + $"TSQL_{(m.Groups[1].Success ? "TRY" : "")}CONVERT('{type}', {expr})" + s[(i + 1)..];
        }
        return s;
    }

    // ---- '+' on strings → '||' --------------------------------------------------------------

    static readonly HashSet<string> Keywords = new(StringComparer.OrdinalIgnoreCase)
    {
        "SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "NULL", "IS", "IN", "LIKE", "BETWEEN", "AS", "ON", "JOIN", "INNER", "LEFT", "RIGHT",
        "OUTER", "CROSS", "FULL", "GROUP", "ORDER", "BY", "HAVING", "UNION", "ALL", "DISTINCT", "CASE", "WHEN", "THEN", "ELSE", "END",
        "SET", "VALUES", "INSERT", "INTO", "UPDATE", "DELETE", "EXISTS", "ESCAPE", "ASC", "DESC", "LIMIT", "COLLATE", "NOCASE", "DEFAULT",
        "CREATE", "TABLE", "VIEW", "INDEX", "PRIMARY", "KEY", "CHECK", "CONSTRAINT", "REFERENCES", "UNIQUE", "RETURN", "IF", "OFFSET",
    };

    record Operand(string Text, bool Stringy, bool Number);

    /// <summary>T-SQL's '+' joins strings; SQLite's adds numbers. A chain of '+' with a string operand (literal,
    /// string function, string parameter) becomes '||'; one whose operands can't be told becomes TSQL_ADD(a, b).</summary>
    static string Concat(string s, ITranslationContext ctx)
    {
        if (!s.Contains('+')) return s;
        var toks = Lexer.Lex(s);
        int i = 0;
        return Level(toks, ref i, ctx).Text;
    }

    static (string Text, bool Stringy) Level(List<Tok> toks, ref int i, ITranslationContext ctx)
    {
        var output = new StringBuilder();
        var seg = new List<(string Op, Operand Val)>();
        var pending = new StringBuilder(); // text of the operand being gathered (operand tokens and * / %)
        bool pendingStringy = false, pendingNumber = true, pendingEmpty = true, anyStringy = false;
        string op = null;

        void EndOperand()
        {
            if (pendingEmpty) return;
            seg.Add((op, new Operand(pending.ToString(), pendingStringy, pendingNumber)));
            pending.Clear(); pendingStringy = false; pendingNumber = true; pendingEmpty = true; op = null;
        }
        void EndSegment(string boundary)
        {
            EndOperand();
            if (seg.Count > 0)
            {
                bool stringy = seg.Any(x => x.Val.Stringy), hasPlus = seg.Any(x => x.Op == "+");
                anyStringy |= stringy;
                if (!hasPlus || (!stringy && seg.Any(x => x.Val.Number)))
                    output.Append(string.Concat(seg.Select(x => (x.Op ?? "") + x.Val.Text)));
                else if (stringy)
                {
                    string last = seg[^1].Val.Text; // its trailing space parts it from the next word (FROM, AS …)
                    output.Append(string.Concat(seg.Select(x => (x.Op == "+" ? " || " : x.Op ?? "") + x.Val.Text.Trim())))
                          .Append(last, last.TrimEnd().Length, last.Length - last.TrimEnd().Length);
                }
                else
                {
                    string acc = seg[0].Val.Text.Trim();
                    foreach (var (o, v) in seg.Skip(1)) acc = o == "+" ? $"TSQL_ADD({acc}, {v.Text.Trim()})" : $"{acc} {o} {v.Text.Trim()}";
                    output.Append(' ').Append(acc).Append(' ');
                }
            }
            seg.Clear(); op = null;
            output.Append(boundary);
        }

        for (; i < toks.Count; i++)
        {
            var t = toks[i];
            switch (t.Kind)
            {
                case TokKind.RParen: EndSegment(""); return (output.ToString(), anyStringy);
                case TokKind.LParen:
                    {
                        i++;
                        var inner = Level(toks, ref i, ctx);
                        string fn = pendingEmpty ? null : Regex.Match(pending.ToString(), @"(\w+)\s*$").Groups[1].Value;
                        bool stringy = fn != null && fn.Length > 0
                            ? StringFunctions.Contains(fn) || (fn.EndsWith("CONVERT", StringComparison.OrdinalIgnoreCase) && Regex.IsMatch(inner.Text, @"^\s*'(n?(var)?char|n?text|sysname|uniqueidentifier)", RegexOptions.IgnoreCase))
                              || (fn is "IFNULL" or "COALESCE" && inner.Stringy)
                            : inner.Stringy;
                        pending.Append('(').Append(inner.Text).Append(')');
                        pendingStringy |= stringy; pendingNumber = false; pendingEmpty = false;
                        break;
                    }
                case TokKind.Ws: (pendingEmpty ? output : pending).Append(t.Text); break;
                case TokKind.Op when t.Text is "+" or "-" && !pendingEmpty:
                    EndOperand(); op = t.Text; break;
                case TokKind.Op when t.Text is "*" or "/" or "%" or "." && !pendingEmpty:
                    pending.Append(t.Text); pendingNumber &= t.Text != "."; break;
                case TokKind.Word when Keywords.Contains(t.Text):
                case TokKind.Op:
                case TokKind.Semi:
                    if (op != null && pendingEmpty && t.Kind == TokKind.Op && t.Text == "-") { pending.Append('-'); break; } // unary minus
                    EndSegment(t.Text); break;
                default:
                    {
                        bool str = t.Kind == TokKind.Word && t.Text.StartsWith('\x01') || t.Kind == TokKind.Var && ctx.IsStringParameter(t.Text);
                        pending.Append(t.Text);
                        pendingStringy |= str; pendingNumber &= t.Kind == TokKind.Num; pendingEmpty = false;
                        break;
                    }
            }
        }
        EndSegment("");
        return (output.ToString(), anyStringy);
    }
}
