using Calvobex.GoogleMap.GeoData;
using System.Collections.Generic;

namespace Calvobex.GoogleMap.Directions
{
	/// <summary>
	/// Class that represents a single route of a directions result.
	/// </summary>
	public class DirectionsRoute
	{
		private LatLngBounds _Bounds;
		private string _Copyrights;
		private List<DirectionsLeg> _Legs;
		private List<LatLng> _OverviewPath;
		private string _OverviewPolyline;
		private string _Summary;
		private List<string> _Warnings;
		private List<int> _WaypointOrder;
		private TransitFare _Fare;

		/// <summary>
		/// Optional. the viewport bounding box of this rout.
		/// </summary>
		public LatLngBounds Bounds
		{
			get { return _Bounds; }
			set { _Bounds = value; }
		}
		/// <summary>
		/// Required. Contains the copyrights text to be displayed for this route. 
		/// You must handle and display this information yourself.
		/// </summary>
		public string Copyrights
		{
			get { return _Copyrights; }
			set { _Copyrights = value; }
		}
		/// <summary>
		/// Required. Each element in this array holds information about 
		///	a single leg within this route. A leg is a separate portion 
		///	of the route, which is defined by its origin and destination 
		///	points. 
		///		In cases where the route does not include stop-overs, there 
		///		will be only 1 leg in the route. In cases where the origin or 
		///		destination of this route is defined by coordinates instead 
		///		of an address, these coordinates may be displayed within the
		///		“start_address” and/or “end_address” properties of the leg.
		/// </summary>
		public List<DirectionsLeg> Legs
		{
			get { return _Legs; }
			set { _Legs = value; }
		}
		/// <summary>
		/// Required. The array of locations that indicates the path of the 
		/// overview polyline.
		/// </summary>
		public List<LatLng> OverviewPath
		{
			get { return _OverviewPath; }
			set { _OverviewPath = value; }
		}
		/// <summary>
		/// Required. This object represents an encoded version of the 
		/// overview path of the route.
		/// </summary>
		public string OverviewPolyline
		{
			get { return _OverviewPolyline; }
			set { _OverviewPolyline = value; }
		}
		/// <summary>
		/// Optional. Contains a short textual description for the route, 
		/// suitable for naming and disambiguating the route from the 
		/// alternatives.
		/// </summary>
		public string Summary
		{
			get { return _Summary; }
			set { _Summary = value; }
		}
		/// <summary>
		/// Optional. An array of warnings to be displayed when showing 
		/// these directions. You must handle and display these warnings 
		/// yourself.
		/// </summary>
		public List<string> Warnings
		{
			get { return _Warnings; }
			set { _Warnings = value; }
		}
		/// <summary>
		/// Optional. If optimize_waypoints is set to true, this field will contain 
		/// the re-ordered permutation of the input waypoints.
		/// </summary>
		public List<int> WaypointOrder
		{
			get { return _WaypointOrder; }
			set { _WaypointOrder = value; }
		}
		/// <summary>
		/// Optional. The total fare (that is, the total ticket costs) on this route. 
		/// This property is only returned for transit requests and only for 
		/// certain routes in areas where this information is available.
		/// </summary>
		public TransitFare Fare
		{
			get { return _Fare; }
			set { _Fare = value; }
		}

		/// <summary>
		/// Stores the given references as they are; the lists are not copied, so later changes by
		/// the caller show through these properties.
		/// </summary>
		public DirectionsRoute(LatLngBounds bounds, string copyrights, List<DirectionsLeg> legs, List<LatLng> overviewPath,
			string overviewPolyline, string summary, List<string> warnings, List<int> waypointOrder, TransitFare fare)
		{
			Bounds = bounds;
			Copyrights = copyrights;
			Legs = legs;
			OverviewPath = overviewPath;
			OverviewPolyline = overviewPolyline;
			Summary = summary;
			Warnings = warnings;
			WaypointOrder = waypointOrder;
			Fare = fare;
		}

