// Stand-in for Geocoding.Net (Geocoding.Core, Geocoding.Google; not the real library): only what 119's weather
// forecast, 062 and 150's geocoders and 150's map search call. GoogleGeocoder asks the Google Geocoding JSON API
// (maps/api/geocode/json with address or latlng, components, key, language) at the appSetting GoogleGeocodingBaseUrl, else https://maps.googleapis.com/.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;

namespace Geocoding
{
    public class Location
    {
        public Location(double latitude, double longitude) { Latitude = latitude; Longitude = longitude; }
        public double Latitude { get; }
        public double Longitude { get; }
    }

    public abstract class Address
    {
        protected Address(string formattedAddress, Location coordinates) { FormattedAddress = formattedAddress; Coordinates = coordinates; }
        public string FormattedAddress { get; }
        public Location Coordinates { get; }
    }

    public interface IGeocoder
    {
        Task<IEnumerable<Address>> GeocodeAsync(string address);
        Task<IEnumerable<Address>> GeocodeAsync(string street, string city, string state, string postalCode, string country);
        Task<IEnumerable<Address>> ReverseGeocodeAsync(Location location);
        Task<IEnumerable<Address>> ReverseGeocodeAsync(double latitude, double longitude);
    }
}

namespace Geocoding.Google
{
    public enum GoogleAddressType { Unknown, Country, PostalCode, Locality }

    public class GoogleAddressComponent
    {
        public GoogleAddressComponent(GoogleAddressType[] types, string longName, string shortName) { Types = types; LongName = longName; ShortName = shortName; }
        public GoogleAddressType[] Types { get; }
        public string LongName { get; }
        public string ShortName { get; }
    }

    public class GoogleAddress : Address
    {
        private readonly GoogleAddressComponent[] _components;
        public GoogleAddress(string formattedAddress, Location coordinates, GoogleAddressComponent[] components) : base(formattedAddress, coordinates) { _components = components; }
        /// <summary>The component of that type (Nothing when the address has none).</summary>
        public GoogleAddressComponent this[GoogleAddressType type] => _components.FirstOrDefault(c => c.Types.Contains(type));
    }

    public class GoogleComponentFilter
    {
        public GoogleComponentFilter(string component, string value) { ComponentFilter = component + ":" + value; }
        public string ComponentFilter { get; }
    }

    public class GoogleGeocoder : IGeocoder
    {
        private static readonly HttpClient Http = new HttpClient();
        /// <summary>The web API's address (ending in "/"): the appSetting GoogleGeocodingBaseUrl, else the public service.</summary>
        public static string BaseUrl { get; set; } =
            (ConfigurationManager.AppSettings["GoogleGeocodingBaseUrl"] ?? "https://maps.googleapis.com/").TrimEnd('/') + "/";
        public string ApiKey { get; set; }
        public string Language { get; set; }
        public IList<GoogleComponentFilter> ComponentFilters { get; set; }

        /// <summary>
        /// Google type names other than country, postal_code and locality all become Unknown in
        /// this stub, unlike the library, whose GoogleAddressType has a value for each Google
        /// address type.
        /// </summary>
        private static GoogleAddressType TypeOf(string name) =>
            name == "country" ? GoogleAddressType.Country : name == "postal_code" ? GoogleAddressType.PostalCode : name == "locality" ? GoogleAddressType.Locality : GoogleAddressType.Unknown;

        public Task<IEnumerable<Address>> GeocodeAsync(string street, string city, string state, string postalCode, string country) =>
            GeocodeAsync(string.Join(" ", new[] { street, city, state, postalCode, country }.Where(s => !string.IsNullOrEmpty(s))));

        public Task<IEnumerable<Address>> GeocodeAsync(string address) => QueryAsync("address=" + Uri.EscapeDataString(address ?? ""));

        public Task<IEnumerable<Address>> ReverseGeocodeAsync(Location location) => ReverseGeocodeAsync(location.Latitude, location.Longitude);

        public Task<IEnumerable<Address>> ReverseGeocodeAsync(double latitude, double longitude) =>
            QueryAsync("latlng=" + latitude.ToString(System.Globalization.CultureInfo.InvariantCulture) + "," + longitude.ToString(System.Globalization.CultureInfo.InvariantCulture));

        private async Task<IEnumerable<Address>> QueryAsync(string query)
        {
            string url = BaseUrl + "maps/api/geocode/json?" + query + "&key=" + Uri.EscapeDataString(ApiKey ?? "");
            if (!string.IsNullOrEmpty(Language)) url += "&language=" + Uri.EscapeDataString(Language);
            if (ComponentFilters != null && ComponentFilters.Count > 0) url += "&components=" + Uri.EscapeDataString(string.Join("|", ComponentFilters.Select(f => f.ComponentFilter)));
            var json = JObject.Parse(await Http.GetStringAsync(url).ConfigureAwait(false));
            string status = (string)json["status"];
            // Any status other than OK or ZERO_RESULTS throws an InvalidOperationException in this
            // stub, unlike the library, which throws its own GoogleGeocodingException.
            if (status != "OK" && status != "ZERO_RESULTS") throw new InvalidOperationException("Geocoding: " + status);
            return (json["results"] ?? new JArray()).Select(r => (Address)new GoogleAddress(
                (string)r["formatted_address"],
                new Location((double)r["geometry"]["location"]["lat"], (double)r["geometry"]["location"]["lng"]),
                (r["address_components"] ?? new JArray()).Select(c => new GoogleAddressComponent(
                    c["types"].Select(t => TypeOf((string)t)).ToArray(), (string)c["long_name"], (string)c["short_name"])).ToArray())).ToList();
        }
    }
}
