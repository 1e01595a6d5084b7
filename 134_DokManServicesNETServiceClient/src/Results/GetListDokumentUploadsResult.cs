/*
 * Reply of the document list call. The client throws when ResultOK is false and requests again
 * while WeitereDaten is true.
 */
using DokManServicesNET.ServiceClient.DTOs;
using System.Collections.Generic;

namespace DokManServicesNET.ServiceClient.Results
{
    internal class GetListDokumentUploadsResult
    {
        public bool ResultOK { get; set; }
        public string ResultMessage { get; set; }
        public bool WeitereDaten { get; set; }
        public IEnumerable<DokumentUpload> Dokumente { get; set; }
        public bool KennungOK { get; set; }
    }
}
