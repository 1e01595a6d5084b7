/*
 * Holds one attachment's file name and raw bytes, plus an integer Index.
 */
using System;

namespace Calvario.OutlookConnector.Contract.Models
{
    public class Attachment
    {
        public int Index { get; set; }
        public required string FileName { get; set; }
        public required byte[] Data { get; set; }
    }
}
