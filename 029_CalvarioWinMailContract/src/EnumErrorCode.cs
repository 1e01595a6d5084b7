/*
 * Result codes for a mail import: zero means success and negative values name failures.
 */
namespace Calvario.WinMail.Contract
{
    public enum EnumErrorCode
    {
        Success = 0,
        CriticalError = -1,
        ImportFolderNotFound = -2,
        ProjectFolderNotFound = -3,
        OutlookNotInstalled = -4,

    }

}
