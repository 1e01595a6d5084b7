namespace Calvobex.GoogleMap.Events
{
	using System.Windows;
	using System.Security.Permissions;
	using Calvobex.GoogleMap.Directions;

    /// <summary>
    /// Provides event data for the DirectionsService.Request method.
    /// </summary>
    public class DirectionsServiceCompletedRoutedEventArgs : RoutedEventArgs
    {
        /// <summary>
        /// Gets or sets the status of the DirectionsService request.
        /// </summary>
        public EDirectionsStatus Status { get; set; }

        /// <summary>
        /// Gets or sets the result of the DirectionsService request.
        /// </summary>
        public DirectionsResult Result { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="DirectionsServiceCompletedRoutedEventArgs"/> class.
        /// </summary>
        /// <param name="status">The status of the DirectionsService request.</param>
        /// <param name="result">The result of the DirectionsService request, if the request was not succesfull this parameter can be null.</param>
        public DirectionsServiceCompletedRoutedEventArgs(EDirectionsStatus status, DirectionsResult result = null)
        {
            // Result defaults to null, so handlers should check Status before reading Result
            // instead of assuming a successful request.
            this.Status = status;
            // The same DirectionsResult instance is kept, so changes made by one handler are
            // visible to later handlers along the route.
            this.Result = result;
        }
    }
}
