/*
 * Holds a colour as three byte channels plus a fractional alpha, and converts between it and
 * System.Drawing.Color. Alpha is stored as the Color alpha byte divided by 255, and conversion
 * back multiplies by the same factor. The copy constructor and CopyFrom take all four values from
 * another Rgba.
 */
using Calvobex.GoogleMap.DisplaySettings;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Xml.Serialization;

namespace Mapping.GoogleMap.GoogleData
{
    public class Rgba : ColorBase
    {
        /// <summary>
        /// Scale between the 0–255 Color alpha byte and the stored fraction; being a double keeps
        /// the division from truncating to an integer.
        /// </summary>
        private double ca = 255.0;

        public byte Red { get; set; }
        public byte Green { get; set; }
        public byte Blue { get; set; }
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        double m_alpha;

        /// <summary>
        /// Read-only from outside; only the constructors, CopyFrom and ConvertFromColor change the
        /// stored alpha.
        /// </summary>
        public double Alpha
        {
            get
            {
                return m_alpha;
            }
        }

        public Rgba()
        {
            this.Red = (byte)ValueProvider.hyq(95);
            this.Green = (byte)ValueProvider.hyq(95);
            this.Blue = (byte)ValueProvider.hyq(95);
            this.m_alpha = ValueProvider.iqr(2);
        }

        public Rgba(byte r, byte g, byte b, double a)
        {
            this.Red = r;
            this.Green = g;
            this.Blue = b;
            this.m_alpha = a;
        }

        public Rgba(Rgba rgba)
        {
            this.Red = rgba.Red;
            this.Green = rgba.Green;
            this.Blue = rgba.Blue;
            this.m_alpha = rgba.Alpha;
        }

        public Rgba(Color color)
        {
            // Example: an alpha byte of 128 gives 128 / 255 ≈ 0.502.
            m_alpha = color.A / ca;
            Red = color.R;
            Green = color.G;
            Blue = color.B;
        }

        public void CopyFrom(object obj)
        {
            // Any argument that is not an Rgba, including null, leaves this instance unchanged.
            var copy = obj as Rgba;

            if (copy != null)
            {
                this.Red = copy.Red;
                this.Green = copy.Green;
                this.Blue = copy.Blue;
                this.m_alpha = copy.Alpha;
            }
        }

        public void ConvertFromColor(Color color)
        {
            m_alpha = color.A / ca;
            Red = color.R;
            Green = color.G;
            Blue = color.B;
        }

        public Color ConverToColor()
        {
            // The byte cast truncates rather than rounds, e.g. an Alpha of 0.5 gives 0.5 × 255 =
            // 127.5, which becomes 127.
            return Color.FromArgb((byte)(Alpha * ca), Red, Green, Blue);
        }

        public override string ToString()
        {
            StringBuilder builder = new StringBuilder();

            builder.Append("");
            builder.Append(Red);
            builder.Append("");
            builder.Append(Green);
            builder.Append("");
            builder.Append(Blue);
            builder.Append("");
            // Alpha is written with two decimals, e.g. 0.5 becomes 0.50, after the red, green and
            // blue bytes in that order.
            builder.Append(Alpha.ToString("0.00"));
            builder.Append("");
            return builder.ToString();
        }

    }

}
