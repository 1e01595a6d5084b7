/*
 * Process exit codes the launcher returns for a failure, a cancelled edit and a saved edit.
 */
namespace CodexImageEditor.WinArchivDMS
{
    internal enum AppExitCode
    {
        Error = -1,               
        OkCancelled = 0,
        OkSaved = 1,
    }
}
