using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;

/// <summary>A list of name entries that can be read from and written to a binary stream.</summary>
internal class EntryList : Serializable2
{
    [DebuggerBrowsable(DebuggerBrowsableState.Never)]
    private List<NameEntry> entries;

    internal EntryList()
    {
        this.Entries = new List<NameEntry>();
    }

    internal List<NameEntry> Entries
    {
        get
        {
            return this.entries;
        }
        private set
        {
            this.entries = value;
        }
    }

    /// <summary>Removes all entries.</summary>
    internal void ClearEntries()
    {
        this.Entries.Clear();
    }

    /// <summary>Reads the entries from a binary stream.</summary>
    /// <param name="br">The binary reader.</param>
    internal override void ReadFrom(BinaryReader br)
    {
        int count = br.ReadInt32();
        this.Entries.Clear();
        for (int i = 0; i < count; i++)
        {
            NameEntry entry = new NameEntry();
            entry.ReadFrom(br);
            this.Entries.Add(entry);
        }
    }

    /// <summary>Writes the entries to a binary stream.</summary>
    /// <param name="bw">The binary writer.</param>
    internal override void WriteTo(BinaryWriter bw)
    {
        bw.Write(this.Entries.Count);
        foreach (NameEntry entry in this.Entries)
        {
            entry.WriteTo(bw);
        }
    }

    public override int GetHashCode()
    {
        return this.Entries.GetHashCode();
    }

    /// <summary>Joins the names of all entries into one string.</summary>
    /// <returns>The joined names, or an empty string when there are no entries.</returns>
    public override string ToString()
    {
        if (this.Entries.Count <= 0)
        {
            return "";
        }
        StringBuilder stringBuilder = new StringBuilder();
        foreach (NameEntry entry in this.Entries)
        {
            stringBuilder.Append(entry.ToString());
        }
        return stringBuilder.ToString();
    }
}
