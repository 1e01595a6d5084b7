/*
 * Wraps the document-management API behind methods that return DokuManServiceResult objects. Each
 * method calls the API and first checks LastError, which turns any text there into an Error
 * result. It then treats a false return or a non-empty reason string as Cancel, and otherwise
 * returns OK with any payload. The constructor fixes the application, user and computer identity
 * used for every call and for the local-checkout test. Init has to succeed before the other calls
 * are used, as Program does.
 */
using System.IO;
using Dokumentenmanagement.API;

namespace CodexPdfEditor.DokuMan
{
    public class DokuManService
    {
        /// <summary>
        /// Failures are reported through LastError, which is read straight after each call rather
        /// than through exceptions.
        /// </summary>
        private IDokumentenmanagement DokuMan { get; }

        public string AppName { get; }

        public string ComputerName { get; }

        public int UserId { get; }

        public string UserName { get; }

        public DokuManService(
            IDokumentenmanagement dokuMan, 
            string appName, 
            string userName, 
            int userId,
            string computerName)
        {
            DokuMan = dokuMan;
            AppName = appName;
            UserName = userName;
            UserId = userId;
            ComputerName = computerName;
        }

        /// <summary>
        /// Returns the path of the checked-out file in PayLoad when the result is OK. Reading the
        /// checkout state comes first, so an error there stops before anything is checked out.
        /// </summary>
        public DokuManServiceResult<string> DokumentAuschecken(string dokumentGUID, bool cancelIfCheckedOutByCurrentUser)
        {
            DokumentCheckout dokuManCheckOut = DokuMan.GetDokumentCheckout(dokumentGUID);
            if (!string.IsNullOrEmpty(DokuMan.LastError))
            {
                return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Error, AppName)
                {
                    Message = "Fehler Ermitteln des Bearbeitungs-Status des Dokuments",
                    Details = DokuMan.LastError
                };
            }

            // True when this user on this computer already holds the checkout. In that case the
            // checkout call is skipped unless the caller forces it.
            bool skipCheckOut = IstDokumentLokalAusgecheckt(dokuManCheckOut);

