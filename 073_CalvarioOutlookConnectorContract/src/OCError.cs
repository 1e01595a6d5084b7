/*
 * Error value carrying a kind from OCErrorType and the causing exception.
 */
using System;

namespace Calvario.OutlookConnector.Contract.Models
{
    public class OCError : Exception
    {
        public required OCErrorType ErrorType { get; set; }
        public required Exception Exception { get; set; }
        /// <summary>
        /// Hides the base Message; reads through an Exception-typed reference get the base text
        /// instead.
        /// </summary>
        public new string? Message { get; set; }
    }


    public enum OCErrorType
    {
        Standart = 0,
        NoOutlookProjectFolder = 1,
        MailAlreadyExists = 2,
        NoValidMailEntryId = 3,
        NoValidFolderId = 4,
        MovingMailFailed = 5,
        CopyMailFailed = 6
    }
}
