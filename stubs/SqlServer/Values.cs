// Stand-in for SQL Server (not the real product): how values are kept in SQLite (dates as
// 'yyyy-MM-dd HH:mm:ss.fff' text, GUIDs as upper-case text), result column types, and the T-SQL
// functions that SQLite lacks, registered on every connection.
using System.Globalization;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

/// <summary>
/// Converts values between client parameters, SQLite storage and result columns, and registers
/// T-SQL functions on each connection; some of these act differently from SQL Server, as noted
/// where they do.
/// </summary>
public static class Values
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static readonly string[] DateFormats =
    {
        "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF",
        "yyyy-MM-ddTHH:mm:ss", "yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm:ss.FFF", "dd.MM.yyyy", "dd.MM.yyyy HH:mm:ss",
        "dd.MM.yyyy HH:mm", "d.M.yyyy", "d.M.yyyy HH:mm:ss", "MM/dd/yyyy", "MM/dd/yyyy HH:mm:ss", "HH:mm:ss", "HH:mm",
    };
    static readonly Regex IsoDate = new(@"^\d{4}-\d{2}-\d{2}( \d{2}:\d{2}:\d{2}(\.\d{1,7})?)?$", RegexOptions.Compiled);

    public static string DateText(DateTime d) => d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);
    public static string GuidText(Guid g) => g.ToString("D").ToUpperInvariant();

    /// <summary>What a client's parameter value becomes in SQLite.</summary>
    public static object ToSqlite(object v) => v switch
    {
        null or DBNull => DBNull.Value,
        bool b => b ? 1L : 0L,
        DateTime d => DateText(d),
        Guid g => GuidText(g),
        decimal m => (double)m,
        _ => v,
    };

    public static DateTime ToDate(object v, int style = 0)
    {
        switch (v)
        {
            case DateTime d: return d;
            // An integer such as 20240115 is read here as a yyyyMMdd date, whereas SQL Server
            // reads an integer as a day count from 1900-01-01, so the same cast overflows there.
            case long l when l >= 17530101 && l <= 99991231: return DateTime.ParseExact(l.ToString(Inv), "yyyyMMdd", Inv);
            case double dd: return new DateTime(1900, 1, 1).AddDays(dd);
            case long l: return new DateTime(1900, 1, 1).AddDays(l);
            case string s:
                s = s.Trim();
                var formats = style switch { 104 or 4 => new[] { "dd.MM.yyyy", "d.M.yyyy", "dd.MM.yy" }, 103 or 3 => new[] { "dd/MM/yyyy" }, 112 => new[] { "yyyyMMdd" }, _ => null };
                if (formats != null && DateTime.TryParseExact(s, formats, Inv, DateTimeStyles.None, out var r)) return r;
                if (DateTime.TryParseExact(s, DateFormats, Inv, DateTimeStyles.None, out r)) return r;
                if (DateTime.TryParse(s, Inv, DateTimeStyles.None, out r)) return r;
                break;
        }
        throw new SqlError(241, $"Conversion failed when converting date and/or time from character string '{v}'.");
    }

    /// <summary>The result column's type: from the declared column type, else from the values.</summary>
    public static Column ColumnFor(string name, string declared, IEnumerable<object> values)
    {
        var c = new Column { Name = name };
        string d = (declared ?? "").ToUpperInvariant();
        string baseName = Regex.Match(d, @"^[A-Z0-9]+").Value;
        switch (baseName)
        {
            case "INT": c.Kind = ColKind.Int; break;
            case "BIGINT": c.Kind = ColKind.BigInt; break;
            case "SMALLINT": c.Kind = ColKind.SmallInt; break;
            case "TINYINT": c.Kind = ColKind.TinyInt; break;
            case "BIT": c.Kind = ColKind.Bit; break;
            case "FLOAT": case "DOUBLE": case "REAL": c.Kind = ColKind.Float; break;
            case "MONEY": case "SMALLMONEY": c.Kind = ColKind.Money; break;
            case "DECIMAL": case "NUMERIC":
                var m = Regex.Match(d, @"_(\d+)(?:_(\d+))?$");
                c.Kind = ColKind.Decimal;
                if (m.Success) { c.Precision = byte.Parse(m.Groups[1].Value); c.Scale = m.Groups[2].Success ? byte.Parse(m.Groups[2].Value) : (byte)0; }
                break;
            case "DATETIME": case "SMALLDATETIME": case "DATETIME2": case "DATETIMEOFFSET": c.Kind = ColKind.DateTime; break;
            case "DATE": c.Kind = ColKind.Date; break;
            case "UNIQUEIDENTIFIER": c.Kind = ColKind.Guid; break;
            case "CHAR": case "VARCHAR": case "NCHAR": case "NVARCHAR": case "NTEXT": case "XML": case "SYSNAME": case "TIME": c.Kind = ColKind.NVarChar; break;
            case "BINARY": case "VARBINARY": case "IMAGE": case "TIMESTAMP": case "ROWVERSION": c.Kind = ColKind.VarBinary; break;
            default: c.Kind = Infer(values); break; // INTEGER, TEXT, BLOB: SQLite's own names, so an expression or an identity column
        }
        var size = Regex.Match(d, @"_(\d+|MAX)$");
        if (c.Kind is ColKind.NVarChar or ColKind.VarBinary)
        {
            int longest = values.Select(v => v is string s ? (c.Kind == ColKind.NVarChar ? s.Length : s.Length * 2) : v is byte[] b ? b.Length : 0).DefaultIfEmpty(0).Max();
            c.Size = size.Success && size.Groups[1].Value != "MAX" ? int.Parse(size.Groups[1].Value) : 0;
            c.Long = size.Groups[1].Value == "MAX" || baseName is "NTEXT" or "TEXT" or "IMAGE" or "XML" || longest > (c.Kind == ColKind.NVarChar ? 4000 : 8000);
            if (longest > c.Size && c.Size > 0) c.Size = longest; // SQLite does not cut what was longer than declared
        }
        return c;
    }

    static ColKind Infer(IEnumerable<object> values)
    {
        var seen = values.Where(v => v != null).ToList();
        if (seen.Count == 0) return ColKind.NVarChar;
        if (seen.All(v => v is long)) return seen.All(v => (long)v is >= int.MinValue and <= int.MaxValue) ? ColKind.Int : ColKind.BigInt;
        if (seen.All(v => v is long or double)) return ColKind.Float;
        if (seen.All(v => v is byte[])) return ColKind.VarBinary;
        if (seen.All(v => v is string s && IsoDate.IsMatch(s))) return ColKind.DateTime;
        return ColKind.NVarChar;
    }

    /// <summary>A SQLite value as the .NET value that the column's TDS type carries.</summary>
    public static object Convert(Column c, object v)
    {
        if (v == null || v is DBNull) return null;
        try
        {
            switch (c.Kind)
            {
                case ColKind.Int: return v is long l0 ? unchecked((int)l0) : System.Convert.ToInt32(Num(v), Inv);
                case ColKind.BigInt: return System.Convert.ToInt64(Num(v), Inv);
                case ColKind.SmallInt: return System.Convert.ToInt16(Num(v), Inv);
                case ColKind.TinyInt: return System.Convert.ToByte(Num(v), Inv);
                case ColKind.Bit: return v is string s ? s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase) : System.Convert.ToDouble(v, Inv) != 0;
                case ColKind.Float: return System.Convert.ToDouble(Num(v), Inv);
                case ColKind.Real: return System.Convert.ToSingle(Num(v), Inv);
                case ColKind.Money: return decimal.Round(System.Convert.ToDecimal(Num(v), Inv), 4);
                case ColKind.Decimal: return decimal.Round(System.Convert.ToDecimal(Num(v), Inv), c.Scale);
                case ColKind.DateTime: return ToDate(v);
                case ColKind.Date: return ToDate(v).Date;
                case ColKind.Guid: return v is byte[] g ? new Guid(g) : Guid.Parse((string)v);
                case ColKind.NVarChar:
                    return v switch { string str => str, double d => d.ToString("R", Inv), byte[] b => System.Text.Encoding.UTF8.GetString(b), _ => System.Convert.ToString(v, Inv) };
                case ColKind.VarBinary: return v is byte[] bb ? bb : System.Text.Encoding.Unicode.GetBytes(System.Convert.ToString(v, Inv));
            }
        }
        catch (Exception ex) when (ex is FormatException or OverflowException or InvalidCastException)
        {
            throw new SqlError(245, $"Conversion failed when converting the value '{v}' of column '{c.Name}' to data type {c.Kind.ToString().ToLowerInvariant()}.");
        }
        return v;
    }

    static object Num(object v) => v is string s ? decimal.Parse(s.Trim(), NumberStyles.Float, Inv) : v;

    // ---- T-SQL functions that SQLite lacks -----------------------------------------------

    public static void Register(SqliteConnection c, Engine engine)
    {
        // SQL Server's default collation ignores case beyond ASCII too (Müller = MÜLLER); so do NOCASE and LIKE here,
        // and LIKE knows [a-z] / [^0-9] as T-SQL's does
        c.CreateCollation("NOCASE", (x, y) => string.Compare(x, y, StringComparison.OrdinalIgnoreCase));
        c.CreateFunction("like", (string pattern, object value) => Like(pattern, value, null));
        c.CreateFunction("like", (string pattern, object value, string escape) => Like(pattern, value, escape));
        c.CreateFunction("TSQL_GETDATE", () => DateText(DateTime.Now), isDeterministic: false);
        c.CreateFunction("TSQL_GETUTCDATE", () => DateText(DateTime.UtcNow), isDeterministic: false);
        c.CreateFunction("TSQL_NEWID", () => GuidText(Guid.NewGuid()), isDeterministic: false);
        c.CreateFunction("TSQL_LEN", (object s) => s == null ? (long?)null : Str(s).TrimEnd(' ').Length);
        c.CreateFunction("TSQL_LEFT", (object s, long n) => s == null ? null : Str(s)[..(int)Math.Clamp(n, 0, Str(s).Length)]);
        c.CreateFunction("TSQL_RIGHT", (object s, long n) => s == null ? null : Str(s)[^(int)Math.Clamp(n, 0, Str(s).Length)..]);
        // A negative count gives an empty string here, but SQL Server's SPACE and REPLICATE return
        // NULL; LEFT and RIGHT clamp a negative length to empty, where SQL Server raises an error.
        c.CreateFunction("TSQL_SPACE", (long n) => new string(' ', (int)Math.Max(0, n)));
        c.CreateFunction("REPLICATE", (object s, long n) => s == null ? null : string.Concat(Enumerable.Repeat(Str(s), (int)Math.Max(0, n))));
        c.CreateFunction("CHARINDEX", (object f, object s) => f == null || s == null ? (long?)null : Str(s).IndexOf(Str(f), StringComparison.OrdinalIgnoreCase) + 1);
        c.CreateFunction("CHARINDEX", (object f, object s, long start) => f == null || s == null ? (long?)null
            : Str(s).IndexOf(Str(f), (int)Math.Clamp(start - 1, 0, Str(s).Length), StringComparison.OrdinalIgnoreCase) + 1);
        // Only what double.TryParse accepts counts as numeric here, unlike SQL Server's ISNUMERIC,
        // which also returns 1 for strings such as '$' or '+'.
        c.CreateFunction("ISNUMERIC", (object s) => s is long or double || s is string t && double.TryParse(t, NumberStyles.Float, Inv, out _) ? 1L : 0L);
        c.CreateFunction("ISDATE", (object v) => { if (v is not string) return 0L; try { ToDate(v); return 1L; } catch (SqlError) { return 0L; } });
        c.CreateFunction("TSQL_ADD", (object a, object b) => Add(a, b));
        c.CreateFunction("YEAR", (object d) => d == null ? (long?)null : ToDate(d).Year);
        c.CreateFunction("MONTH", (object d) => d == null ? (long?)null : ToDate(d).Month);
        c.CreateFunction("DAY", (object d) => d == null ? (long?)null : ToDate(d).Day);
        c.CreateFunction("DATEADD", (string part, double n, object d) => d == null ? null : DateText(DateAdd(part, n, ToDate(d))));
        c.CreateFunction("DATEDIFF", (string part, object a, object b) => a == null || b == null ? (long?)null : DateDiff(part, ToDate(a), ToDate(b)));
        c.CreateFunction("DATEPART", (string part, object d) => d == null ? (long?)null : DatePart(part, ToDate(d)));
        c.CreateFunction("TSQL_CONVERT", (string type, object v) => ConvertTo(type, v, 0));
        c.CreateFunction("TSQL_CONVERT", (string type, object v, long style) => ConvertTo(type, v, (int)style));
        c.CreateFunction("TSQL_TRYCONVERT", (string type, object v) => { try { return ConvertTo(type, v, 0); } catch (SqlError) { return null; } });
        // Every property is a fixed value here, unlike SQL Server, which reports the running
        // instance.
        c.CreateFunction("SERVERPROPERTY", (string name) => name.ToLowerInvariant() switch
        {
            "productversion" => "15.0.2000.5", "productlevel" => "RTM", "edition" => "Developer Edition (stand-in)", "engineedition" => (object)3L,
            "machinename" or "servername" => "localhost", "collation" => "Latin1_General_CI_AS", "isintegratedsecurityonly" => 0L, _ => null,
        });
        c.CreateFunction("TSQL_TYPEINFO", (string declared, string what) => TypeInfo(declared, what));
        c.CreateFunction("OBJECT_ID", (string name) => engine.ObjectId(name));
        // The type argument is ignored, unlike SQL Server, where OBJECT_ID returns NULL when the
        // object is not of the given type.
        c.CreateFunction("OBJECT_ID", (string name, string type) => engine.ObjectId(name));
        c.CreateFunction("COL_LENGTH", (string table, string col) => engine.ColLength(table, col));
        // The property argument is ignored and the result is whatever IndexId gives, unlike SQL
        // Server, which returns the requested property's value.
        c.CreateFunction("INDEXPROPERTY", (long? objectId, string index, string property) => engine.IndexId(objectId, index));
        c.CreateFunction("DB_ID", (string name) => engine.DbId(name));
        c.CreateFunction("DB_NAME", () => engine.Database);
    }

    /// <summary>A declared column type (NVARCHAR_50, DECIMAL_18_2, INTEGER for identity) for the catalog views.</summary>
    static object TypeInfo(string declared, string what)
    {
        var m = Regex.Match((declared ?? "").ToUpperInvariant(), @"^([A-Z0-9]+)(?:_(\d+|MAX))?(?:_(\d+))?");
        string name = m.Groups[1].Value == "INTEGER" ? "int" : m.Groups[1].Value.ToLowerInvariant();
        bool chars = name.Contains("char") || name.Contains("text") || name.Contains("binary") || name == "image" || name == "xml";
        return what switch
        {
            "name" => name,
            "length" => !chars ? null : m.Groups[2].Value is "MAX" or "" ? -1L : long.Parse(m.Groups[2].Value),
            "precision" => name is "decimal" or "numeric" ? (m.Groups[2].Success ? long.Parse(m.Groups[2].Value) : 18L)
                : name switch { "int" => 10L, "bigint" => 19L, "smallint" => 5L, "tinyint" => 3L, "float" => 53L, "real" => 24L, "money" => 19L, _ => null },
            "scale" => name is "decimal" or "numeric" ? (m.Groups[3].Success ? long.Parse(m.Groups[3].Value) : 0L) : name is "money" ? 4L : name.Contains("int") ? 0L : null,
            _ => null,
        };
    }

    static readonly System.Collections.Concurrent.ConcurrentDictionary<(string, string), Regex> LikePatterns = new();

    static long? Like(string pattern, object value, string escape)
    {
        if (pattern == null || value == null) return null;
        var rx = LikePatterns.GetOrAdd((pattern, escape), k =>
        {
            var sb = new System.Text.StringBuilder("^");
            for (int i = 0; i < k.Item1.Length; i++)
            {
                char ch = k.Item1[i];
                if (k.Item2 != null && k.Item2.Length > 0 && ch == k.Item2[0] && i + 1 < k.Item1.Length) sb.Append(Regex.Escape(k.Item1[++i].ToString()));
                else if (ch == '%') sb.Append("[\\s\\S]*");
                else if (ch == '_') sb.Append("[\\s\\S]");
                else if (ch == '[' && k.Item1.IndexOf(']', i + 1) is int close and > 0)
                {
                    string set = k.Item1[(i + 1)..close];
                    sb.Append('[').Append(set.Replace("\\", "\\\\")).Append(']'); // [^…] means "not" in both
                    i = close;
                }
                else sb.Append(Regex.Escape(ch.ToString()));
            }
            return new Regex(sb.Append('$').ToString(), RegexOptions.IgnoreCase | RegexOptions.CultureInvariant);
        });
        return rx.IsMatch(Str(value)) ? 1 : 0;
    }

    static string Str(object v) => v as string ?? System.Convert.ToString(v, Inv);

    /// <summary>'+' between operands whose types the translator could not tell: text joins, numbers add.</summary>
    static object Add(object a, object b)
    {
        if (a == null || b == null) return null;
        // Any string operand makes '+' join text, so '1' + 1 gives '11' here, while SQL Server
        // converts the string to int by type precedence and gives 2.
        if (a is string || b is string) return Str(a) + Str(b);
        if (a is long x && b is long y) return x + y;
        return System.Convert.ToDouble(a, Inv) + System.Convert.ToDouble(b, Inv);
    }

    static string Part(string p) => p.ToLowerInvariant() switch
    {
        "yy" or "yyyy" or "year" => "year", "qq" or "q" or "quarter" => "quarter", "mm" or "m" or "month" => "month",
        "dy" or "y" or "dayofyear" => "dayofyear", "dd" or "d" or "day" => "day", "wk" or "ww" or "week" => "week",
        "dw" or "weekday" => "weekday", "hh" or "hour" => "hour", "mi" or "n" or "minute" => "minute",
        "ss" or "s" or "second" => "second", "ms" or "millisecond" => "millisecond",
        _ => throw new SqlError(155, $"'{p}' is not a recognized datepart option."),
    };

    static DateTime DateAdd(string part, double n, DateTime d) => Part(part) switch
    {
        "year" => d.AddYears((int)n), "quarter" => d.AddMonths(3 * (int)n), "month" => d.AddMonths((int)n),
        "week" => d.AddDays(7 * (int)n), "hour" => d.AddHours((int)n), "minute" => d.AddMinutes((int)n),
        "second" => d.AddSeconds((int)n), "millisecond" => d.AddMilliseconds((int)n), _ => d.AddDays((int)n),
    };

    static long DateDiff(string part, DateTime a, DateTime b) => Part(part) switch
    {
        "year" => b.Year - a.Year,
        "quarter" => (b.Year * 4 + (b.Month - 1) / 3) - (a.Year * 4 + (a.Month - 1) / 3),
        "month" => (b.Year * 12 + b.Month) - (a.Year * 12 + a.Month),
        "week" => ((b.Date - a.Date).Days + (int)a.DayOfWeek - (int)b.DayOfWeek) / 7,
        "hour" => (long)(Trunc(b, TimeSpan.TicksPerHour) - Trunc(a, TimeSpan.TicksPerHour)) / TimeSpan.TicksPerHour,
        "minute" => (long)(Trunc(b, TimeSpan.TicksPerMinute) - Trunc(a, TimeSpan.TicksPerMinute)) / TimeSpan.TicksPerMinute,
        "second" => (long)(Trunc(b, TimeSpan.TicksPerSecond) - Trunc(a, TimeSpan.TicksPerSecond)) / TimeSpan.TicksPerSecond,
        "millisecond" => (long)(b - a).TotalMilliseconds,
        _ => (b.Date - a.Date).Days,
    };

    static long Trunc(DateTime d, long unit) => d.Ticks - d.Ticks % unit;

    /// <summary>
    /// Weekday and week always count from Sunday, as SQL Server does only under SET DATEFIRST 7,
    /// its us_english default.
    /// </summary>
    static long DatePart(string part, DateTime d) => Part(part) switch
    {
        "year" => d.Year, "quarter" => (d.Month - 1) / 3 + 1, "month" => d.Month, "dayofyear" => d.DayOfYear,
        "week" => CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(d, CalendarWeekRule.FirstDay, DayOfWeek.Sunday),
        "weekday" => (int)d.DayOfWeek + 1, "hour" => d.Hour, "minute" => d.Minute, "second" => d.Second,
        "millisecond" => d.Millisecond, _ => d.Day,
    };

    /// <summary>CONVERT(type, value[, style]) and CAST(value AS type).</summary>
    public static object ConvertTo(string type, object v, int style)
    {
        if (v == null) return null;
        var m = Regex.Match(type.Trim().ToLowerInvariant(), @"^([a-z0-9]+)\s*(?:[(_]\s*(\w+?)\s*(?:[,_]\s*(\d+))?\s*\)?)?$");
        string t = m.Groups[1].Value, len = m.Groups[2].Value;
        try
        {
            switch (t)
            {
                case "int": case "bigint": case "smallint": case "tinyint":
                    // All four integer types return a long with no range check, so 3000000000
                    // passes as int here, where SQL Server raises an arithmetic overflow.
                    return v switch { long l => l, double d => (long)Math.Truncate(d), _ => long.Parse(Str(v).Trim(), NumberStyles.Integer, Inv) };
                case "bit":
                    // Only '1' and 'true' become 1 here, while SQL Server also turns other nonzero
                    // numeric strings such as '2' into 1.
                    return v is string bs ? (bs == "1" || bs.Equals("true", StringComparison.OrdinalIgnoreCase) ? 1L : 0L) : System.Convert.ToDouble(v, Inv) != 0 ? 1L : 0L;
                case "float": case "real": case "money": case "smallmoney":
                    return v is string fs ? double.Parse(fs.Trim(), NumberStyles.Float, Inv) : System.Convert.ToDouble(v, Inv);
                case "decimal": case "numeric":
                    {
                        double d = v is string ds ? double.Parse(ds.Trim(), NumberStyles.Float, Inv) : System.Convert.ToDouble(v, Inv);
                        return Math.Round(d, m.Groups[3].Success ? int.Parse(m.Groups[3].Value) : 0, MidpointRounding.AwayFromZero);
                    }
                case "datetime": case "smalldatetime": case "datetime2": case "datetimeoffset": return DateText(ToDate(v, style));
                case "date": return DateText(ToDate(v, style).Date);
                case "time": return ToDate(v, style).ToString("HH:mm:ss", Inv);
                case "uniqueidentifier": return GuidText(Guid.Parse(Str(v)));
                case "varbinary": case "binary": case "image": return v as byte[] ?? System.Text.Encoding.Unicode.GetBytes(Str(v));
                default: // char, varchar, nchar, nvarchar, text, ntext, sysname
                    string s = v switch
                    {
                        string sv when style != 0 && IsoDate.IsMatch(sv) => FormatDate(ToDate(sv), style),
                        double d => d.ToString("0.################", Inv),
                        byte[] b => System.Text.Encoding.Unicode.GetString(b),
                        _ => Str(v),
                    };
                    // Without a length nothing is cut, unlike SQL Server, where CAST or CONVERT to
                    // char or varchar without one keeps 30 characters.
                    if (int.TryParse(len, out int n) && s.Length > n) s = s[..n];
                    return s;
            }
        }
        catch (Exception ex) when (ex is FormatException or OverflowException)
        {
            throw new SqlError(245, $"Conversion failed when converting the value '{v}' to data type {t}.");
        }
    }

    static string FormatDate(DateTime d, int style) => d.ToString(style switch
    {
        104 => "dd.MM.yyyy", 4 => "dd.MM.yy", 103 => "dd/MM/yyyy", 101 => "MM/dd/yyyy", 112 => "yyyyMMdd", 108 or 8 => "HH:mm:ss",
        23 => "yyyy-MM-dd", 120 or 20 => "yyyy-MM-dd HH:mm:ss", 126 => "yyyy-MM-ddTHH:mm:ss.fff", _ => "yyyy-MM-dd HH:mm:ss.fff",
    }, Inv);
}
