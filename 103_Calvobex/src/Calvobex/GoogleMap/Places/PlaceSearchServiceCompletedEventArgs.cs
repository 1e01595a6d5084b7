/*
 * Event data for a finished place search, holding its status, the parsed results and whether
 * another page exists; the constructor sets all three, though each property stays writable.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.Places.Result;

namespace Calvobex.GoogleMap.Places
{
    // Generic class for handling the results of a search
    public class PlaceSearchServiceCompletedEventArgs : EventArgs
    {
        // Search results received
        public PlaceServiceStatusOption Status { get; set; }
        public List<PlaceResult> Results { get; set; }
        /// <summary>
        /// Comes straight from the caller's flag; nothing here checks it against Results.
        /// </summary>
        public bool HasNextPage { get; set; }

        public PlaceSearchServiceCompletedEventArgs(PlaceServiceStatusOption status, List<PlaceResult> results, bool hasNextPage)
        {
            Results = results;
            HasNextPage = hasNextPage;
            Status = status;
        }
    }
}
