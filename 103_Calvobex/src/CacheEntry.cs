using System;
using System.IO;

internal class CacheEntry : Serializable2
{
    private string _key;
    internal string Key
    {
        get { return _key; }
        set { _key = value; }
    }

    private DateTime _dt;
    internal DateTime Timestamp
    {
        get { return _dt; }
        set { _dt = value; }
    }

    private string _value;
    internal string Value
    {
        get { return _value; }
        set { _value = value; }
    }

    internal CacheEntry()
    {
        Key = string.Empty;
        Timestamp = DateHelpers.GetPlaceholderDate();
        Value = string.Empty;
    }

    internal bool IsEmpty()
    {
        return (string.IsNullOrEmpty(Key) || string.IsNullOrEmpty(Value));
    }

    /// <summary>
    /// 写入
    /// </summary>
    internal override void WriteTo(BinaryWriter w)
    {
        w.Write(Key);
        DateTime dt = Timestamp;
        w.Write(dt.Ticks);
        w.Write(Value);
    }

    /// <summary>
    /// 复制克隆
    /// </summary>
    internal void CopyFrom(CacheEntry rule)
    {
        if (rule == null)
        {
            return;
        }
        Key = rule.Key;
        Timestamp = rule.Timestamp;
        Value = rule.Value;
    }

    public override int GetHashCode()
    {
        DateTime dt = Timestamp;
        return Key.GetHashCode() ^ dt.GetHashCode() ^ Value.GetHashCode();
    }
}
