/*
 * Holds the stroke and fill appearance of a rectangle feature on top of the shared DisplaySettings
 * base. The opacity and weight setters do not reject bad input: they swap any out-of-range value
 * for a default from ValueProvider. CopyFrom, Equals and GetHashCode each call the base first and
 * then handle the same five properties, so copying, equality and hashing stay consistent.
 */
using System.Diagnostics;
using System.Xml.Serialization;
using Calvobex.GoogleMap.Features;

namespace Calvobex.GoogleMap.DisplaySettings
{
	public class RectangleDisplaySettings : DisplaySettings
	{
		private double strokeOpacity;

		private int strokeWeight;

		private double fillOpacity;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private CalvobexColor strokeColor;

		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private CalvobexColor fillColor;

		public CalvobexColor StrokeColor
		{
			get
			{
				return strokeColor;
			}
			set
			{
				strokeColor = value;
			}
		}

		public double StrokeOpacity
		{
			get
			{
				return strokeOpacity;
			}
			set
			{
				// A value outside iqr(4)..iqr(2), even one that is too low, is stored as iqr(2)
				// rather than moved to the nearer bound.
				if (value < ValueProvider.iqr(4) || value > ValueProvider.iqr(2))
				{
					strokeOpacity = ValueProvider.iqr(2);
				}
				else
				{
					strokeOpacity = value;
				}
			}
		}

		public int StrokeWeight
		{
			get
			{
				return strokeWeight;
			}
			set
			{
				// Outside hyq(0)..hyq(11), the weight falls back to hyq(4), which is also the
				// constructor's starting value.
				if (value < ValueProvider.hyq(0) || value > ValueProvider.hyq(11))
				{
					strokeWeight = ValueProvider.hyq(4);
				}
				else
				{
					strokeWeight = value;
				}
			}
		}

		public CalvobexColor FillColor
		{
			get
			{
				return fillColor;
			}
			set
			{
				fillColor = value;
			}
		}

		public double FillOpacity
		{
			get
			{
				return fillOpacity;
			}
			set
			{
				// The bounds match stroke opacity, but the fallback is iqr(8), the fill default
				// set by the constructor.
				if (value < ValueProvider.iqr(4) || value > ValueProvider.iqr(2))
				{
					fillOpacity = ValueProvider.iqr(8);
				}
				else
				{
					fillOpacity = value;
				}
			}
		}

		public RectangleDisplaySettings()
			: base((FeatureTypeOption)ValueProvider.hyq(4))
		{
			StrokeColor = CalvobexColor.LightCyan;
			// The opacity and weight fields are written directly, so the setters' range checks are
			// skipped here.
			strokeOpacity = ValueProvider.iqr(2);
			strokeWeight = ValueProvider.hyq(4);
			FillColor = CalvobexColor.LightCyan;
			fillOpacity = ValueProvider.iqr(8);
		}

		public override bool CopyFrom(DisplaySettings displaySettings)
		{
			RectangleDisplaySettings rectangleDisplaySettings = displaySettings as RectangleDisplaySettings;
			if (rectangleDisplaySettings == null)
			{
				return false;
			}
			// The type check comes first, so a wrong type leaves this object unchanged, and a
			// failed base copy leaves every rectangle field unchanged.
			if (!base.CopyFrom(displaySettings))
			{
				return false;
			}
			// Assigning through the properties runs the range checks again on the copied values.
			StrokeColor = rectangleDisplaySettings.StrokeColor;
			StrokeOpacity = rectangleDisplaySettings.StrokeOpacity;
			StrokeWeight = rectangleDisplaySettings.StrokeWeight;
			FillColor = rectangleDisplaySettings.FillColor;
			FillOpacity = rectangleDisplaySettings.FillOpacity;
			return true;
		}

		public override bool Equals(object obj)
		{
			RectangleDisplaySettings rectangleDisplaySettings = obj as RectangleDisplaySettings;
			if (rectangleDisplaySettings == null)
			{
				return false;
			}
			if (!base.Equals(obj))
			{
				return false;
			}
			CalvobexColor calvobexColor = StrokeColor;
			// Opacities are doubles compared with ==, so they must match exactly.
			if (calvobexColor.Equals((object)rectangleDisplaySettings.StrokeColor) && StrokeOpacity == rectangleDisplaySettings.StrokeOpacity && StrokeWeight == rectangleDisplaySettings.StrokeWeight)
			{
				calvobexColor = FillColor;
				if (calvobexColor.Equals((object)rectangleDisplaySettings.FillColor))
				{
					return FillOpacity == rectangleDisplaySettings.FillOpacity;
				}
			}
			return false;
		}

		public override int GetHashCode()
		{
			// The hash XORs each field that Equals compares, so equal objects get equal hashes.
			int num = base.GetHashCode();
			CalvobexColor calvobexColor = StrokeColor;
			int num5 = num ^ calvobexColor.GetHashCode();
			double num3 = StrokeOpacity;
			int num6 = num5 ^ num3.GetHashCode();
			int num2 = StrokeWeight;
			int num7 = num6 ^ num2.GetHashCode();
			calvobexColor = FillColor;
			int num8 = num7 ^ calvobexColor.GetHashCode();
			num3 = FillOpacity;
			return num8 ^ num3.GetHashCode();
		}
	}
}
