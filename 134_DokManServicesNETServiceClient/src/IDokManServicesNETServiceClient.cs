/*
 * Refit route definitions for the four service calls. The GET puts the credentials and customer
 * number in the URL path. Each POST sends its parameter object as the request body and returns the
 * raw reply body as a string, which the wrapper reads as error text.
 */
using DokManServicesNET.ServiceClient.Parameters;
using DokManServicesNET.ServiceClient.Results;
using Refit;
using System.Net.Http;
using System.Threading.Tasks;

namespace DokManServicesNET.ServiceClient
{
    [Headers("Accent: application/json")]
    internal interface IDokManServicesNETServiceClient
    {
        [Get("/api/DokumentFromManagement/{kennung}/{pwd}/{codexKundenNr}/{secret}")]
        Task<GetListDokumentUploadsResult> GetListDokumentUploads(string kennung, string pwd, string codexKundenNr, string secret);

        [Post("/api/Upload")]
        Task<string> InsertDokumentUpload(InsertDokumentUploadParams parameters);

        [Post("/api/Angebot/PostBoegen")]
        Task<string> InsertAngErfBoegen(InsertAngErfBoegenParams parameters);

        [Post("/api/Angebot/PostPositionenJeBogen")]
        Task<string> InsertAngErfBogenPositionen(InsertAngErfBogenPositionenParams parameters);
    }
}
