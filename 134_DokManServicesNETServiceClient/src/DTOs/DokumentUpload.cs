/*
 * Document record exchanged with the server: GetListDokumentUploads returns lists of it, and
 * InsertDokumentUpload sends one wrapped in InsertDokumentUploadParams. The client neither reads
 * nor sets any field itself, so each property travels exactly as given.
 */
using System;

namespace DokManServicesNET.ServiceClient.DTOs
{
    public class DokumentUpload
    {
        public long ID { get; set; }
        public string Filename { get; set; }
        public string Auftrag { get; set; }
        public string Hauptkategorie { get; set; }
        public string Unterkategorie { get; set; }
        public string FilenameMitPfad { get; set; }
        public string Bezeichnung { get; set; }
        /// <summary>
        /// Nullable, so a document may carry no change timestamp; ErstelltAm works the same way.
        /// </summary>
        public DateTime? GeaendertAm { get; set; }
        /// <summary>
        /// File bytes, sent in the same request body as the other fields.
        /// </summary>
        public byte[] Content { get; set; }
        public bool FuerGeraet { get; set; }
        public bool IstVorlage { get; set; }
        public string GeraeteID { get; set; }
        public bool AufGeraetUebertragen { get; set; }
        public string KundeNr { get; set; }
        public bool InKundensystemUebernommen { get; set; }
        public string HauptkategorieGUID { get; set; }
        public string UnterkategorieGUID { get; set; }
        public bool AuftragIstReparatur { get; set; }
        public int FirmenNr { get; set; }
        public string OrdnerPfad { get; set; }
        public string Schlagworte { get; set; }
        public string AdressNr { get; set; }
        public string Adressgruppe { get; set; }
        public DateTime? ErstelltAm { get; set; }
        public string ErstelltDurch { get; set; }
        public string GeaendertDurch { get; set; }
        public string Dokumenttyp { get; set; }
    }
}
