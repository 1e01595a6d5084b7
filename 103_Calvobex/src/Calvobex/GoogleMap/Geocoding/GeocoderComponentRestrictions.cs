/*
 * Carries five optional restriction strings (administrative area, country, locality, postal code
 * and route); each one stays null until set.
 */
namespace Calvobex.GoogleMap.Geocoding
{
    public class GeocoderComponentRestrictions
    {
        public string AdministrativeArea { get; set; }

        public string Country { get; set; }

        public string Locality { get; set; }

        public string PostalCode { get; set; }

        public string Route { get; set; }
    }
}
