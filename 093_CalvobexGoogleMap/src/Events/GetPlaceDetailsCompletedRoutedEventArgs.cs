/*
 * Packages the status and result of a place-details lookup as WPF routed event data. Both values
 * come from the constructor and stay freely writable afterwards.
 */
using System.Windows;
using Calvobex.GoogleMap.Places;


namespace Calvobex.GoogleMap.Events
{
    public class GetPlaceDetailsCompletedRoutedEventArgs : RoutedEventArgs
    {
        private EPlacesServiceStatus status;
        private PlaceResult result;

        public EPlacesServiceStatus Status
        {
            get { return status; }
            set { status = value; }
        }

        public PlaceResult Result
        {
            get { return result; }
            set { result = value; }
        }

        /// <summary>
        /// Result stays null unless one is passed, so handlers should check Status before using it.
        /// </summary>
        public GetPlaceDetailsCompletedRoutedEventArgs(EPlacesServiceStatus status, PlaceResult result = null)
        {
            Status = status;
            Result = result;
        }
    }
}
