// Stand-in for SQL Server (not the real product): string literals that SQL Server converts by the column they
// meet — '01.02.2024' in a datetime column, 'TRUE' in a bit column — are written in the form SQLite keeps
// (see Values): dates as 'yyyy-MM-dd HH:mm:ss.fff', bits as 1/0. Also INSERT INTO t VALUES (…) without a
// column list gets the list of t's columns other than its identity, as T-SQL means it.
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

public static class Literals
{
    const string Col = @"((?:(?:""[^""]+""|\w+)\.)*(""[^""]+""|\w+))";
    const string Lit = @"\x01(\d+)\x01";
    const string Op = @"(=|<>|!=|<=|>=|<|>)";
    static readonly Regex ColOpLit = new($@"{Col}\s*{Op}\s*{Lit}", RegexOptions.Compiled);
    static readonly Regex LitOpCol = new($@"{Lit}\s*{Op}\s*{Col}", RegexOptions.Compiled);
    static readonly Regex Between = new($@"{Col}\s+BETWEEN\s+{Lit}\s+AND\s+{Lit}", RegexOptions.Compiled | RegexOptions.IgnoreCase);
    static readonly Regex ColOpParam = new($@"{Col}\s*{Op}\s*(@\w+)", RegexOptions.Compiled);
    static readonly Regex ColOpNum = new($@"{Col}\s*{Op}\s*(-?\d+(?:\.\d+)?)(?![\w.\x01])", RegexOptions.Compiled);
    static readonly Regex InList = new($@"{Col}\s+(?:NOT\s+)?IN\s*\(([^()]*)\)", RegexOptions.Compiled | RegexOptions.IgnoreCase);
    static readonly Regex Insert = new(@"^\s*INSERT\s+INTO\s+((?:temp\.)?(?:""[^""]+""|\w+))\s*(?:\(([^()]*)\))?\s*VALUES\s*", RegexOptions.Compiled | RegexOptions.IgnoreCase);

