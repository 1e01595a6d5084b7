/*
 * Renders a marker size option as the decimal text of its underlying integer value, not its name.
 */
using Calvobex.GoogleMap.DisplaySettings.Markers;

internal static class MarkerSizeExtensions
{
	#region internal Methods

	internal static string ToSizeText(this MarkerSizeOption size)
	{
		string ret = null;
		int p = (int)size;

		ret = p.ToString();

		return ret;
	}
	#endregion internal Methods
}
