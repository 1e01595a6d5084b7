/*
 * Abstract base for marker settings that carry a text label. It adds a font family, size, style
 * and color, defaulting to sans-serif, size 20, regular and blue. CopyFrom first checks the source
 * type, then copies the base values, then copies the text values through their setters, so the
 * same validation applies.
 */
using System.Drawing;
using Calvobex.GoogleMap.Features;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
	public abstract class TextableMarkerDisplaySettings : MarkerDisplaySettings
	{
        private string _TextFontFamily;
        private int _TextFontSize;
        private FontStyle _TextFontStyle;
        private CalvobexColor _TextColor;

        #region public properies

        public string TextFontFamily
        {
            get => _TextFontFamily;
			// Null or empty input is ignored and the previous family is kept, so the field, seeded
			// in the constructor, never becomes null.
			set => _TextFontFamily = string.IsNullOrEmpty(value) ? _TextFontFamily : value;
        }

        public int TextFontSize
        {
            get => _TextFontSize;
			// For example, 150 lies outside 12 to 145 and is stored as 20.
			set => _TextFontSize = value is >= 12 and <= 145 ? value : 20;
        }

        public FontStyle TextFontStyle
        {
            get => _TextFontStyle;
			set => _TextFontStyle = value;
        }

        public CalvobexColor TextColor
        {
            get => _TextColor;
			set => _TextColor = value;
        }

        #endregion public properies

        #region public constructor

        protected TextableMarkerDisplaySettings(FeatureTypeOption featureType, CalvobexColor fillColor) : 
            base(featureType, fillColor)
		{
            _TextFontFamily = FontFamily.GenericSansSerif.Name;
            _TextFontSize = 20;
            TextFontStyle = FontStyle.Regular;
            TextColor = CalvobexColor.Blue;
        }

        #endregion public constructor

        #region public members

        public override bool CopyFrom(DisplaySettings obj)
		{
			if (!(obj is TextableMarkerDisplaySettings other))
				{
					return false;
				}
            if (!(base.CopyFrom(obj)))
                {
                    return false;
                }
            TextFontFamily = other.TextFontFamily;
            TextColor = other.TextColor;
			TextFontSize = other.TextFontSize;
            TextFontStyle = other.TextFontStyle;
            return true;
		}

		/// <summary>
		/// XOR mixes the text values into the base hash. TextFontFamily cannot be null here.
		/// </summary>
		public override int GetHashCode()
			=> base.GetHashCode()
			^ TextFontFamily.GetHashCode()
            ^ TextFontSize.GetHashCode()
            ^ TextFontStyle.GetHashCode()
			^ TextColor.GetHashCode();

		#endregion public members
	}
}
