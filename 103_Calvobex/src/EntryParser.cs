/// <summary>
/// Splits a string into NameEntry chunks whose length is ValueProvider.hyq(3), builds one entry
/// from a string of exactly that length, and deep-copies entry lists by cloning each entry.
/// ParseInto and CopyEntries clear the target list first, so they replace its contents rather than
/// append.
/// </summary>
internal static class EntryParser {
    internal static NameEntry Create(string text) {
        NameEntry entry = default;
        // Text that is null, empty or not exactly one chunk long yields the default NameEntry.
        if (!string.IsNullOrEmpty(text) && text.Length == ValueProvider.hyq(3)) {
            entry = new NameEntry() {
                Name = text
            };
        }
        return entry;
    }
    internal static bool ParseInto(string text, EntryList list) {
        if (list == null) {
            return false;
        }
        // The list is cleared before validation, so a false result for a bad length still leaves
        // it empty.
        list.ClearEntries();
        if (string.IsNullOrEmpty(text)) {
            return true;
        }
        if (text.Length % ValueProvider.hyq(3) != 0) {
            return false;
        }
        int offset = default, index = default;
        NameEntry entry = default;
        int count = text.Length / ValueProvider.hyq(3);
        for (index = 0; index < count; index++) {
            entry = new NameEntry() {
                Name = text.Substring(offset, ValueProvider.hyq(3))
            };
            list.Entries.Add(entry);
            offset += ValueProvider.hyq(3);
        }
        return true;
    }
    internal static void CopyEntries(EntryList source, EntryList target) {
        if (source == null || target == null) {
            return;
        }
        target.ClearEntries();
        foreach (NameEntry entry in source.Entries) {
            target.Entries.Add(entry.Clone());
        }
    }
}
