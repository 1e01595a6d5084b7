/*
 * Holds one mail's identifier, sender, subject, body, recipients, categories, attachments and
 * timestamps.
 */
using System;
using System.Collections.Generic;

namespace Calvario.OutlookConnector.Contract.Models
{
    public class Mail
    {
        public required string EntryId { get; set; }
        public required string Sender { get; set; }
        public required string Body { get; set; }
        public required string Subject { get; set; }
        /// <summary>
        /// ReceivedTime alone is nullable and optional, unlike SentOn, so readers must handle a
        /// missing value.
        /// </summary>
        public DateTime? ReceivedTime { get; set; }
        public required List<Attachment> Attachments { get; set; }
        public required List<string> Recipients { get; set; }
        public required List<string> Categories { get; set; }
        public required DateTime SentOn { get; set; }
    }
}
