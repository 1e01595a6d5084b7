/*
 * Converts a CalvobexColor's red, green and blue channels to text and back; FromHexString removes
 * a fixed prefix, reads three two-character hex pairs, and returns the default color if anything
 * fails.
 */
using System.Globalization;
using System.Text;
using Calvobex.GoogleMap.DisplaySettings;

internal class ColorHexConverter
{
	internal static string ToHexString(CalvobexColor color)
	{
		StringBuilder stringBuilder = new StringBuilder();
		stringBuilder.Append((char)255 + "ल");
		stringBuilder.Append(color.R.ToString((char)2 + "≒вर"));
		stringBuilder.Append(color.G.ToString((char)2 + "≒вर"));
		stringBuilder.Append(color.B.ToString((char)2 + "≒вर"));
		return stringBuilder.ToString();
	}

	internal static string ToRgbString(CalvobexColor color)
	{
		// X2 writes each channel as two uppercase hex digits, e.g. R=255, G=0, B=16 gives FF0010.
		string red = color.R.ToString("X2");
		string green = color.G.ToString("X2");
		string blue = color.B.ToString("X2");
		return red + green + blue;
	}

	internal static CalvobexColor FromHexString(string hex)
	{
		try
		{
			string text = hex.Replace((char)255 + "ऊ", "");
			string red = text.Substring(0, 2);
			string green = text.Substring(2, 2);
			string blue = text.Substring(4, 2);
			return CalvobexColor.FromArgb(byte.Parse(red, NumberStyles.HexNumber), byte.Parse(green, NumberStyles.HexNumber), byte.Parse(blue, NumberStyles.HexNumber));
		}
		catch
		{
			// Null input, fewer than six characters after removal, or non-hex pairs all end here
			// and return the default color instead of throwing.
			CalvobexColor calvobexColor = default(CalvobexColor);
			return calvobexColor;
		}
	}
}
