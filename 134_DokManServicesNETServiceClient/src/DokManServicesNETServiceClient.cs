/*
 * Wraps a Refit-generated HTTP client for the document and form service and returns every outcome
 * as a DokManServicesNETResult. Each public method builds its request from its arguments plus the
 * fixed credential constants, awaits the matching interface call, and treats a failed status or a
 * non-empty reply text as an error. Exceptions inside the methods are caught and put into the
 * result, so callers must check Error; only the constructor throws. Each instance holds one
 * HttpClient bound to its base address.
 */
using DokManServicesNET.ServiceClient.DTOs;
using DokManServicesNET.ServiceClient.Parameters;
using DokManServicesNET.ServiceClient.Results;
using Refit;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;

namespace DokManServicesNET.ServiceClient
{
    public class DokManServicesNETServiceClient
    {
        /// <summary>
        /// These three values go with every request: as path segments in the GET, and as Kennung,
        /// PWD and Sekret in each POST body.
        /// </summary>
        private const string Secret = "YOUR_SERVICE_SECRET";
        private const string Kennung = "Dummy";
        private const string PWD = "Dummy";

        private readonly IDokManServicesNETServiceClient _client;
        
        /// <summary>
        /// Throws for a null, empty or whitespace address, and the Uri constructor throws for a
        /// string that is not an absolute URI. Unlike the other methods, these exceptions reach the
        /// caller.
        /// </summary>
        public DokManServicesNETServiceClient(string baseAddress)
        {
            if (string.IsNullOrWhiteSpace(baseAddress))
            {
                throw new ArgumentException($"\"{nameof(baseAddress)}\" darf nicht NULL oder ein Leerraumzeichen sein.", nameof(baseAddress));
            }

            var httpManager = new HttpClient()
            {
                BaseAddress = new Uri(baseAddress)
            };

            // Refit generates the interface implementation and resolves each route against
            // BaseAddress.
            _client = RestService.For<IDokManServicesNETServiceClient>(httpManager);
        }


        /// <summary>
        /// Collects all documents for a customer, possibly over several requests, and returns any
        /// error together with the documents gathered so far.
        /// </summary>
        public async Task<DokManServicesNETResult<List<DokumentUpload>>> GetListDokumentUploads(string codexKundenNr)
        {
            var doks = new List<DokumentUpload>();
            Exception usedException = null;
            try
            {
                var result = await _client.GetListDokumentUploads(Kennung, PWD, codexKundenNr, Secret);
                // A reply with ResultOK false becomes an exception carrying the server's message,
                // which the catch below returns.
                if (!result.ResultOK)
                {
                    throw new Exception($"Fehler beim Abrufen der Dokumente vom Server:\n{result.ResultMessage}");
                }
                if (result.Dokumente != null)
                {
                    doks = result.Dokumente.ToList();
                }

                // While WeitereDaten is set, the method calls itself with the same arguments and
                // appends that call's documents. The nested call catches its own exceptions and
                // always returns a list, so a failure in a later round still yields the earlier
                // rounds' documents together with its Error.
                if (result.WeitereDaten)
                {
                    var res2 = await GetListDokumentUploads(codexKundenNr);
                    usedException = res2.Error;
                    doks.AddRange(res2.Data);
                }

                return new DokManServicesNETResult<List<DokumentUpload>>(doks, usedException);
            }
            catch (Exception e)
            {
                // When the first request or its status check fails, doks is still empty here.
                return new DokManServicesNETResult<List<DokumentUpload>>(doks, e);
            }
        }

        /// <summary>
        /// Uploads one document and reports success only when the trimmed reply text is empty.
        /// </summary>
        public async Task<DokManServicesNETResult<bool>> InsertDokumentUpload(DokumentUpload dokument)
        {
            try
            {
                var para = new InsertDokumentUploadParams()
                {
                    Dokument = dokument,
                    Kennung = Kennung,
                    PWD = PWD,
                    Sekret = Secret
                };

                var result = await _client.InsertDokumentUpload(para);
                // Strips surrounding double quotes and then whitespace, so a reply of "" or a null
                // reply counts as success, while any other text becomes the exception message.
                result = result?.Trim(new[] { '"' })?.Trim();
                if(!string.IsNullOrEmpty(result))
                {
                    throw new Exception(result);
                }

                return new DokManServicesNETResult<bool>(true, null);
            }
            catch (Exception e)
            {
                return new DokManServicesNETResult<bool>(false, e);
            }
        }

