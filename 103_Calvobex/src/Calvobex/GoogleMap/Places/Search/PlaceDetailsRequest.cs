/*
 * Holds the place id for a details lookup; Validate throws NoNullAllowedException when that id is
 * null or empty.
 */
using System.Data;

namespace Calvobex.GoogleMap.Places.Search
{
    public class PlaceDetailsRequest
    {
        public string PlaceId { get; set; }

        public void Validate()
        {
            if (string.IsNullOrEmpty(PlaceId))
            {
                throw new NoNullAllowedException("Please specify the place id.");
            }
        }
    }
}
