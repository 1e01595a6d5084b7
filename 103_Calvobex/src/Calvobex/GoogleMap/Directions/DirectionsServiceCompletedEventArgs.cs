/*
 * Carries the status and parsed result of a finished directions request to completion-event
 * handlers; the constructor sets both, and both remain publicly settable.
 */
using Calvobex.GoogleMap.Directions.Results;
using System;

namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Provides data for the Directions Service Completed event.
    /// </summary>
    public class DirectionsServiceCompletedEventArgs : EventArgs
    {
        /// <summary>
        /// Any status value passed in is stored as is; no range check is made.
        /// </summary>
        public DirectionsStatusOption Status { get; set; }


        public DirectionsResult Result { get; set; }

        public DirectionsServiceCompletedEventArgs(DirectionsStatusOption status, DirectionsResult result)
        {
            Result = result;
            Status = status;
        }
    }
}
