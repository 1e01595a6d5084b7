/*
 * Rebuilds PlaceResult objects from a delimited string. ParsePlaceResult splits one encoded result
 * at level startIndex into exactly one field per ItemOption member and maps each field by its
 * position. ParsePlaceResults splits a list at startIndex and parses each entry one level deeper.
 * Nested lists and objects go to their own parsers at startIndex + 1.
 */
using System;
using System.Collections.Generic;


using System.Resources;

using Calvobex.GoogleMap.Places.Result;
using Calvobex.GoogleMap.Geocoding;

internal static class PlaceResultParser
{
	/// <summary>
	/// Member order is each field's position in the encoded string, since values are read with
	/// items[(int)option]; inserting a member shifts every later field and raises the expected
	/// count.
	/// </summary>
	enum ItemOption
	{
		AddressComponents,
		Aspects,
		FormattedAddress,
		FormattedPhoneNumber,
		Geometry,
		HtmlAttributions,
		Icon,
		InternationalPhoneNumber,
		Name,
		PermanentlyClosed,
		Photos,
		PlaceId,
		PriceLevel,
		Rating,
		Reviews,
		Types,
		Url,
		UtcOffset,
		Vicinity,
		Website,
	}
	/// <summary>
	/// Computed once from the enum, here 20; a split giving any other number of fields is rejected.
	/// </summary>
	static readonly Int32 _ItemOptionsCount = Enum.GetValues(typeof(ItemOption)).Length;
	
	/// <summary>
	/// Returns null for an empty source or a wrong field count, for example a string that splits
	/// into 19 fields; strings pass through NullIfPlaceholder and nullable numbers through their
	/// own helpers.
	/// </summary>
	internal static PlaceResult ParsePlaceResult(int startIndex, string source)
	{
		PlaceResult _Result;
		if(source.Equals(""))
		{
			_Result = null;
		}
		else
		{
			var items = SegmentHelper.SplitBySegment(startIndex, source);
			if(items == null || items.Length != _ItemOptionsCount)
			{
				_Result = null;
			}
			else
			{
				var item = new PlaceResult()
				{
					AddressComponents = GeocoderAddressComponentParser.ParseAddressComponents(startIndex + 1, items[(int)ItemOption.AddressComponents]),
					Aspects = AspectRatingParser.ParseAspectRatings(startIndex + 1, items[(int)ItemOption.Aspects]),
					FormattedAddress = SegmentHelper.NullIfPlaceholder(items[(int)ItemOption.FormattedAddress]),
					FormattedPhoneNumber = SegmentHelper.NullIfPlaceholder(items[(int)ItemOption.FormattedPhoneNumber]),
					Geometry = GeometryParser.ParseGeometry(startIndex + 1, items[(int)ItemOption.Geometry]),
					HtmlAttributions = SegmentHelper.SplitToStringList(startIndex + 1, items[(int)ItemOption.HtmlAttributions]),
					Icon = SegmentHelper.NullIfPlaceholder(items[(int)ItemOption.Icon]),
					InternationalPhoneNumber = SegmentHelper.NullIfPlaceholder(items[(int)ItemOption.InternationalPhoneNumber]),
					Name = SegmentHelper.NullIfPlaceholder(items[(int)ItemOption.Name]),
					PermanentlyClosed = SegmentHelper.ParseNullableBool(items[(int)ItemOption.PermanentlyClosed]),
					Photos = PhotoParser.ParsePhotos(startIndex + 1, items[(int)ItemOption.Photos]),
					PlaceId = SegmentHelper.NullIfPlaceholder(items[(int)ItemOption.PlaceId]),
					PriceLevel = PriceLevelConverter.ParsePriceLevel(items[(int)ItemOption.PriceLevel]),
					Rating = SegmentHelper.ParseNullableDouble(items[(int)ItemOption.Rating]),
					Reviews = ReviewParser.ParseReviews(startIndex + 1, items[(int)ItemOption.Reviews]),
					Types = SegmentHelper.SplitToStringList(startIndex + 1, items[(int)ItemOption.Types]),
					Url = SegmentHelper.NullIfPlaceholder(items[(int)ItemOption.Url]),
					UtcOffset = SegmentHelper.ParseNullableInt(items[(int)ItemOption.UtcOffset]),
					Vicinity = SegmentHelper.NullIfPlaceholder(items[(int)ItemOption.Vicinity]),
					Website = SegmentHelper.NullIfPlaceholder(items[(int)ItemOption.Website]),
				};
				_Result = item;
			}
		}
		return _Result;
	}
	
	/// <summary>
	/// Returns null, not an empty list, when the source is empty or splits into nothing; entries
	/// that ParsePlaceResult rejects are skipped, so three entries with one malformed give a list
	/// of two.
	/// </summary>
	internal static List<PlaceResult> ParsePlaceResults(int startIndex, string source)
	{
		string[] items;
		Int32 count;
		PlaceResult item;
		if(source.Equals(""))
		{
			return null;
		}
		else
		{
			items = SegmentHelper.SplitBySegment(startIndex, source);
			if(items == null || items.Length == 0)
			{
				return null;
			}
			else
			{
				var result = new List<PlaceResult>();
				for(count = 0; count < items.Length;count++)
				{
					item = ParsePlaceResult(startIndex + 1, items[count]);
					var _Temp = item != null;
					if(_Temp)
					{
						result.Add(item);
					}
				}
				return result;
			}
		}			
	}
}