        /// <summary>
        /// Checks that the customer number is non-empty, the company number is non-zero, and every
        /// form carries exactly that KundeNr and FirmenNr; all forms then go in one request.
        /// </summary>
        public async Task<DokManServicesNETResult<bool>> InsertAngErfBoegen(IEnumerable<Angebotserfassungsbogen> angErfBoegen, string codexKundenNr, int firmenNr)
        {
            try
            {
                if(string.IsNullOrEmpty(codexKundenNr))
                {
                    throw new ArgumentException("CodexKundenNr leer.", nameof(codexKundenNr));
                }
                if(firmenNr == 0)
                {
                    throw new ArgumentException("FirmenNr == 0", nameof(firmenNr));
                }
                // string.Equals compares ordinally and case-sensitively, so a form with a null
                // KundeNr or different casing fails. A null angErfBoegen makes Any throw, and the
                // catch returns that as a failure.
                if (angErfBoegen.Any(c => !string.Equals(c.KundeNr, codexKundenNr)))
                {
                    throw new ArgumentException("Die CodexKundenNr stimmt nicht mit den Angebotserfassungsbögen überein.", nameof(codexKundenNr));
                }
                if (angErfBoegen.Any(c => c.FirmenNr != firmenNr))
                {
                    throw new ArgumentException("Die FirmenNr stimmt nicht mit den Angebotserfassungsbögen überein.", nameof(firmenNr));
                }
                var para = new InsertAngErfBoegenParams()
                {
                    Boegen = angErfBoegen,
                    KundeNr = codexKundenNr,
                    FirmenNr = firmenNr,

                    Kennung = Kennung,
                    PWD = PWD,
                    Sekret = Secret
                };
                var result = await _client.InsertAngErfBoegen(para);
                // Same reply handling as InsertDokumentUpload: empty text means success.
                result = result?.Trim(new[] { '"' })?.Trim();
                if (!string.IsNullOrEmpty(result))
                {
                    throw new Exception(result);
                }

                return new DokManServicesNETResult<bool>(true, null);
            }
            catch (Exception e)
            {
                return new DokManServicesNETResult<bool>(false, e);
            }
        }

        /// <summary>
        /// Applies the same checks as InsertAngErfBoegen, then sends the positions per form number.
        /// </summary>
        public async Task<DokManServicesNETResult<bool>> InsertAngErfBogenPositionen(IEnumerable<AngebotserfassungsbogenPositionen> angErfBogenPositionen, string codexKundenNr, int firmenNr)
        {
            try
            {
                if (string.IsNullOrEmpty(codexKundenNr))
                {
                    throw new ArgumentException("CodexKundenNr leer.", nameof(codexKundenNr));
                }
                if (firmenNr == 0)
                {
                    throw new ArgumentException("FirmenNr == 0", nameof(firmenNr));
                }

                if (angErfBogenPositionen.Any(c => !string.Equals(c.KundeNr, codexKundenNr)))
                {
                    throw new ArgumentException("Die CodexKundenNr stimmt nicht mit den Angebotserfassungsbogen-Positionen überein.", nameof(codexKundenNr));
                }
                if(angErfBogenPositionen.Any(c => c.FirmenNr != firmenNr))
                {
                    throw new ArgumentException("Die FirmenNr stimmt nicht mit den Angebotserfassungsbogen-Positionen überein.", nameof(firmenNr));
                }

                // One request per distinct Nummer, in order of first appearance. For Nummer values
                // 1, 1, 2, two requests go out: NummerBogen 1 with two positions, then 2 with one.
                // An empty sequence sends nothing and returns true.
                foreach (var group in angErfBogenPositionen.GroupBy(c => c.Nummer))
                {
                    var para = new InsertAngErfBogenPositionenParams()
                    {
                        Positionen = group,
                        KundeNr = codexKundenNr,
                        FirmenNr = firmenNr,
                        NummerBogen = group.Key,
                        Kennung = Kennung,
                        PWD = PWD,
                        Sekret = Secret
                    };
                    
                    var result = await _client.InsertAngErfBogenPositionen(para);
                    result = result?.Trim(new[] { '"' })?.Trim();
                    // The first non-empty reply ends the loop; groups already sent stay sent.
                    if (!string.IsNullOrEmpty(result))
                    {
                        throw new Exception(result);
                    }
                }
                
                return new DokManServicesNETResult<bool>(true, null);
            }
            catch (Exception e)
            {
                return new DokManServicesNETResult<bool>(false, e);
            }
        }
    }
}
