namespace Dokumentenmanagement.Utils {
    /// <summary>
    /// Where document content is stored: in the database or in the file system.
    /// </summary>
    public enum Dokumentspeicherung {
        DB = 0,
        Filesystem = 1,
        // Namen, unter denen die Aufrufer (API-Implementierung, WinArchiv) dieselben Werte verwenden
        Dateisystem = Filesystem,
        InDB = DB,
        ImOrdner = Filesystem
    }
}
