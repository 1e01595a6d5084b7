namespace Calvobex.GoogleMap.Events
{
	using System.Windows;
	using System.Security.Permissions;
	using Calvobex.GoogleMap.Data;

    /// <summary>
    /// Provides event data for DataFeature events over the Map UserControl.
    /// </summary>
    public class DataFeatureRoutedEventArgs : RoutedEventArgs
    {
        /// <summary>
        /// Gets or sets the DataFeature. 
        /// </summary>
        public DataFeature DataFeature { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFeatureRoutedEventArgs"/> class.
        /// </summary>
        /// <param name="dataFeature">The DataFeature instance.</param>
        public DataFeatureRoutedEventArgs(DataFeature dataFeature)
        {
            // The DataFeature reference is stored, not copied, so handlers see and change the same
            // instance the map holds; null is accepted.
            this.DataFeature = dataFeature;
        }
    }
}
