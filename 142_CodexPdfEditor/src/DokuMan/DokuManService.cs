/*
 * Wraps an IDokumentenmanagement instance so that each document operation returns a
 * DokuManServiceResult instead of the interface's LastError property and ref error strings. After
 * each interface call, a non-empty LastError becomes an Error result with it as Details. In the
 * check-out, check-in and reset methods, a false return or a non-empty errMsg then becomes a
 * Cancel result with a user-facing message, and anything else is OK. The app name, user name, user
 * id and computer name given to the constructor are reused in every call and decide whether a
 * checkout counts as local.
 */
using Dokumentenmanagement.API;
using System;
using System.IO;

namespace CodexPdfEditor.DokuMan
{
    public class DokuManService
	{
        public string AppName { get; }
        public string ComputerName { get; }
        public int UserId { get; }
        public string UserName { get; }

        private IDokumentenmanagement DokuMan { get; }

		public DokuManService( IDokumentenmanagement dokuMan, string appName, string userName, int userId, string computerName )
        {
			this.DokuMan = dokuMan;

            this.AppName = appName;
            this.UserName = userName;
            this.UserId = userId;
			this.ComputerName = computerName;
        }

		/// <summary>
		/// Returns the path of the checked-out local file as payload. A checkout already held by
		/// this user on this computer is reused without checking out again, unless
		/// cancelIfCheckedOutByCurrentUser is true.
		/// </summary>
		public DokuManServiceResult<string> DokumentAuschecken(string dokumentGUID, bool cancelIfCheckedOutByCurrentUser)
		{
			var currentCheckout = this.DokuMan.GetDokumentCheckout(dokumentGUID);

			// A LastError left by this lookup ends the method before any checkout is attempted.
			if (!string.IsNullOrEmpty(this.DokuMan.LastError))
			{
				return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Error, this.AppName)
				{
					Message = "Fehler Ermitteln des Bearbeitungs-Status des Dokuments",
					Details = this.DokuMan.LastError
				};
			}

			// A null checkout counts as not local, so a document nobody holds always goes through
			// the checkout step below.
			bool currentCheckoutIsLocal = this.IstDokumentLokalAusgecheckt(currentCheckout);

			// E.g. held locally with the flag false: skip straight to fetching the file; flag
			// true: check out again; held elsewhere: always check out.
			if (cancelIfCheckedOutByCurrentUser || !currentCheckoutIsLocal)
			{
				string errMsg = "";

				bool result = this.DokuMan.DokumentAuschecken(dokumentGUID, this.AppName, ref errMsg);

				if (!string.IsNullOrEmpty(this.DokuMan.LastError))
				{
					return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Error, this.AppName)
					{
						Message = "Fehler beim Auschecken des Dokuments",
						Details = this.DokuMan.LastError
					};
				}