    public static string Coerce(string s, List<string> literals, ITranslationContext ctx)
    {
        // A literal met by a column takes the type of that column of its table (see TypeOf): Datum is datetime in one
        // table and text in another.
        void Fix(string column, string name, string lit, string table = null)
        {
            string type = table == null ? TypeOf(column, name) : ctx.Columns(table)?.FirstOrDefault(c => c.Name.Equals(Unquote(name), StringComparison.OrdinalIgnoreCase)).Type;
            int i = int.Parse(lit);
            literals[i] = As(type, literals[i]);
        }
        // A parameter met by a datetime column is converted as SQL Server converts it: '01.11.2026' is a date, not text.
        // The column's table is the one its alias (or the only table) names in FROM/JOIN; else any table holding it.
        string TypeOf(string column, string name)
        {
            var alias = Regex.Match(column, @"(""[^""]+""|\w+)\.(""[^""]+""|\w+)$");
            var tables = Regex.Matches(s, @"\b(?:FROM|JOIN|UPDATE)\s+(""[^""]+""|\w+)(?:\s+(?:AS\s+)?(?!WHERE\b|SET\b|INNER\b|LEFT\b|JOIN\b|ON\b|ORDER\b|GROUP\b)(""[^""]+""|\w+))?", RegexOptions.IgnoreCase);
            var table = tables.Cast<Match>().FirstOrDefault(t => alias.Success ? Unquote(t.Groups[t.Groups[2].Success ? 2 : 1].Value).Equals(Unquote(alias.Groups[1].Value), StringComparison.OrdinalIgnoreCase) : tables.Count == 1);
            var col = table == null ? null : ctx.Columns(Unquote(table.Groups[1].Value))?.FirstOrDefault(c => c.Name.Equals(Unquote(name), StringComparison.OrdinalIgnoreCase));
            return col?.Type ?? ctx.ColumnType(Unquote(name));
        }
        s = ColOpParam.Replace(s, m => Regex.IsMatch(TypeOf(m.Groups[1].Value, m.Groups[2].Value) ?? "", @"^(SMALL)?DATETIME", RegexOptions.IgnoreCase)
            ? $"{m.Groups[1].Value} {m.Groups[3].Value} TSQL_CONVERT('datetime', {m.Groups[4].Value})" : m.Value);
        // A text column met by a number is compared as a number, as SQL Server converts by type precedence:
        // KundenNr = 0005000 finds '0005000'.
        s = ColOpNum.Replace(s, m => Regex.IsMatch(TypeOf(m.Groups[1].Value, m.Groups[2].Value) ?? "", @"^(N?(VAR)?CHAR|N?TEXT|SYSNAME)", RegexOptions.IgnoreCase)
            ? $"CAST({m.Groups[1].Value} AS NUMERIC) {m.Groups[3].Value} {m.Groups[4].Value}" : m.Value);
        foreach (Match m in ColOpLit.Matches(s)) Fix(m.Groups[1].Value, m.Groups[2].Value, m.Groups[4].Value);
        foreach (Match m in LitOpCol.Matches(s)) Fix(m.Groups[3].Value, m.Groups[4].Value, m.Groups[1].Value);
        foreach (Match m in Between.Matches(s)) { Fix(m.Groups[1].Value, m.Groups[2].Value, m.Groups[3].Value); Fix(m.Groups[1].Value, m.Groups[2].Value, m.Groups[4].Value); }
        foreach (Match m in InList.Matches(s))
            foreach (Match l in Regex.Matches(m.Groups[3].Value, Lit)) Fix(m.Groups[1].Value, m.Groups[2].Value, l.Groups[1].Value);

        var ins = Insert.Match(s);
        if (ins.Success && ctx.Columns(Unquote(ins.Groups[1].Value.Replace("temp.", ""))) is { } columns)
        {
            List<string> names;
            if (ins.Groups[2].Success) names = ins.Groups[2].Value.Split(',').Select(n => Unquote(n.Trim())).ToList();
            else
            {
                names = columns.Where(c => !c.Identity).Select(c => c.Name).ToList();
                if (names.Count < columns.Count)
                    s = s[..ins.Index] + $"INSERT INTO {ins.Groups[1].Value} ({string.Join(", ", names.Select(n => "\"" + n + "\""))}) VALUES " + s[ins.Length..];
            }
            foreach (var tuple in Tuples(s[Insert.Match(s).Length..]))
                for (int k = 0; k < tuple.Count && k < names.Count; k++)
                {
                    var lit = Regex.Match(tuple[k], $@"^\s*{Lit}\s*$");
                    if (lit.Success) Fix(names[k], names[k], lit.Groups[1].Value, Unquote(ins.Groups[1].Value.Replace("temp.", "")));
                }
        }
        return s;
    }

    /// <summary>The value lists of VALUES (…), (…), each split at its top-level commas.</summary>
    static IEnumerable<List<string>> Tuples(string s)
    {
        int depth = 0, start = 0;
        var current = new List<string>();
        for (int i = 0; i < s.Length; i++)
        {
            char ch = s[i];
            if (ch == '(') { if (depth++ == 0) { start = i + 1; current = new List<string>(); } }
            else if (ch == ')') { if (--depth == 0) { current.Add(s[start..i]); yield return current; } }
            else if (ch == ',' && depth == 1) { current.Add(s[start..i]); start = i + 1; }
            else if (depth == 0 && ch != ',' && !char.IsWhiteSpace(ch)) yield break;
        }
    }

    static string Unquote(string s) => s.Trim().Trim('"');

    /// <summary>A literal ('…' with '' inside) in the form its column's type is kept in.</summary>
    static string As(string declared, string literal)
    {
        if (declared == null || !literal.StartsWith('\'')) return literal;
        string text = literal[1..^1].Replace("''", "'");
        string type = Regex.Match(declared.ToUpperInvariant(), @"^[A-Z0-9]+").Value;
        switch (type)
        {
            case "DATETIME": case "SMALLDATETIME": case "DATETIME2": case "DATE": case "DATETIMEOFFSET":
                try { var d = Values.ToDate(text); return "'" + Values.DateText(type == "DATE" ? d.Date : d) + "'"; }
                catch (SqlError) { return literal; }
            case "BIT":
                return text.Trim().ToUpperInvariant() switch { "TRUE" or "1" => "1", "FALSE" or "0" => "0", _ => literal };
            default: return literal;
        }
    }
}
