/*
 * Runs one edit session for a DMS document. It reads the checkout information, checks the document
 * out, launches the image editor on the checked-out file, then checks the document back in if the
 * editor saved or reverts it otherwise. When checkout is cancelled and the document is not checked
 * out locally, a read-only copy is opened in Explorer instead. Every service call reports failures
 * through a result object whose message is shown to the user.
 */
using System;
using System.Diagnostics;
using CodexPdfEditor.DokuMan;
using Dokumentenmanagement.API;

namespace CodexImageEditor.WinArchivDMS.Logic
{
    internal class EditorManager
    {
        private readonly DokuManService _dokuManSrv;
        private readonly CodexImageEditorStarter _editorStarter;

        public EditorManager(DokuManService dokuManSrv, CodexImageEditorStarter editorStarter)
        {
            _dokuManSrv = dokuManSrv;
            _editorStarter = editorStarter;
        }

        /// <summary>
        /// Returns true only when the editor exits with OkSaved, whatever the check-in result. Any
        /// failed or cancelled step returns false.
        /// </summary>
        public bool EditDmsDok(string dokumentGUID)
        {
            // Set once the checkout succeeds. The finally block reverts the checkout while this is
            // still true, including when EditFile throws.
            bool editMode = false;
            try
            {
                DokuManServiceResult<DokumentCheckout> dokuManResult = _dokuManSrv.GetDokumentCheckout(dokumentGUID);

                if (dokuManResult.Result != DokuManServiceResult.ResultCode.OK)
                {
                    dokuManResult.ShowMsg();
                    return false;
                }

                var dokCheckout = dokuManResult.PayLoad;

                // True only when a checkout record exists and its checkout date is today. A null
                // record or a null date gives false. Passing true makes DokumentAuschecken call
                // the checkout again even when the document is already checked out locally.
                bool skipIfCheckedOutByCurrentUser = dokCheckout?.AusgechecktAm?.Date == DateTime.Today;

                DokuManServiceResult<string> dokuManCheckoutResult = _dokuManSrv.DokumentAuschecken(dokumentGUID, skipIfCheckedOutByCurrentUser);

                if (dokuManCheckoutResult.Result != DokuManServiceResult.ResultCode.OK)
                {
                    dokuManCheckoutResult.ShowMsg();

                    // Only Error stops here. A Cancel result falls through to the read-only
                    // fallback.
                    if (dokuManCheckoutResult.Result == DokuManServiceResult.ResultCode.Error)
                    {
                        return false;
                    }

                    // If the document is already checked out here, nothing is opened. Otherwise
                    // the stored file is fetched and shown in Explorer for viewing only.
                    if (!_dokuManSrv.IstDokumentLokalAusgecheckt(dokCheckout))
                    {
                        DokuManServiceResult<string> dokuManReadOnlyResult = _dokuManSrv.GetDokumentDatei(dokumentGUID);

                        if (dokuManReadOnlyResult.Result != DokuManServiceResult.ResultCode.OK)
                        {
                            dokuManReadOnlyResult.ShowMsg();
                            return false;
                        }

                        var dokFileExpl = dokuManReadOnlyResult.PayLoad;
                        Process.Start("explorer", "\"" + dokFileExpl + "\"");
                    }

                    return false;
                }

                editMode = true;

                var dokFile = dokuManCheckoutResult.PayLoad;

                bool editResult = EditFile(dokFile);

                if (editResult)
                {
                    // Cleared before check-in so that the finally block does not also revert the
                    // document, even if check-in fails.
                    editMode = false;
                    DokuManServiceResult dokuManCheckinResult = _dokuManSrv.DokumentEinchecken(dokumentGUID);

                    if (dokuManCheckinResult.Result != DokuManServiceResult.ResultCode.OK)
                    {
                        dokuManCheckinResult.ShowMsg();
                    }
                }

                return editResult;
            }
            finally
            {
                if (editMode)
                {
                    DokuManServiceResult dokuManResultDokRev = _dokuManSrv.DokumentZuruecksetzen(dokumentGUID);
                    if (dokuManResultDokRev.Result != DokuManServiceResult.ResultCode.OK)
                    {
                        dokuManResultDokRev.ShowMsg();
                    }
                }
            }
        }

        /// <summary>
        /// Blocks the calling thread until the editor process exits. Task.Run lets the async start
        /// run off the calling thread while this method waits synchronously.
        /// </summary>
        private bool EditFile(string inputFilePath)
        {
            int codexImageEditorResult = 
                System.Threading.Tasks.Task.Run(() => _editorStarter.RunCodexImageEditorAsync(inputFilePath, false)).GetAwaiter().GetResult();

            // Exit code 1 counts as saved. 0, -1 or any other value means nothing to check in.
            return codexImageEditorResult == (int)AppExitCode.OkSaved;
        }
    }
}