				if (!result || !string.IsNullOrEmpty(errMsg))
				{
					// With an empty errMsg, the reason wording and colon are left out and the
					// message ends in two line breaks.
					return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Cancel, this.AppName)
					{
						Message =	"Das Dokument konnte" +
									(string.IsNullOrEmpty(errMsg) ? "" : " aus folgendem Grund") +
									" nicht zur Bearbeitung geöffnet werden" +
									(string.IsNullOrEmpty(errMsg) ? "" : ":" ) +
									"\n\n" + errMsg
					};
				}
			}
			
			// Ausgecheckte Dokumentdatei aus der DokuMan-Schnittstelle erhalten (= Pfad mit lokaler Dokumentdatei)
			
			string payload = this.DokuMan.GetAusgecheckteDokumentDatei(dokumentGUID);

			// A path that does not exist counts as failure even when LastError is empty, so
			// Details can be empty here.
			if (!File.Exists(payload) || !string.IsNullOrEmpty(this.DokuMan.LastError))
			{
				string errMsg = this.DokuMan.LastError;

				if(!currentCheckoutIsLocal)		// Ausgecheckten Dokumentenstatus zurücksetzen wenn Dokument noch nicht lokal ausgechcheckt wurde
				{
					// The reset result is ignored, so a failed reset does not change the Error
					// returned below.
					this.DokumentZuruecksetzen(dokumentGUID);
                }

				return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Error, this.AppName)
				{
					Message = "Fehler beim Bereitstellen des Dokuments zur Bearbeitung",
					Details = errMsg
				};
			}
			
			return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.OK, this.AppName) { PayLoad = payload };
		}

		/// <summary>
		/// Checks the document back in, mapping LastError to Error, a false return or errMsg to
		/// Cancel, and anything else to OK.
		/// </summary>
		public DokuManServiceResult DokumentEinchecken(string dokumentGUID)
		{
			string errMsg = "";

			bool result = this.DokuMan.DokumentEinchecken(dokumentGUID, ref errMsg);

			if (!string.IsNullOrEmpty(this.DokuMan.LastError))
			{
				return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Error, this.AppName)
				{
					Message = "Fehler beim Einchecken des Dokuments",
					Details = this.DokuMan.LastError
				};
			}

			if (!result || !string.IsNullOrEmpty(errMsg))
			{
				return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Cancel, this.AppName)
				{
					Message =	"Das Dokument konnte" +
								(string.IsNullOrEmpty(errMsg) ? "" : " aus folgendem Grund") +
								" nicht gespeichert werden" +
								(string.IsNullOrEmpty(errMsg) ? "" : ":") +
								"\n\n" + errMsg
				};
			}

			return new DokuManServiceResult(DokuManServiceResult.ResultCode.OK, this.AppName);
		}

		/// <summary>
		/// Releases the checkout for other users with the same mapping; DokumentAuschecken also
		/// calls it after a failed file fetch.
		/// </summary>
		public DokuManServiceResult DokumentZuruecksetzen(string dokumentGUID)
		{
			string errMsg = "";

			bool result = this.DokuMan.DokumentZuruecksetzen(dokumentGUID, ref errMsg);

			if (!string.IsNullOrEmpty(this.DokuMan.LastError))
			{
				return new DokuManServiceResult(DokuManServiceResult.ResultCode.Error, this.AppName)
				{
					Message = "Fehler bei der Wiederfreigabe des Dokuments für andere Benutzer",
					Details = this.DokuMan.LastError
				};
			}

			if (!result || !string.IsNullOrEmpty(errMsg))
			{
				return new DokuManServiceResult(DokuManServiceResult.ResultCode.Cancel, this.AppName)
				{
					Message =	"Das Dokument konnte" +
								(string.IsNullOrEmpty(errMsg) ? "" : " aus folgendem Grund") +
								" nicht für andere Benutzer wieder freigegeben werden" +
								(string.IsNullOrEmpty(errMsg) ? "" : ":") +
								"\n\n" + errMsg
				};
			}

			return new DokuManServiceResult(DokuManServiceResult.ResultCode.OK, this.AppName);
		}

		/// <summary>
		/// The payload is whatever the interface returns; the two Ist methods below treat null as
		/// no checkout.
		/// </summary>
		public DokuManServiceResult<Dokumentenmanagement.API.DokumentCheckout> GetDokumentCheckout(string dokumentGUID)
		{
			var checkout = this.DokuMan.GetDokumentCheckout(dokumentGUID);

            if (!string.IsNullOrEmpty(this.DokuMan.LastError))
            {
                return new DokuManServiceResult<DokumentCheckout>(DokuManServiceResult.ResultCode.Error, this.AppName)
                {
                    Message = "Fehler beim Lesen der Checkout-Informationen aus WinArchivDMS",
                    Details = this.DokuMan.LastError
                };
            }

            return new DokuManServiceResult<DokumentCheckout>(DokuManServiceResult.ResultCode.OK, this.AppName)
            {
                PayLoad = checkout
            };
        }
        /// <summary>
        /// Unlike DokumentAuschecken, this neither checks the document out nor tests that the
        /// returned file exists.
        /// </summary>
        public DokuManServiceResult<string> GetDokumentDatei(string dokumentGUID)
		{
			var checkin = this.DokuMan.GetDokumentDatei(dokumentGUID);

            if (!string.IsNullOrEmpty(this.DokuMan.LastError))
            {
                return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.Error, this.AppName)
                {
                    Message = "Fehler beim Auslesen der Dokumentdatei aus WinArchivDMS",
                    Details = this.DokuMan.LastError
                };
            }

            return new DokuManServiceResult<string>(DokuManServiceResult.ResultCode.OK, this.AppName)
            {
				PayLoad = checkin
            };
        }

        public DokuManServiceResult Init(string sqlServerName, string sqlUserName, string sqlPassword)
		{
			this.DokuMan.Init(sqlServerName, sqlUserName, sqlPassword, this.UserName, this.UserId, this.AppName);

			if (!string.IsNullOrEmpty(this.DokuMan.LastError))
			{
                return new DokuManServiceResult(DokuManServiceResult.ResultCode.Error, this.AppName)
                {
                    Message = "Fehler beim Initialisieren der Schnittstelle zu WinArchivDMS",
                    Details = this.DokuMan.LastError
                };
            }

			return new DokuManServiceResult(DokuManServiceResult.ResultCode.OK, this.AppName);
        }

		/// <summary>
		/// True when a checkout exists and its user or computer differs from the stored ones; a
		/// null checkout gives false here and in IstDokumentLokalAusgecheckt.
		/// </summary>
		public bool IstDokumentExternAusgecheckt(DokumentCheckout dokCheckout)
		{
			if (dokCheckout == null)
			{
				return false;
			}

            // string.Equals compares ordinally and case-sensitively, so "PC1" and "pc1" count as
            // different computers.
            if (string.Equals(dokCheckout.Computer, this.ComputerName) && string.Equals(dokCheckout.AusgechecktDurch, this.UserName))
            {
                return false;
            }

            return true;
        }

		public bool IstDokumentLokalAusgecheckt(DokumentCheckout dokCheckout)
		{
			if (dokCheckout == null)
			{
				return false;
			}

			if (!string.Equals(dokCheckout.AusgechecktDurch, this.UserName))
			{
				return false;
            }

			if (!string.Equals(dokCheckout.Computer, this.ComputerName))
			{
				return false;
            }

            return true;
        }
    }
}
