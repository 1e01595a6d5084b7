// Stand-in for SQL Server (not the real product): TDS token writer (replies) and reader (RPC parameters).
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

public enum ColKind { Int, BigInt, SmallInt, TinyInt, Bit, Float, Real, Decimal, Money, NVarChar, VarBinary, DateTime, Date, Guid }

public sealed class Column
{
    public string Name;
    public ColKind Kind;
    public byte Precision = 18, Scale;
    public bool Long; // nvarchar(max) / varbinary(max): sent as PLP
    public int Size;  // declared length: characters (nvarchar) or bytes (varbinary); 0 when not known
    public bool Nullable = true, Identity, Key;
    public string BaseTable, BaseColumn; // for browse mode (FillSchema, SqlCommandBuilder); null for expressions
}

public sealed class TdsWriter
{
    public const byte TokDone = 0xFD, TokDoneProc = 0xFE, TokDoneInProc = 0xFF;
    /// <summary>
    /// Every nvarchar column is described with this one collation, while SQL Server sends each
    /// column's own collation.
    /// </summary>
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // Latin1_General CI_AS, code page 1252
    static readonly DateTime Epoch1900 = new(1900, 1, 1);

    readonly MemoryStream _m = new();
    public byte[] ToArray() => _m.ToArray();

    void B(byte b) => _m.WriteByte(b);
    void U16(int v) { B((byte)v); B((byte)(v >> 8)); }
    void I32(int v) => _m.Write(BitConverter.GetBytes(v));
    void I64(long v) => _m.Write(BitConverter.GetBytes(v));
    void BVarChar(string s) { B((byte)s.Length); _m.Write(Encoding.Unicode.GetBytes(s)); }
    void UsVarChar(string s) { U16(s.Length); _m.Write(Encoding.Unicode.GetBytes(s)); }

    /// <summary>Writes a token whose body length is a USHORT before the body.</summary>
    void Token(byte token, Action<TdsWriter> body)
    {
        var inner = new TdsWriter();
        body(inner);
        var bytes = inner.ToArray();
        B(token); U16(bytes.Length); _m.Write(bytes);
    }

    public void Done(int status, int curCmd, long rows, byte token)
    {
        B(token); U16(status); U16(curCmd); I64(rows);
    }

    public void Error(int number, byte state, byte cls, string message) => Message(0xAA, number, state, cls, message);
    public void Info(int number, byte state, byte cls, string message) => Message(0xAB, number, state, cls, message);

    void Message(byte token, int number, byte state, byte cls, string message) => Token(token, w =>
    {
        w.I32(number); w.B(state); w.B(cls); w.UsVarChar(message.Length > 4000 ? message[..4000] : message);
        // The line number is always 1 and the procedure name empty, while SQL Server reports the
        // line of the batch and the procedure that raised the message.
        w.BVarChar("SqlServer stand-in"); w.BVarChar(""); w.I32(1);
    });

    public void EnvChange(byte type, string newValue, string oldValue) => Token(0xE3, w =>
    {
        w.B(type); w.BVarChar(newValue); w.BVarChar(oldValue);
    });

    public void EnvChangeBytes(byte type, byte[] newValue, byte[] oldValue) => Token(0xE3, w =>
    {
        w.B(type); w.B((byte)newValue.Length); w._m.Write(newValue); w.B((byte)oldValue.Length); w._m.Write(oldValue);
    });