            // Example: with the flag false and a local checkout, no new checkout is made. With the
            // flag true, the checkout is made again in every case.
            if (cancelIfCheckedOutByCurrentUser || !skipCheckOut)
            {
                string msgError = "";
                bool checkOutOK = DokuMan.DokumentAuschecken(dokumentGUID, AppName, ref msgError);
                if (!string.IsNullOrEmpty(DokuMan.LastError))
                {
                    return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Error, AppName)
                    {
                        Message = "Fehler beim Auschecken des Dokuments",
                        Details = DokuMan.LastError
                    };
                }
                // A refusal with no API error is a Cancel, not an Error. The caller uses this to
                // tell a blocked document apart from a failure.
                if (!checkOutOK || !string.IsNullOrEmpty(msgError))
                {
                    DokuManServiceResult<string> result =
                        new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Cancel, AppName);
                    // With an empty reason this gives "Das Dokument konnte nicht zur Bearbeitung
                    // geöffnet werden" plus two newlines. With reason X it gives "...konnte aus
                    // folgendem Grund nicht ... werden:", two newlines and X.
                    result.Message = 
                        "Das Dokument konnte" +
                        (string.IsNullOrEmpty(msgError) ? "" : " aus folgendem Grund") +
                        " nicht zur Bearbeitung geöffnet werden" +
                        (string.IsNullOrEmpty(msgError) ? "" : ":") +
                        "\n\n" +
                        msgError;
                    return result;
                }
            }

            // The file path is fetched for both a new and an existing local checkout.
            string dokFilePath = DokuMan.GetAusgecheckteDokumentDatei(dokumentGUID);

            // A path that does not exist on disk counts as an error even when LastError is empty.
            // In that case Details is empty.
            if (!File.Exists(dokFilePath) || !string.IsNullOrEmpty(DokuMan.LastError))
            {
                string msgError = DokuMan.LastError;

                // The checkout is reverted only when this call started from a document not already
                // checked out locally, so an earlier local checkout is left in place. The revert
                // result is discarded.
                if (!skipCheckOut)
                {
                    DokumentZuruecksetzen(dokumentGUID);
                }

                return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Error, AppName)
                {
                    Message = 
                        "Fehler beim Bereitstellen des Dokuments zur Bearbeitung",
                        Details = msgError
                };
            }
                
            return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.OK, AppName)
            {
                PayLoad = dokFilePath
            };
        }

        /// <summary>
        /// Checks the document back in. The same three-way outcome is used: API error, refusal, or
        /// OK with no payload.
        /// </summary>
        public DokuManServiceResult DokumentEinchecken(string dokumentGUID)
        {
            string msgError = "";
            bool OK = DokuMan.DokumentEinchecken(dokumentGUID, ref msgError);
            // LastError is checked before the boolean result, so an API error is reported as Error
            // even if the call returned true.
            if (!string.IsNullOrEmpty(DokuMan.LastError))
            {
                return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Error, AppName)
                {
                    Message = "Fehler beim Einchecken des Dokuments",
                    Details = DokuMan.LastError
                };
            }
            if (!OK || !string.IsNullOrEmpty(msgError))
            {
                DokuManServiceResult<string> result =
                    new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Cancel, AppName);
                result.Message =
                    "Das Dokument konnte" +
                    (string.IsNullOrEmpty(msgError) ? "" : " aus folgendem Grund") +
                    " nicht gespeichert werden" +
                    (string.IsNullOrEmpty(msgError) ? "" : ":") +
                    "\n\n" +
                    msgError;
                return result;
            }

            return new DokuManServiceResult(DokuManServiceResult.ResultCode.OK, AppName);
        }

        /// <summary>
        /// Reverts a checkout so that others can edit the document again. EditorManager calls this
        /// when no saved edit is being checked in.
        /// </summary>
        public DokuManServiceResult DokumentZuruecksetzen(string dokumentGUID)
        {
            string msgError = "";

            bool OK = DokuMan.DokumentZuruecksetzen(dokumentGUID, ref msgError);
            if (!string.IsNullOrEmpty(DokuMan.LastError))
            {
                return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Error, AppName)
                {
                    Message = "Fehler bei der Wiederfreigabe des Dokuments für andere Benutzer",
                    Details = DokuMan.LastError
                };
            }
            if (!OK || !string.IsNullOrEmpty(msgError))
            {
                DokuManServiceResult<string> result =
                    new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Cancel, AppName);
                result.Message =
                    "Das Dokument konnte" +
                    (string.IsNullOrEmpty(msgError) ? "" : " aus folgendem Grund") +
                    " nicht für andere Benutzer wieder freigegeben werden" +
                    (string.IsNullOrEmpty(msgError) ? "" : ":") +
                    "\n\n" +
                    msgError;
                return result;
            }

            return new DokuManServiceResult(DokuManServiceResult.ResultCode.OK, AppName);
        }

        /// <summary>
        /// Passes the checkout record through as PayLoad. It can be null, which
        /// IstDokumentLokalAusgecheckt and IstDokumentExternAusgecheckt treat as not checked out.
        /// </summary>
        public DokuManServiceResult<DokumentCheckout> GetDokumentCheckout(string dokumentGUID)
        {
            DokumentCheckout dokuManCheckOut = DokuMan.GetDokumentCheckout(dokumentGUID);
            if (!string.IsNullOrEmpty(DokuMan.LastError))
            {
                return new DokuManServiceResult<DokumentCheckout>(DokuManServiceResult.ResultCode.Error, AppName)
                {
                    Message = "Fehler beim Lesen der Checkout-Informationen aus WinArchivDMS",
                    Details = DokuMan.LastError
                };
            }

            return new DokuManServiceResult<DokumentCheckout>(DokuManServiceResult.ResultCode.OK, AppName)
            {
                PayLoad = dokuManCheckOut
            };
        }

        /// <summary>
        /// Returns the path of the stored document file without checking it out. EditorManager uses
        /// it for the read-only view.
        /// </summary>
        public DokuManServiceResult<string> GetDokumentDatei(string dokumentGUID)
        {
            string filePath = DokuMan.GetDokumentDatei(dokumentGUID);
            if (!string.IsNullOrEmpty(DokuMan.LastError))
            {
                return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Error, AppName)
                {
                    Message = "Fehler beim Auslesen der Dokumentdatei aus WinArchivDMS",
                    Details = DokuMan.LastError
                };
            }

            return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.OK, AppName)
            {
                PayLoad = filePath
            };
        }

        /// <summary>
        /// The SQL login comes from the arguments, and the user and application identity from the
        /// constructor.
        /// </summary>
        public DokuManServiceResult Init(string sqlServerName, string sqlUserName, string sqlPassword)
        {
            DokuMan.Init(sqlServerName, sqlUserName, sqlPassword, UserName, UserId, AppName);
            if (!string.IsNullOrEmpty(DokuMan.LastError))
            {
                return new DokuManServiceResult(DokuManServiceResult.ResultCode.Error, AppName)
                {
                    Message = "Fehler beim Initialisieren der Schnittstelle zu WinArchivDMS",
                    Details = DokuMan.LastError
                };
            }

            return new DokuManServiceResult(DokuManServiceResult.ResultCode.OK, AppName);
        }

        /// <summary>
        /// True for any checkout record not held by this user on this computer. No record gives
        /// false.
        /// </summary>
        public bool IstDokumentExternAusgecheckt(DokumentCheckout dokCheckout)
        {
            if (dokCheckout == null)
            {
                return false;
            }

            // Both values must match, using the case-sensitive ordinal string comparison. The same
            // user on another computer counts as external.
            if (string.Equals(dokCheckout.Computer, ComputerName) && string.Equals(dokCheckout.AusgechecktDurch, UserName))
            {
                return false;
            }
            
            return true;
        }

        /// <summary>
        /// The exact complement of IstDokumentExternAusgecheckt for a non-null record. It is true
        /// only when user and computer both match exactly.
        /// </summary>
        public bool IstDokumentLokalAusgecheckt(DokumentCheckout dokCheckout)
        {
            if (dokCheckout == null)
            {
                return false;
            }

            if (!string.Equals(dokCheckout.AusgechecktDurch, UserName))
            {
                return false;
            }

            if (!string.Equals(dokCheckout.Computer, ComputerName))
            {
                return false;
            }

            return true;
        }
    }
}
