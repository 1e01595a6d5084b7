/*
 * Holds a two-character name, starting empty, that is written to a binary stream as its two
 * characters in reverse order; equality, hashing and text form all go by that name alone, and
 * Clone copies it into a new entry.
 */
using System.IO;

/// <summary>A two-character name that can be written to a binary stream.</summary>
internal class NameEntry : Serializable2
{
    internal const int FormatVersion = 2;

    private string name;

    internal NameEntry()
    {
        this.name = string.Empty;
    }

    internal string Name
    {
        get
        {
            return this.name;
        }
        set
        {
            // Any other value is ignored and the previous name stays, so setting "abc" on a new
            // entry leaves it empty.
            if (!string.IsNullOrEmpty(value) && value.Length == 2)
            {
                this.name = value;
            }
        }
    }

    internal override void WriteTo(BinaryWriter bw)
    {
        // The second character goes first, so "AB" is written as 'B' then 'A'.
        bw.Write(this.Name[1]);
        bw.Write(this.Name[0]);
    }

    public override bool Equals(object obj)
    {
        NameEntry other = obj as NameEntry;
        if (other == null)
        {
            return false;
        }
        // Only the name is compared, which keeps Equals consistent with GetHashCode.
        return this.Name == other.Name;
    }

    public override int GetHashCode()
    {
        return this.Name.GetHashCode();
    }

    public override string ToString()
    {
        return this.Name;
    }

    public NameEntry Clone()
    {
        return new NameEntry
        {
            Name = this.Name
        };
    }
}
