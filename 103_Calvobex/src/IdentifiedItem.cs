/// <summary>
/// Pairs a name with an id, both starting empty; CopyFrom takes both from another item unless it is
/// null, and the hash XORs both strings' hashes.
/// </summary>
internal class IdentifiedItem {
    internal string Name { get; set; }
    internal string Id { get; set; }
    internal IdentifiedItem() {
        this.Name = string.Empty;
        this.Id = string.Empty;
    }

    internal void CopyFrom(IdentifiedItem os) {
        if (os == null) {
            return;
        }

        this.Name = os.Name;
        this.Id = os.Id;
    }

    public override int GetHashCode() {
        int result = 0;
        result = this.Name.GetHashCode() ^ this.Id.GetHashCode();
        return result;
    }
}
