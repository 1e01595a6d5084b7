/*
 * Carries the data for one calendar entry; only Start and End are not required, so unset ones stay
 * DateTime.MinValue.
 */
using System;

namespace Calvario.OutlookConnector.Contract.Models
{
    public class Appointment
    {
        public required string Subject { get; set; }
        public required string Body { get; set; }
        public required bool AllDayEvent { get; set; }
        public DateTime Start { get; set; }
        public DateTime End { get; set; }
        public required string Location { get; set; }
    }
}
