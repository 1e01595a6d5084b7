namespace Calvobex.GoogleMap.Places.Search.QuerySearch
{
    /// <summary>
    /// Options to create a request for Find Place From User Text service.
    /// </summary>
    public class QuerySearchRequest
    {
        /// <summary>
        /// Gets or sets the text to perform the search
        /// </summary>
        public string Query
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets to what area of the world the results 
        /// should be restricted.
        /// </summary>
        public LocationBias LocationBias
        {
            get; set;
        }

        /// <summary>
        /// Provides a set of conditions to verify the options, it guarantees that
        /// they will produce good and valid results.
        /// </summary>
        /// <exception cref="System.Exception"></exception>
        public void Validate()
        {
            if (string.IsNullOrEmpty(Query) == false)
            {

            }
            else
            {
                throw new System.Exception($"Required parameter cannot be null: {nameof(Query)}.");
            }
        }
    }
}
