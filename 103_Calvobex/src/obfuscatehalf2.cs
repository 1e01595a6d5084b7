/// <summary>
/// Defines two records that pair a StatusCode with a UTC timestamp and write the code as one byte
/// followed by the timestamp's Ticks, plus a DefaultStore that passes a fixed Coordinates value to
/// its base. GuidTimedRecord also writes a leading Int32 id taken from a new Guid's hash, and reads
/// that same layout back.
/// </summary>
internal class GuidTimedRecord : Serializable2 {
    private int instanceId;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private StatusCode kind;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.DateTime timestamp;
    internal StatusCode Kind {
        get => kind;
        set => kind = value;
    }
    internal System.DateTime Timestamp {
        get => timestamp;
        set => timestamp = value;
    }
    internal GuidTimedRecord() {
        System.Guid guid = System.Guid.NewGuid();
        // The id is only a Guid hash code, so two instances can share it; CopyFrom and GetHashCode
        // ignore it.
        instanceId = guid.GetHashCode();
        Timestamp = System.DateTime.UtcNow;
        Kind = (StatusCode)(byte)ValueProvider.hyq(1);
    }
    internal void CopyFrom(GuidTimedRecord other) {
        if (other == null) {
            return;
        }
        Kind = other.Kind;
        Timestamp = other.Timestamp;
    }
    internal override void WriteTo(System.IO.BinaryWriter writer) {
        writer.Write(instanceId);
        writer.Write((byte)Kind);
        writer.Write(Timestamp.Ticks);
    }
    internal override void ReadFrom(System.IO.BinaryReader reader) {
        // Reads must follow WriteTo's order of an Int32 id, a Kind byte, then Int64 ticks;
        // changing one method alone misaligns the stream.
        instanceId = reader.ReadInt32();
        Kind = (StatusCode)reader.ReadByte();
        // Only ticks are stored, so the DateTimeKind is set here rather than restored from the
        // stream.
        Timestamp = new System.DateTime(reader.ReadInt64(), (System.DateTimeKind)ValueProvider.hyq(0));
    }
    public override int GetHashCode() {
        return Kind.GetHashCode() ^ Timestamp.GetHashCode();
    }
}
internal class TimedRecord : Serializable2 {
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private StatusCode kind;
    [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
    private System.DateTime timestamp;
    internal StatusCode Kind {
        get => kind;
        set => kind = value;
    }
    internal System.DateTime Timestamp {
        get => timestamp;
        set => timestamp = value;
    }
    internal TimedRecord() {
        Kind = (StatusCode)(byte)ValueProvider.hyq(1);
        Timestamp = System.DateTime.UtcNow;
    }
    internal void CopyFrom(TimedRecord other) {
        if (other == null) {
            return;
        }
        Kind = other.Kind;
        Timestamp = other.Timestamp;
    }
    internal override void WriteTo(System.IO.BinaryWriter writer) {
        // This layout lacks GuidTimedRecord's leading Int32 id, so the two record types cannot
        // read each other's bytes.
        writer.Write((byte)Kind);
        writer.Write(Timestamp.Ticks);
    }
    public override int GetHashCode() {
        return (int)Kind ^ Timestamp.GetHashCode();
    }
}
internal class DefaultStore : SettingsEntryBase {
    internal DefaultStore() : base((Coordinates)(byte)ValueProvider.hyq(0)) {
    }
}