    public void LoginAck() => Token(0xAD, w =>
    {
        w.B(1); w._m.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 });
        w.BVarChar("SQL Server stand-in"); w._m.Write(new byte[] { 15, 0, 0x07, 0xD0 });
    });

    public void ReturnStatus(int value) { B(0x79); I32(value); }

    public void ColMetadata(IReadOnlyList<Column> cols, bool browse = false)
    {
        B(0x81); U16(cols.Count);
        foreach (var c in cols)
        {
            I32(0);
            U16((c.Nullable ? 0x01 : 0) | (c.BaseTable != null ? 0x08 : 0) | (c.Identity ? 0x10 : 0) | (browse && c.Key ? 0x4000 : 0));
            if (Fixed(c)) { B(FixedType[c.Kind]); BVarChar(c.Name ?? ""); continue; }
            switch (c.Kind)
            {
                case ColKind.Int: B(0x26); B(4); break;
                case ColKind.BigInt: B(0x26); B(8); break;
                case ColKind.SmallInt: B(0x26); B(2); break;
                case ColKind.TinyInt: B(0x26); B(1); break;
                case ColKind.Bit: B(0x68); B(1); break;
                case ColKind.Float: B(0x6D); B(8); break;
                case ColKind.Real: B(0x6D); B(4); break;
                case ColKind.Decimal: B(0x6A); B(17); B(c.Precision); B(c.Scale); break;
                case ColKind.Money: B(0x6E); B(8); break;
                case ColKind.DateTime: B(0x6F); B(8); break;
                case ColKind.Date: B(0x28); break;
                case ColKind.Guid: B(0x24); B(16); break;
                case ColKind.NVarChar: B(0xE7); U16(c.Long ? 0xFFFF : c.Size is > 0 and <= 4000 ? c.Size * 2 : 8000); _m.Write(Collation); break;
                case ColKind.VarBinary: B(0xA5); U16(c.Long ? 0xFFFF : c.Size is > 0 and <= 8000 ? c.Size : 8000); break;
            }
            BVarChar(c.Name ?? "");
        }
    }

    /// <summary>Browse mode (SET NO_BROWSETABLE ON, sent for CommandBehavior.KeyInfo): the base tables and,
    /// per column, its table and whether it is a key or an expression.</summary>
    public void BrowseInfo(IReadOnlyList<Column> cols)
    {
        var tables = cols.Where(c => c.BaseTable != null).Select(c => c.BaseTable).Distinct(StringComparer.OrdinalIgnoreCase).ToList();
        // Every base table is named with two parts under schema dbo, while SQL Server sends the
        // schema the table really belongs to.
        Token(0xA4, w => { foreach (var t in tables) { w.B(2); w.UsVarChar("dbo"); w.UsVarChar(t); } });
        Token(0xA5, w =>
        {
            for (int i = 0; i < cols.Count; i++)
            {
                var c = cols[i];
                bool renamed = c.BaseColumn != null && c.BaseColumn != c.Name;
                w.B((byte)(i + 1));
                w.B(c.BaseTable == null ? (byte)0 : (byte)(tables.FindIndex(t => t.Equals(c.BaseTable, StringComparison.OrdinalIgnoreCase)) + 1));
                w.B((byte)((c.BaseTable == null ? 0x04 : 0) | (c.Key ? 0x08 : 0) | (renamed ? 0x20 : 0)));
                if (renamed) w.BVarChar(c.BaseColumn);
            }
        });
    }

    public void Row(IReadOnlyList<Column> cols, object[] values)
    {
        B(0xD1);
        for (int i = 0; i < cols.Count; i++) Value(cols[i], values[i]);
    }

    /// <summary>A column that can't be NULL comes with a fixed-length type, as SQL Server sends it: no length byte.</summary>
    static bool Fixed(Column c) => !c.Nullable && FixedType.ContainsKey(c.Kind);
    static readonly Dictionary<ColKind, byte> FixedType = new()
    {
        [ColKind.Int] = 0x38, [ColKind.BigInt] = 0x7F, [ColKind.SmallInt] = 0x34, [ColKind.TinyInt] = 0x30, [ColKind.Bit] = 0x32,
        [ColKind.Float] = 0x3E, [ColKind.Real] = 0x3B, [ColKind.Money] = 0x3C, [ColKind.DateTime] = 0x3D,
    };

    void Value(Column c, object v)
    {
        if (Fixed(c))
        {
            var ms = new TdsWriter();
            ms.Value(new Column { Kind = c.Kind, Name = c.Name }, v ?? Activator.CreateInstance(ClrType[c.Kind]));
            _m.Write(ms.ToArray().AsSpan(1)); // the same bytes without the length
            return;
        }
        if (v == null)
        {
            if (c.Long) I64(-1);                                           // PLP null
            else if (c.Kind is ColKind.NVarChar or ColKind.VarBinary) U16(0xFFFF);
            else B(0);
            return;
        }
        switch (c.Kind)
        {
            case ColKind.Int: B(4); I32((int)v); break;
            case ColKind.BigInt: B(8); I64((long)v); break;
            case ColKind.SmallInt: B(2); U16((short)v); break;
            case ColKind.TinyInt: B(1); B((byte)v); break;
            case ColKind.Bit: B(1); B((bool)v ? (byte)1 : (byte)0); break;
            case ColKind.Float: B(8); _m.Write(BitConverter.GetBytes((double)v)); break;
            case ColKind.Real: B(4); _m.Write(BitConverter.GetBytes((float)v)); break;
            case ColKind.Money:
                long money = (long)decimal.Round((decimal)v * 10000m);
                B(8); I32((int)(money >> 32)); I32((int)money); break;
            case ColKind.Decimal:
                {
                    var d = (decimal)v;
                    var scaled = new BigInteger(decimal.Round(Math.Abs(d) * Pow10(c.Scale)));
                    var mag = scaled.ToByteArray(isUnsigned: true, isBigEndian: false);
                    int len = c.Precision <= 9 ? 4 : c.Precision <= 19 ? 8 : c.Precision <= 28 ? 12 : 16;
                    B((byte)(len + 1)); B(d < 0 ? (byte)0 : (byte)1);
                    for (int i = 0; i < len; i++) B(i < mag.Length ? mag[i] : (byte)0);
                    break;
                }
            case ColKind.DateTime:
                {
                    var dt = (DateTime)v;
                    int days = (int)(dt.Date - Epoch1900).TotalDays;
                    long ticks = (long)Math.Round(dt.TimeOfDay.Ticks / 10000.0 * 0.3);
                    if (ticks >= 300L * 86400) { days++; ticks = 0; }
                    B(8); I32(days); I32((int)ticks); break;
                }
            case ColKind.Date:
                {
                    int days = (int)(((DateTime)v).Date - DateTime.MinValue).TotalDays;
                    B(3); B((byte)days); B((byte)(days >> 8)); B((byte)(days >> 16)); break;
                }
            case ColKind.Guid: B(16); _m.Write(((Guid)v).ToByteArray()); break;
            case ColKind.NVarChar:
            case ColKind.VarBinary:
                {
                    var bytes = v as byte[] ?? Encoding.Unicode.GetBytes((string)v);
                    if (c.Long)
                    {
                        I64(bytes.Length);
                        if (bytes.Length > 0) { I32(bytes.Length); _m.Write(bytes); }
                        I32(0);
                    }
                    else { U16(bytes.Length); _m.Write(bytes); }
                    break;
                }
        }
    }

    static readonly Dictionary<ColKind, Type> ClrType = new()
    {
        [ColKind.Int] = typeof(int), [ColKind.BigInt] = typeof(long), [ColKind.SmallInt] = typeof(short), [ColKind.TinyInt] = typeof(byte),
        [ColKind.Bit] = typeof(bool), [ColKind.Float] = typeof(double), [ColKind.Real] = typeof(float), [ColKind.Money] = typeof(decimal),
        [ColKind.DateTime] = typeof(DateTime),
    };

    static decimal Pow10(int n) { decimal r = 1; for (int i = 0; i < n; i++) r *= 10; return r; }
}

