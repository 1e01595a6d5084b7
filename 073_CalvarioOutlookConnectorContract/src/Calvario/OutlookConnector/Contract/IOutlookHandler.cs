/*
 * Declares the operations a connector offers: adding categories and checking them on a mail,
 * creating appointments, listing and finding folders, reading filtered mails, and moving or
 * copying mails between folders. Failures are part of each signature: a nullable Exception or
 * OCError, an error list next to results, or, for GetSharedFolder, a ref string message.
 */
using Calvario.OutlookConnector.Contract.Models;
using System;
using System.Collections.Generic;

namespace Calvario.OutlookConnector.Contract
{
    public interface IOutlookHandler
    {
        public Exception? AddCategory(string categoryName, CategoryColor color);
        public bool IsCategoryAssigned(Mail mailItem, string categoryName);
        public Exception? CreateAppointment(string subject, string body, bool allDayEvent, DateTime start, DateTime end, string location);
        public (List<Folder>?, OCError?) GetAllMailFolders();
        /// <summary>
        /// Both lists come back together, so a caller must check the error list even when mails are
        /// returned.
        /// </summary>
        public (List<Mail>, List<OCError>) GetFilteredMailsFromFolder(string folderEntryId, TimeSpan lookBackTimeSpan, string subjectFilterRegEx);
        public Folder? GetSharedFolder(string mailRecipient, ref string errMsg);
        public string ReplaceInvalidFolderNameChars(string folderName, char replacementChar);
        public OCError? MoveMailToOLFolder(string mailEntryId, string targetFolderID, TimeSpan lookBackTimeSpan);
        public OCError? CopyMailToOLFolder(string mailEntryId, string targetFolderID, TimeSpan lookbackTimespan);
    }
}
