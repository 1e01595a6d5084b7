namespace Calvobex.GoogleMap.Places.Search.RadarSearch
{
    /// <summary>
    /// Represents the common options for all Radar Search requests
    /// </summary>
    public abstract class RadarSearchRequest
    {
        /// <summary>
        /// Creates a new instance of <see cref="RadarSearchRequest"/>
        /// </summary>
        protected RadarSearchRequest()
        {

        }

        /// <summary>
        /// Gets or sets the keyword applied as filter
        /// </summary>
        public string Keyword
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the name applied as filter
        /// </summary>
        public string Name
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a list of types applied as filter
        /// </summary>
        public System.Collections.Generic.List<PlaceTypeOption> Types
        {
            get; set;
        }

        /// <summary>
        /// Verifies the options, it guarantees that
        /// they will produce good and valid results.
        /// </summary>
        /// <exception cref="System.Data.NoNullAllowedException"></exception>
        public virtual void Validate()
        {
            if (
                string.IsNullOrEmpty(Keyword) == false ||
                string.IsNullOrEmpty(Name) == false ||
                Types != null && Types.Count >= 1
                )
            {

            }
            else
            {
                throw new
                    System.Data.NoNullAllowedException("At-least one of the following parameters must have a value: " +
                    $"{nameof(Keyword)}, {nameof(Name)}, {nameof(Types)}");
            }
        }
    }
}