/// <summary>Reads RPC parameters: TYPE_INFO and value, turned into what SQLite binds.</summary>
public sealed class TdsReader(byte[] m, int pos)
{
    int _p = pos;
    public bool End => _p >= m.Length;
    public byte Peek() => m[_p];
    public byte Byte() => m[_p++];
    public int UShort() { int v = BitConverter.ToUInt16(m, _p); _p += 2; return v; }
    public int Int() { int v = BitConverter.ToInt32(m, _p); _p += 4; return v; }
    public long Long() { long v = BitConverter.ToInt64(m, _p); _p += 8; return v; }
    public byte[] Bytes(int n) { var b = m.AsSpan(_p, n).ToArray(); _p += n; return b; }
    public string Chars(int n) => Encoding.Unicode.GetString(Bytes(n * 2));

    byte[] Plp()
    {
        long total = Long();
        if (total == -1) return null;
        var ms = new MemoryStream();
        for (int n = Int(); n != 0; n = Int()) ms.Write(Bytes(n));
        return ms.ToArray();
    }

    static readonly DateTime Epoch1900 = new(1900, 1, 1);

    /// <summary>A TYPE_INFO: the type byte and its length / precision / scale.</summary>
    public record struct TypeInfo(byte Type, int MaxLen, int Scale);

    public object TypedValue() => Value(Type());

