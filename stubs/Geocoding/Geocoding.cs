// Stand-in for the Geocoding.Core/Geocoding.Google packages (not served here). Google's geocoding web service can't
// be reached from here: the geocoder finds no address, so callers take their "location not found" path.
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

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
        Task<IEnumerable<Address>> GeocodeAsync(string street, string city, string state, string postalCode, string country);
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
        readonly GoogleAddressComponent[] _components;
        public GoogleAddress(string formattedAddress, Location coordinates, GoogleAddressComponent[] components) : base(formattedAddress, coordinates) { _components = components; }
        public GoogleAddressComponent this[GoogleAddressType type] => _components.FirstOrDefault(c => c.Types.Contains(type));
    }

    public class GoogleComponentFilter
    {
        public GoogleComponentFilter(string component, string value) { Component = component; Value = value; }
        public string Component { get; }
        public string Value { get; }
    }

    public class GoogleGeocoder : IGeocoder
    {
        public string ApiKey { get; set; }
        public string Language { get; set; }
        public IList<GoogleComponentFilter> ComponentFilters { get; set; }

        public Task<IEnumerable<Address>> GeocodeAsync(string street, string city, string state, string postalCode, string country)
            => Task.FromResult<IEnumerable<Address>>(new Address[0]);
    }
}
