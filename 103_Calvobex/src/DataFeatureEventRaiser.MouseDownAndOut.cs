internal partial class DataFeatureEventRaiser
{
	/// <summary>
	/// Raises the mouse-down event, then passes the first entry in Features whose HandlesMouseDown
	/// accepts the result, with its index and pointer coordinates, to IconDisplay; the break skips
	/// any later match.
	/// </summary>
	internal void RaiseDataLayerFeatureMouseDownEvent(dynamic extendedGeometry, string id, dynamic properties, double x, double y, double lat, double lng)
	{
		dynamic feature = RaiseFeatureMouseDownEvent(extendedGeometry, id, properties);
		// A null result dispatches nothing.
		if (feature != null)
		{
			for (int i = 0; i < Features.Count; i++)
			{
				if (Features[i].HandlesMouseDown(feature))
				{
					IconDisplay.Invoke(Features[i], i, x, y, lat, lng);
					break;
				}
			}
		}
	}

	/// <summary>
	/// Does the same for mouse-out, matching with HandlesMouseOut and invoking LabelDisplay.
	/// </summary>
	internal void RaiseDataLayerFeatureMouseOutEvent(dynamic extendedGeometry, string id, dynamic properties, double x, double y, double lat, double lng)
	{
		dynamic feature = RaiseFeatureMouseOutEvent(extendedGeometry, id, properties);
		if (feature != null)
		{
			for (int i = 0; i < Features.Count; i++)
			{
				if (Features[i].HandlesMouseOut(feature))
				{
					LabelDisplay.Invoke(Features[i], i, x, y, lat, lng);
					break;
				}
			}
		}
	}
}
