namespace Calvobex.GoogleMap.Events
{
	using System.Windows;
	using System.Security.Permissions;
	using System.Collections.Generic;
	using Calvobex.GoogleMap.Elevations;

    /// <summary>
    /// Provides event data for the ElevationService.Request method.
    /// </summary>
    public class ElevationServiceCompletedRoutedEventArgs : RoutedEventArgs
    {
        /// <summary>
        /// Gets or sets the ElevationService Request type
        /// </summary>
        public EElevationRequestType RequestType { get; set; }

        /// <summary>
        /// Gets or sets the status of the ElevationService request.
        /// </summary>
        public EElevationStatus Status { get; set; }

        /// <summary>
        /// Gets or sets the list of resulting elevations
        /// </summary>
        public List<ElevationResult> Results { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="ElevationServiceCompletedRoutedEventArgs"/> class.
        /// </summary>
        /// <param name="requestType">The Request type.</param>
        /// <param name="status">The status of the ElevationService request.</param>
        /// <param name="results">The list of resulting elevations, can be null.</param>
        public ElevationServiceCompletedRoutedEventArgs(EElevationRequestType requestType, EElevationStatus status, List<ElevationResult> results = null)
        {
            // RequestType is kept next to the results so a handler shared between request kinds
            // can tell which call produced them.
            this.RequestType = requestType;
            this.Status = status;
            // The list reference is stored as given, so handlers share one list with the raiser;
            // it defaults to null, and may also arrive empty, so check both before indexing.
            this.Results = results;
        }
    }
}
