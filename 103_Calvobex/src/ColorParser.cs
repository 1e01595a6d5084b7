/*
 * One fixed marker string maps to the default color; any other text is parsed as hex.
 */
using Calvobex.GoogleMap.DisplaySettings;

internal class ColorParser
{
	internal static CalvobexColor Resolve(string text)
	{
		CalvobexColor result = ((!(text == ((char)255 + "ऍ"))) ? ColorHexConverter.FromHexString(text) : default(CalvobexColor));
		return result;
	}
}
