/*
 * Event data that carries an autocomplete lookup's place result and query status to handlers; both
 * properties stay settable after construction.
 */
using Calvobex.GoogleMap.Places;
using Calvobex.GoogleMap.Places.Result;
using System;

namespace Calvobex.GoogleMap.AutoComplete
{
    public class AutoCompleteEndEventArgs : EventArgs
    {
        public PlaceResult PlaceResult { get; set; }
        public PlacesQueryStatusOption Status { get; set; }
        /// <summary>
        /// Stores both arguments exactly as passed, with no null check on the place result.
        /// </summary>
        public AutoCompleteEndEventArgs(PlaceResult placeResult, PlacesQueryStatusOption status)
        {
            PlaceResult = placeResult;
            Status = status;
        }

    }
}