    public TypeInfo Type(bool withTableName = false)
    {
        byte t = Byte();
        switch (t)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24: return new(t, Byte(), 0);
            case 0x6A: case 0x6C: { int len = Byte(); Byte(); return new(t, len, Byte()); }
            case 0x29: case 0x2A: case 0x2B: return new(t, 0, Byte());
            case 0xA7: case 0xAF: case 0xE7: case 0xEF: { int max = UShort(); Bytes(5); return new(t, max, 0); }
            case 0xA5: case 0xAD: return new(t, UShort(), 0);
            case 0x23: case 0x63: case 0x22:
                {
                    int max = Int(); if (t != 0x22) Bytes(5);
                    if (withTableName) for (int parts = Byte(); parts > 0; parts--) Chars(UShort());
                    return new(t, max, 0);
                }
            case 0xF1: if (Byte() != 0) throw new NotSupportedException("typed XML"); return new(t, 0xFFFF, 0);
            default: return new(t, 0, 0); // fixed-length types and DATEN: nothing more
        }
    }

    /// <summary>A value of the given type, as SQLite keeps it (see Values). rowText: text/ntext/image in a ROW token
    /// come with a text pointer and timestamp.</summary>
    public object Value(TypeInfo ti, bool rowText = false)
    {
        byte t = ti.Type;
        switch (t)
        {
            case 0x1F: return null;
            case 0x30: return (long)Byte();
            case 0x32: return (long)Byte();
            case 0x34: return (long)(short)UShort();
            case 0x38: return (long)Int();
            case 0x7F: return Long();
            case 0x3B: { var v = BitConverter.ToSingle(m, _p); _p += 4; return (double)v; }
            case 0x3E: { var v = BitConverter.ToDouble(m, _p); _p += 8; return v; }
            case 0x3C: return Money(8);
            case 0x7A: return Money(4);
            case 0x3D: return DateTimeValue(8);
            case 0x3A: return DateTimeValue(4);
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                {
                    int len = Byte();
                    if (len == 0) return null;
                    switch (t)
                    {
                        case 0x26: return len switch { 1 => (long)Byte(), 2 => (long)(short)UShort(), 4 => (long)Int(), _ => Long() };
                        case 0x68: return (long)Byte();
                        case 0x6D: return len == 4 ? (double)BitConverter.ToSingle(Bytes(4)) : BitConverter.ToDouble(Bytes(8));
                        case 0x6E: return Money(len);
                        case 0x6F: return DateTimeValue(len);
                        default: return Values.GuidText(new Guid(Bytes(16)));
                    }
                }
            case 0x6A: case 0x6C:
                {
                    int len = Byte();
                    if (len == 0) return null;
                    bool positive = Byte() == 1;
                    var mag = new BigInteger(Bytes(len - 1), isUnsigned: true);
                    // A decimal or numeric value becomes a double here, so a value with more than
                    // about 15 significant digits loses precision, while SQL Server keeps it
                    // exact.
                    double v = (double)mag / Math.Pow(10, ti.Scale);
                    return positive ? v : -v;
                }
            case 0x28:
                {
                    int len = Byte(); if (len == 0) return null;
                    var b = Bytes(3); return Values.DateText(DateTime.MinValue.AddDays(b[0] | b[1] << 8 | b[2] << 16));
                }
            case 0x29: case 0x2A: case 0x2B:
                {
                    int scale = ti.Scale, len = Byte(); if (len == 0) return null;
                    int tlen = scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                    long time = 0; var tb = Bytes(tlen);
                    for (int i = tlen - 1; i >= 0; i--) time = time * 256 + tb[i];
                    var ticks = time * (long)Math.Pow(10, 7 - scale);
                    if (t == 0x29) return new TimeSpan(ticks).ToString(@"hh\:mm\:ss\.fffffff");
                    var db = Bytes(3);
                    var dt = DateTime.MinValue.AddDays(db[0] | db[1] << 8 | db[2] << 16).AddTicks(ticks);
                    // The offset is added to the stored time and then dropped, so only the local
                    // date and time remain, while SQL Server keeps a datetimeoffset together with
                    // its offset.
                    if (t == 0x2B) { dt = dt.AddMinutes((short)UShort()); }
                    return Values.DateText(dt);
                }
            case 0xA7: case 0xAF: case 0xE7: case 0xEF:
                {
                    byte[] b = ti.MaxLen == 0xFFFF ? Plp() : ReadShortLen();
                    if (b == null) return null;
                    // The collation skipped in Type is not used, so char and varchar bytes are
                    // always read as Latin-1. A byte such as 0x80, the euro sign in code page
                    // 1252, therefore comes out as a different character than SQL Server would
                    // give.
                    return t is 0xE7 or 0xEF ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);
                }
            case 0xA5: case 0xAD: return ti.MaxLen == 0xFFFF ? Plp() : ReadShortLen();
            case 0x23: case 0x63: case 0x22:
                {
                    if (rowText) { int ptr = Byte(); if (ptr == 0) return null; Bytes(ptr + 8); }
                    int len = Int(); if (len == -1) return null;
                    var b = Bytes(len);
                    return t == 0x22 ? b : t == 0x63 ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);
                }
            case 0xF1: { var b = Plp(); return b == null ? null : Encoding.Unicode.GetString(b); }
            // Types not handled above, sql_variant and table-valued parameters among them, throw
            // here, while SQL Server accepts them.
            default: throw new NotSupportedException($"TDS type 0x{t:X2}");
        }
    }

    byte[] ReadShortLen() { int len = UShort(); return len == 0xFFFF ? null : Bytes(len); }

    object Money(int len)
    {
        long v = len == 4 ? Int() : ((long)Int() << 32) | (uint)Int();
        // Money also ends as a double, with the same loss of exactness for large values as
        // decimal.
        return (double)(v / 10000m);
    }

    object DateTimeValue(int len)
    {
        if (len == 4) { int d = UShort(), min = UShort(); return Values.DateText(Epoch1900.AddDays(d).AddMinutes(min)); }
        int days = Int(); long ticks = (uint)Int();
        return Values.DateText(Epoch1900.AddDays(days).AddMilliseconds(Math.Round(ticks / 0.3)));
    }
}
