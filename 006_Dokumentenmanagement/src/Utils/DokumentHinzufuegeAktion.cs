/*
 * Choices for adding a document; Fragen is an alias of NachfragenObLoeschen (0).
 */
namespace Dokumentenmanagement.Utils {
    public enum DokumentHinzufuegeAktion {
        NachfragenObLoeschen = 0,
        Loeschen = 1,
        NichtLoeschen = 2,
        Fragen = NachfragenObLoeschen
    }
}
