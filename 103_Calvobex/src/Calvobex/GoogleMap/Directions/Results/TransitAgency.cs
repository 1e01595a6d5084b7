namespace Calvobex.GoogleMap.Directions.Results
{
    /// <summary> Transit Agency </summary>
    public class TransitAgency
    {
        /// <summary> The name of the agency </summary>
        public string Name { get; set; }

        /// <summary> The URL for the agency </summary>
        public string Url { get; set; }

        /// <summary> The phone number of the agency </summary>
        public string Phone { get; set; }
    }
}
