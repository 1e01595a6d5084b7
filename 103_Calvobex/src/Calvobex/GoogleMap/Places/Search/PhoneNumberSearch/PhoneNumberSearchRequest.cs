namespace Calvobex.GoogleMap.Places.Search.PhoneNumberSearch
{
    /// <summary>
    /// Options to create a request for Find Place From Phone Number service.
    /// </summary>
    public class PhoneNumberSearchRequest
    {
        /// <summary>
        /// Gets or sets the phone number in +(countrycode) (number) format, 
        /// following E.123 international notation.
        /// </summary>
        public string PhoneNumber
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
            if (string.IsNullOrEmpty(PhoneNumber) == false)
            {

            }
            else
            {
                throw new System.Exception($"Required parameter cannot be null: {nameof(PhoneNumber)}.");
            }
        }
    }
}
