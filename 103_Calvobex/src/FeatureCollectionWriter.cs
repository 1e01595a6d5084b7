/*
 * Wraps a list of data features in a GeoJSON FeatureCollection dictionary, converting each feature
 * with ToDictionary and keeping list order.
 */
using System.Collections.Generic;

internal static class FeatureCollectionWriter
{
	private const string TypeKey = "type";

	private const string FeatureCollectionValue = "FeatureCollection";

	private const string FeaturesKey = "features";

	internal static object ToFeatureCollection(this List<Calvobex.GoogleMap.DataLayers.DataFeature> features)
	{
		if (features == null)
		{
			return null;
		}
		// A null list and an empty list both return null rather than a collection with no
		// features.
		if (features.Count > 0)
		{
			object[] array = new object[features.Count];
			for (int i = 0; i < features.Count; i++)
			{
				array[i] = features[i].ToDictionary();
			}
			return new Dictionary<string, object>
			{
				{ TypeKey, FeatureCollectionValue },
				{ FeaturesKey, array }
			};
		}
		return null;
	}
}
