using System.Collections.Generic;
using Calvobex.GoogleMap.Geocoding;

namespace Calvobex.GoogleMap.Places.Result
{
	/// <summary>
	/// A Place Search or Place Details request returns a PlaceResult items.
	/// </summary>
	public class PlaceResult
	{

		/// <summary>
		/// A collection of address components.
		/// </summary>
		#region AddressComponents
		public List<GeocoderAddressComponent> AddressComponents { set; get; }
		#endregion

		/// <summary>
		/// A collection of PlaceAspectRating.
		/// </summary>
		#region Aspects
		public List<PlaceAspectRating> Aspects { set; get; }
		#endregion

		/// <summary>
		/// An Textual representation of the location.
		/// </summary>
		#region FormattedAddress
		public string FormattedAddress { set; get; }
		#endregion

		/// <summary>
		/// The place's phone number in its local format.
		/// </summary>
		#region FormattedPhoneNumber
		public string FormattedPhoneNumber { set; get; }
		#endregion

		#region Geometry
		public PlaceGeometry Geometry { set; get; }
		#endregion

		/// <summary>
		/// Contains HTML-formatted attributions.
		/// </summary>
		#region HtmlAttributions
		public List<string> HtmlAttributions { set; get; }
		#endregion

		/// <summary>
		/// Contains the URL of a recommended icon which may be displayed to the user when indicating this result.
		/// </summary>
		#region Icon
		public string Icon { set; get; }
		#endregion

		/// <summary>
		/// The place's phone number in international format.
		/// International format includes the country code, and is prefixed with the plus (+) sign.
		/// </summary>
		#region InternationalPhoneNumber
		public string InternationalPhoneNumber { set; get; }
		#endregion

		/// <summary>
		/// The human-readable name for the returned result.
		/// For establishment results, this is usually the business name.
		/// </summary>
		#region Name
		public string Name { set; get; }
		#endregion

		/// <summary>
		/// True if the place has closed.
		/// </summary>
		#region PermanentlyClosed
		public bool? PermanentlyClosed { set; get; }
		#endregion

		/// <summary>
		/// An array of photo objects, each containing a reference to an image.
		/// </summary>
		#region Photos
		public List<PlacePhoto> Photos { set; get; }
		#endregion

		/// <summary>
		/// A textual identifier that uniquely identifies a place.
		/// To retrieve information about the place, pass the placeId in a Place Details request.
		/// </summary>
		#region PlaceId
		public string PlaceId { set; get; }
		#endregion

		/// <summary>
		/// The price level of the place
		/// </summary>
		#region PriceLevel
		public PriceLevelOption? PriceLevel { set; get; }
		#endregion

		/// <summary>
		/// The place's rating, from 1.0 to 5.0, based on aggregated user reviews.
		/// </summary>
		#region Rating
		public double? Rating { set; get; }
		#endregion

		/// <summary>
		/// Reviews of this place.
		/// </summary>
		#region Reviews
		public List<PlaceReview> Reviews { set; get; }
		#endregion

		/// <summary>
		/// Contains an array of types that applies to this place. For example: ["political", "locality"]
		/// or ["restaurant", "establishment"].
		/// </summary>
		#region Types
		public List<string> Types { set; get; }
		#endregion

		/// <summary>
		/// Contains the URL of the official Google page for this place.
		/// </summary>
		#region Url
		public string Url { set; get; }
		#endregion

		/// <summary>
		/// Specifies the minutes the place's current timezone differs from UTC.
		/// </summary>
		#region UtcOffset
		public int? UtcOffset { set; get; }
		#endregion

		/// <summary>
		/// Feature name of a nearby location or city.
		/// </summary>
		#region Vicinity
		public string Vicinity { set; get; }
		#endregion

		/// <summary>
		/// Contains the authoritative website for this place, such as a business' homepage.
		/// </summary>
		#region Website
		public string Website { set; get; }
		#endregion

	}
}
