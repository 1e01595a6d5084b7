/// <summary>
/// Holds two strings that start empty; CopyFrom copies both from another record and does nothing
/// for null, and the hash XORs both fields' hashes.
/// </summary>
internal class HardwareRecord {
    internal string ProcessorId { get; set; }
    internal string BoardSerial { get; set; }
    internal HardwareRecord() {
        this.ProcessorId = string.Empty;
        this.BoardSerial = string.Empty;
    }

    internal void CopyFrom(HardwareRecord info) {
        if (info == null) {
            return;
        }

        this.ProcessorId = info.ProcessorId;
        this.BoardSerial = info.BoardSerial;
    }

    public override int GetHashCode() {
        int result = 0;
        result = ProcessorId.GetHashCode() ^ BoardSerial.GetHashCode();

        return result;
    }

}
