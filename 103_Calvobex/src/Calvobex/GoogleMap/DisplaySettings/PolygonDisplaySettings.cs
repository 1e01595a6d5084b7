/*
 * Holds the look of a polygon on the map, which is its stroke colour, weight and opacity plus its
 * fill colour and opacity, on top of a base DisplaySettings built for the polygon feature type.
 * The opacity setters accept only 0.0 to 1.0 and the weight setter only non-negative values;
 * anything else throws ArgumentOutOfRangeException. The constructor assigns its defaults through
 * these same setters.
 */
namespace Calvobex.GoogleMap.DisplaySettings
{
    using System;
    using System.Diagnostics;

    /// <summary>
    /// 面の見た目を設定するためのクラスです。
    /// </summary>
    public class PolygonDisplaySettings : DisplaySettings
    {
        #region フィールド

        private double strokeOpacity;
        private int strokeWeight;
        private double fillOpacity;

        /// <summary>
        /// The two colour fields are hidden from the debugger's variable view; their values are
        /// still visible through the StrokeColor and FillColor properties.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private CalvobexColor strokeColor;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private CalvobexColor fillColor;

        #endregion
        #region プロパティ

        /// <summary>
        /// ストローク色を設定します。
        /// </summary>
        public CalvobexColor StrokeColor
        {
            get { return this.strokeColor; }
            set { this.strokeColor = value; }
        }

        /// <summary>
        /// ストローク透明度を 0.0 から 1.0 の範囲で設定します。
        /// </summary>
        public double StrokeOpacity
        {
            get
            {
                return this.strokeOpacity;
            }
            set
            {
                // Both bounds are inclusive, so 0.0 and 1.0 are stored while -0.1 or 1.01 throw.
                if (value < 0 || 1 < value)
                {
                    throw new ArgumentOutOfRangeException(nameof(value), $"{nameof(value)} には 0.0 から 1.0 の間の値だけ設定できます。");
                }

                this.strokeOpacity = value;
            }
        }

        /// <summary>
        /// ストロークの太さを設定します。
        /// </summary>
        public int StrokeWeight
        {
            get
            {
                return this.strokeWeight;
            }
            set
            {
                // Zero is accepted here; only a negative weight throws.
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException(nameof(value), $"{nameof(value)} には 0 以上の値だけ設定できます。");
                }

                this.strokeWeight = value;
            }
        }

        /// <summary>
        /// 塗りつぶしの色を設定します。
        /// </summary>
        public CalvobexColor FillColor
        {
            get { return this.fillColor; }
            set { this.fillColor = value; }
        }

        /// <summary>
        /// 塗りつぶしの透明度を 0.0 から 1.0 の範囲で設定します。
        /// </summary>
        public double FillOpacity
        {
            get
            {
                return this.fillOpacity;
            }
            set
            {
                // This uses the same inclusive 0.0 to 1.0 range as StrokeOpacity, checked
                // separately for the fill.
                if (value < 0 || 1 < value)
                {
                    throw new ArgumentOutOfRangeException(nameof(value), $"{nameof(value)} には 0.0 から 1.0 の間の値だけ設定できます。");
                }

                this.fillOpacity = value;
            }
        }

        #endregion
        #region コンストラクタ

        /// <summary>
        /// The defaults are a red stroke of weight 2 at opacity 0.8 and a red fill at opacity 0.35.
        /// Each one goes through its property setter, so the range checks also run during
        /// construction.
        /// </summary>
        public PolygonDisplaySettings()
            : base(Features.FeatureTypeOption.Polygon)
        {
            this.StrokeColor = CalvobexColor.Red;
            this.StrokeWeight = 2;
            this.StrokeOpacity = 0.8;
            this.FillColor = CalvobexColor.Red;
            this.FillOpacity = 0.35;
        }

        #endregion
    }
}
