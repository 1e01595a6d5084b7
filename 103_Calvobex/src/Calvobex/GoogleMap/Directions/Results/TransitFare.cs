namespace Calvobex.GoogleMap.Directions.Results
{
    /// <summary> Transit fare </summary>
    public class TransitFare
    {
        /// <summary> Currency denomination </summary>
        public string Currency { get; set; }

        /// <summary> Transit fare value </summary>
        public double? Value { get; set; }
    }
}
