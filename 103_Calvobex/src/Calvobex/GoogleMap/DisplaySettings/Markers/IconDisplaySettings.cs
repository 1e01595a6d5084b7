/*
 * Holds the display settings for an icon marker: an image path and the font family, size, style
 * and colour of its text. The setters turn empty or out-of-range input into defaults, so the
 * string properties are never null. GetHashCode combines all of these with the base hash.
 * BuildConfigString writes the feature type and each property, in a fixed order, into one string.
 */
using System.Diagnostics;
using System.Drawing;
using System.Text;

namespace Calvobex.GoogleMap.DisplaySettings.Markers
{
    public class IconDisplaySettings : DisplaySettings
    {
        #region Private Constants
        private const string DefaultFontFamily = "MS Gothic";
        /// <summary>
        /// Literal text placed between fields in BuildConfigString, not a single character.
        /// </summary>
        private const string LinkSeparator = "SEPARATOR";
        #endregion



        #region Private Fields
        private string _iconImagePath;
        private string _textFontFamily;
        private int _textFontSize;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private FontStyle _textFontStyle;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private CalvobexColor _textColor;
        #endregion



        #region Public Properties
        /// <summary>
        /// 記号として表示させるアイコンのImageファイルへのパスです。
        /// </summary>
        public string IconImagePath
        {
            get => _iconImagePath;
            // Null and empty both become "", so callers can call string methods on IconImagePath
            // without a null check.
            set => _iconImagePath = string.IsNullOrEmpty(value) ? "" : value;
        }

        /// <summary>
        /// 記号に表示させるテキストにおけるフォント名を指定します。
        /// </summary>
        public string TextFontFamily
        {
            get => _textFontFamily;
            // Null or empty falls back to DefaultFontFamily, which is also the constructor's
            // value.
            set => _textFontFamily = string.IsNullOrEmpty(value) ? DefaultFontFamily : value;
        }

        /// <summary>
        /// 記号に表示させるテキストにおけるフォントサイズを指定します。
        /// </summary>
        public int TextFontSize
        {            
            get => _textFontSize;
            // Any size below hyq(12) or above hyq(145) is replaced with hyq(6); it is not clamped
            // to the nearer bound.
            set => _textFontSize = value < ValueProvider.hyq(12) || value > ValueProvider.hyq(145) ? ValueProvider.hyq(6) : value;
        }

        /// <summary>
        /// 記号に表示させるテキストにおけるフォントスタイルを取得または設定します。
        /// </summary>
        public FontStyle TextFontStyle
        {
            get => _textFontStyle;
            set => _textFontStyle = value;
        }

        /// <summary>
        /// 記号のテキストにおける文字色を取得または設定します。
        /// アイコン画像を利用してテキストを表示させない場合は表示されません。
        /// </summary>
        public CalvobexColor TextColor
        {
            get => _textColor;
            set => _textColor = value;
        }
        #endregion



        #region Constructors
        /// <summary>
        /// <see cref="IconDisplaySettings" /> クラスの新しいインスタンスを初期化します。
        /// </summary>
        public IconDisplaySettings() : base(Features.FeatureTypeOption.Icon)
        {
            _iconImagePath = "";
            _textFontFamily = DefaultFontFamily;
            // Assigned to the field directly, so this initial value bypasses the range check in
            // the TextFontSize setter.
            _textFontSize = ValueProvider.hyq(30);
            TextFontStyle = FontStyle.Regular;
            TextColor = CalvobexColor.Blue;
        }
        #endregion



        #region Public Methods
        public override int GetHashCode()
        {
            // The strings cannot be null here because the constructor and setters only store
            // non-null values. XOR makes the result independent of field order.
            var hashCode = base.GetHashCode() ^ IconImagePath.GetHashCode() ^ TextFontFamily.GetHashCode() ^ TextFontSize.GetHashCode() ^ TextFontStyle.GetHashCode() ^ TextColor.GetHashCode();

            return hashCode;
        }
        #endregion



        #region Internal Methods
        /// <summary>
        /// Fields are joined in a fixed order: feature type, image path, font family, font size,
        /// font style, then colour. An empty image path therefore shows up as two adjacent
        /// separators.
        /// </summary>
        internal string BuildConfigString()
        {
            var builder = new StringBuilder();

            builder.Append(ValueFormatting.ToText((int)FeatureType));
            builder.Append(LinkSeparator);
            builder.Append(IconImagePath);
            builder.Append(LinkSeparator);
            builder.Append(TextFontFamily);
            builder.Append(LinkSeparator);
            builder.Append(ValueFormatting.ToText(TextFontSize));
            builder.Append(LinkSeparator);
            // FontStyle is written as its integer flag value, so combined styles become one
            // number.
            builder.Append(ValueFormatting.ToText((int)TextFontStyle));
            builder.Append(LinkSeparator);
            builder.Append(TextColor.fvh());

            var setting = builder.ToString();

            return setting;
        }
        #endregion
    }
}
