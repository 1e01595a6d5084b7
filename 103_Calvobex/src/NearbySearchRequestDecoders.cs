/*
 * Turns nearby-search request objects into one delimited string. Each encoder appends its fields
 * in a fixed order, separated by the value of SegmentHelper.GetSegment(startIndex), and nested
 * values are built at startIndex + 1. The bounds and location-radius encoders write their own
 * leading fields, then append the shared NearbySearchEncoder output as their last field. A null
 * request yields an empty string.
 */
using System;
using System.Linq;
using System.Text;

using System.Resources;

using Calvobex.GoogleMap.Places.Result;
using Calvobex.GoogleMap.Places.Search.NearbySearch;

internal static class NearbyBoundsEncoder
{
	/// <summary>
	/// Output is the bounds followed by the base nearby-search fields, both built at startIndex + 1
	/// so they nest one level below this level's separator.
	/// </summary>
	internal static String BuildBoundsParameters(int startIndex, NearbySearchBoundsRequest item)
	{
		String _Result;
		if(item == null)
		{
			_Result= "";
		}
		else
		{
			var opened = SegmentHelper.GetSegment(startIndex);
			var _BuilderResult = new System.Text.StringBuilder();
			var inList = BoundsFormatter.BoundsToString(startIndex + 1, item.Bounds);
			_BuilderResult.Append(inList);
			_BuilderResult.Append(opened);
			_BuilderResult.Append(NearbySearchEncoder.BuildNearbySearchParameters(startIndex + 1, item));
			_Result = _BuilderResult.ToString();
		}
		return _Result;
	}
}

internal static class NearbyRadiusEncoder
{
	/// <summary>
	/// Writes three fields, location, radius and the base nearby-search fields; location and base
	/// fields are nested at startIndex + 1.
	/// </summary>
	internal static String BuildLocationRadiusParameters(int startIndex, NearbySearchLocationRadiusRequest item)
	{
		String _Result;
		if(item == null)
		{
			_Result= "";
		}
		else
		{
			var opened = SegmentHelper.GetSegment(startIndex);
			var _BuilderResult = new System.Text.StringBuilder();
			_BuilderResult.Append(CoordinateFormatter.LatLngToString(startIndex + 1, item.Location));
			_BuilderResult.Append(opened);
			_BuilderResult.Append(SegmentHelper.BoolToText(new System.Nullable<int>(item.Radius)));
			_BuilderResult.Append(opened);
			_BuilderResult.Append(NearbySearchEncoder.BuildNearbySearchParameters(startIndex + 1, item));
			_Result = _BuilderResult.ToString();
		}
		return _Result;
	}
}

internal static class NearbySearchEncoder
{
	/// <summary>
	/// Writes seven fields in this order: keyword, max price, min price, name, open-now, rank-by
	/// and types; reordering these lines changes the layout of the output.
	/// </summary>
	internal static String BuildNearbySearchParameters(int startIndex, NearbySearchRequest item)
	{
		String _Result;
		if(item == null)
		{
			_Result= "";
		}
		else
		{
			var opened = SegmentHelper.GetSegment(startIndex);
			var _BuilderResult = new System.Text.StringBuilder();
			_BuilderResult.Append(SegmentHelper.DefaultIfEmpty(item.Keyword));
			_BuilderResult.Append(opened);
			_BuilderResult.Append(PriceLevelConverter.FormatPriceLevel(item.MaxPriceLevel));
			_BuilderResult.Append(opened);
			_BuilderResult.Append(PriceLevelConverter.FormatPriceLevel(item.MinPriceLevel));
			_BuilderResult.Append(opened);
			_BuilderResult.Append(SegmentHelper.DefaultIfEmpty(item.Name));
			_BuilderResult.Append(opened);
			_BuilderResult.Append(SegmentHelper.BoolToText(item.OpenNow));
			_BuilderResult.Append(opened);
			_BuilderResult.Append(RankByFormatter.FormatRankBy(item.RankBy));
			_BuilderResult.Append(opened);
			_BuilderResult.Append(TypeOptionsFormatter.JoinTypeOptions(startIndex + 1, item.Types));
			_Result = _BuilderResult.ToString();
		}
		return _Result;
	}
}
