/*
 * Request body that wraps one document together with the three credential values for the upload
 * call.
 */
using DokManServicesNET.ServiceClient.DTOs;

namespace DokManServicesNET.ServiceClient.Parameters
{
    internal class InsertDokumentUploadParams
    {
        public DokumentUpload Dokument { get; set; }
        public string Kennung { get; set; }
        public string PWD { get; set; }
        public string Sekret { get; set; }
    }
}
