/*
 * Builds a ReceivedTime filter for items on or after a given day; the time of day is dropped.
 */
using System;

namespace Calvario.OutlookConnector.Contract.Models
{
    public class OLFilter
    {
        public static string GetMaxLookBackDateTimeFilter(DateTime maxPointOfTime)
        {
            return $"[ReceivedTime] >= '{maxPointOfTime.ToString("dd.MM.yyyy")}'";
        }
    }
}
