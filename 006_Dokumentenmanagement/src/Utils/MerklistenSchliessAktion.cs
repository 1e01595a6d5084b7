/*
 * Choices when a Merkliste closes; Nachfragen is an alias of NachfragenObLeeren (0).
 */
namespace Dokumentenmanagement.Utils {
    public enum MerklistenSchliessAktion {
        NachfragenObLeeren = 0,
        Leeren = 1,
        NichtLeeren = 2,
        Nachfragen = NachfragenObLeeren
    }
}
