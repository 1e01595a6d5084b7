/*
 * Handles data-layer feature callbacks: each method first resolves a geometry from the extended
 * geometry, id and properties, and does nothing if that yields null. Removal passes the geometry
 * straight to SecondaryOverlay, while the mouse events scan Features in order and pass only the
 * first match onward, with its index and coordinates.
 */
using System.Runtime.CompilerServices;

namespace Calvobex.GoogleMap
{
	partial class DataFeatureEventRaiser
	{
		internal void RaiseDataLayerRemoveFeatureEvent(dynamic extendedGeometry, string id, dynamic properties)
		{
			dynamic geometry = ResolveGeometry(extendedGeometry, id, properties);
			if (geometry == null)
				return;
			SecondaryOverlay(geometry);
		}

		internal void RaiseDataLayerFeatureMouseButtonEvent(dynamic extendedGeometry, string id, dynamic properties, double x, double y, double lat, double lng, Calvobex.GoogleMap.Events.MouseButtonOption button)
		{
			dynamic geometry = ResolveGeometry(extendedGeometry, id, properties);
			if (geometry == null)
				return;
			// A linear scan: later matches are ignored, and if nothing matches, no handler is
			// called.
			for (int d = 0; d < Features.Count; d++)
			{
				if (Features[d].MatchesGeometry(geometry))
				{
					FeatureStyle(Features[d], d, x, y, lat, lng, button);
					return;
				}
			}
		}

		internal void RaiseDataLayerFeatureMouseDoubleClickEvent(dynamic extendedGeometry, string id, dynamic properties, double x, double y, double lat, double lng)
		{
			dynamic geometry = ResolveGeometry(extendedGeometry, id, properties);
			if (geometry == null)
				return;
			// The search is the same as for button events, but without a button argument.
			for (var j = 0; j < Features.Count; j++)
			{
				if (Features[j].MatchesGeometry(geometry))
				{
					LayerStyle(Features[j], j, x, y, lat, lng);
					return;
				}
			}
		}
	}
}
