/*
 * Reports the end of a places request to WPF routed event handlers. It holds the kind of request,
 * its status, whether more results can be fetched, and the results themselves. The constructor
 * sets all four, and each stays writable afterwards.
 */
using System.Collections.Generic;
using System.Windows;
using Calvobex.GoogleMap.Places;


namespace Calvobex.GoogleMap.Events
{
    public class PlacesServiceCompletedRoutedEventArgs : RoutedEventArgs
    {
        private EPlaceRequestType requestType;
        private EPlacesServiceStatus status;
        /// <summary>
        /// This is only a flag; nothing in this type fetches further pages.
        /// </summary>
        private bool hasNextPage;
        private List<PlaceResult> results;

        public EPlaceRequestType RequestType
        {
            get { return requestType; }
            set { requestType = value; }
        }

        public EPlacesServiceStatus Status
        {
            get { return status; }
            set { status = value; }
        }

        public bool HasNextPage
        {
            get { return hasNextPage; }
            set { hasNextPage = value; }
        }

        public List<PlaceResult> Results
        {
            get { return results; }
            set { results = value; }
        }

        /// <summary>
        /// Results defaults to null, so handlers should check it before iterating, even when
        /// HasNextPage is true.
        /// </summary>
        public PlacesServiceCompletedRoutedEventArgs(EPlaceRequestType requestType, EPlacesServiceStatus status, bool hasNextPage, List<PlaceResult> results = null)
        {
            RequestType = requestType;
            Status = status;
            HasNextPage = hasNextPage;
            Results = results;
        }
    }
}