		/// <summary>
		/// Rebuilds a route from the serialised text the map page returns; tabs is the nesting
		/// depth used to split this level's fields.
		/// </summary>
		internal DirectionsRoute(string data, uint tabs)
		{
			// The separator for this nesting level is built from the tab count, so the same count
			// must be passed down consistently or fields will split at the wrong level.
			string separator = Misc.Utility.GetTabs(tabs);
			string[] parts = Misc.Serialiser.Deserialise(data, separator);

			// Each field is optional in the text: a NULL_VALUE entry leaves the member null rather
			// than empty, so callers must null-check every list and object.
			if (parts[Misc.Serialiser.INDEX_BOUNDS] != Misc.Serialiser.NULL_VALUE)
			{
				_Bounds = new LatLngBounds(parts[Misc.Serialiser.INDEX_BOUNDS]);
			}
			else
			{
				_Bounds = null;
			}
			if (parts[Misc.Serialiser.INDEX_COPYRIGHTS] != Misc.Serialiser.NULL_VALUE)
			{
				// Text fields arrive quoted and are stored without the surrounding quotes.
				_Copyrights = Misc.Utility.TrimQuotes(parts[Misc.Serialiser.INDEX_COPYRIGHTS]);
			}
			else
			{
				_Copyrights = null;
			}
			if (parts[Misc.Serialiser.INDEX_LEGS] != Misc.Serialiser.NULL_VALUE)
			{
				_Legs = new List<DirectionsLeg>();
				// Legs are nested objects, so they are parsed one tab level deeper; the overview
				// path and waypoint order below are flat values and take no tab depth.
				Misc.Utility.PopulateList<DirectionsLeg>(_Legs, parts[Misc.Serialiser.INDEX_LEGS], tabs + Misc.Serialiser.INC_TABS);
			}
			else
			{
				_Legs = null;
			}
			if (parts[Misc.Serialiser.INDEX_OVERVIEW_PATH] != Misc.Serialiser.NULL_VALUE)
			{
				_OverviewPath = new List<LatLng>();
				Misc.Utility.PopulateList<LatLng>(_OverviewPath, parts[Misc.Serialiser.INDEX_OVERVIEW_PATH]);
			}
			else
			{
				_OverviewPath = null;
			}
			if (parts[Misc.Serialiser.INDEX_OVERVIEW_POLYLINE] != Misc.Serialiser.NULL_VALUE)
			{
				_OverviewPolyline = Misc.Utility.TrimQuotes(parts[Misc.Serialiser.INDEX_OVERVIEW_POLYLINE]);
			}
			else
			{
				_OverviewPolyline = null;
			}
			if (parts[Misc.Serialiser.INDEX_SUMMARY] != Misc.Serialiser.NULL_VALUE)
			{
				_Summary = Misc.Utility.TrimQuotes(parts[Misc.Serialiser.INDEX_SUMMARY]);
			}
			else
			{
				_Summary = null;
			}
			if (parts[Misc.Serialiser.INDEX_WARNINGS] != Misc.Serialiser.NULL_VALUE)
			{
				_Warnings = new List<string>();
				// Warnings are parsed one tab level deeper, like the other nested lists.
				Misc.Utility.PopulateList<string>(_Warnings, parts[Misc.Serialiser.INDEX_WARNINGS], tabs + Misc.Serialiser.INC_TABS);
			}
			else
			{
				_Warnings = null;
			}
			if (parts[Misc.Serialiser.INDEX_WAYPOINT_ORDER] != Misc.Serialiser.NULL_VALUE)
			{
				_WaypointOrder = new List<int>();
				Misc.Utility.PopulateList<int>(_WaypointOrder, parts[Misc.Serialiser.INDEX_WAYPOINT_ORDER]);
			}
			else
			{
				_WaypointOrder = null;
			}
			if (parts[Misc.Serialiser.INDEX_FARE] != Misc.Serialiser.NULL_VALUE)
			{
				// The fare is a nested object and is parsed one tab level deeper.
				_Fare = new TransitFare(parts[Misc.Serialiser.INDEX_FARE], tabs + Misc.Serialiser.INC_TABS);
			}
			else
			{
				_Fare = null;
			}
		}

		/// <summary>
		/// Empties each list before dropping it, so any caller still holding a list reference sees
		/// it emptied too; afterwards every list property is null, not empty.
		/// </summary>
		public void Clear()
		{
			if (_Legs != null)
			{
				_Legs.Clear();
				_Legs = null;
			}
			if (_OverviewPath != null)
			{
				_OverviewPath.Clear();
				_OverviewPath = null;
			}
			if (_Warnings != null)
			{
				_Warnings.Clear();
				_Warnings = null;
			}
			if (_WaypointOrder != null)
			{
				_WaypointOrder.Clear();
				_WaypointOrder = null;
			}
		}
	}
}
