/*
 * Holds a mail import's outcome; the strings and the ID array start empty rather than null.
 */
namespace Calvario.WinMail.Contract
{
    public class MailImportResult
    {
        /// <summary>
        /// Starts as CriticalError, so a result whose code is never set reads as a failure.
        /// </summary>
        public EnumErrorCode ErrorCode { get; set; } = EnumErrorCode.CriticalError;
        public string Message { get; set; } = "";
        public string Details { get; set; } = "";
        public string[] ImportedMailEntryIds { get; set; } = new string[0];
    }
}
