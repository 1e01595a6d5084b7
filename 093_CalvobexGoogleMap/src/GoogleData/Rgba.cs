using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.DisplaySettings;

namespace Calvobex.GoogleMap.GoogleData
{
    /// <summary>
    /// Object for the Google Rgba data.
    /// </summary>
    public class Rgba
    {
        /// <summary>
        /// Backing field for A. It is written only by the setter, after the range check has passed.
        /// </summary>
        private double a;

        /// <summary>
        /// Creates a new instance of the Rgba.
        /// </summary>
        public Rgba()
        {
            this.R = 255;
            this.G = 255;
            this.B = 255;
            // The default is opaque white: every channel is at 255 and the opacity is at its upper
            // limit.
            this.A = FeatureDisplaySettings.OpacityMax;
        }

        /// <summary>
        /// Creates a new instance of the Rgba.
        /// </summary>
        /// <param name="r">Build color's red param.</param>
        /// <param name="g">Build color's green param.</param>
        /// <param name="b">Build color's blue param.</param>
        /// <param name="a">Build color's alpha param.</param>
        public Rgba(byte r, byte g, byte b, double a)
        {
            this.R = r;
            this.G = g;
            this.B = b;
            // A goes through the range-checked setter, so an opacity outside the limits makes the
            // constructor throw.
            this.A = a;
        }

        /// <summary>
        /// Creates a new instance of the Rgba by copying params from passed in Rgba.
        /// </summary>
        /// <param name="rgba">Build color based on provided Rgba.</param>
        public Rgba(Rgba rgba)
        {
            this.R = rgba.R;
            this.G = rgba.G;
            this.B = rgba.B;
            // This copies field by field, so the new instance shares no state with the source.
            this.A = rgba.A;
        }

        /// <summary>
        /// Red param the Rgba.
        /// </summary>
        public byte R { get; set; }

        /// <summary>
        /// Green param the Rgba.
        /// </summary>
        public byte G { get; set; }

        /// <summary>
        /// Blue param the Rgba.
        /// </summary>
        public byte B { get; set; }

        /// <summary>
        /// Alpha param the Rgba.
        /// </summary>
        /// <exception cref="DataNotSupportedException">Invalid alpha data.</exception>
        public double A
        {
            get
            {
                return this.a;
            }
            set
            {
                // Both limits are inclusive. NaN fails both comparisons, so it passes this check.
                if (value < FeatureDisplaySettings.OpacityMin || 
                    value > FeatureDisplaySettings.OpacityMax)
                {
                    var newMessage = FeatureDisplaySettings.OpacityName + 
                        GoogleMapConstants.String.InvalidValue;
                    throw new DataNotSupportedException(newMessage);
                }
                // The field changes only after validation, so a rejected value leaves the previous
                // opacity in place.
                this.a = value;
            }
        }

        /// <summary>
        /// Copies data from another color.
        /// </summary>
        /// <param name="obj">Copy data from this color.</param>
        public void CopyFrom(object obj)
        {
            Rgba copy = obj as Rgba;
            this.R = copy.R;
            this.G = copy.G;
            this.B = copy.B;
            // Assigning A last means a rejected opacity throws only after R, G and B have already
            // been overwritten.
            this.A = copy.A;
        }

        /// <summary>
        /// Determine whether the target object equal to this one.
        /// </summary>
        /// <param name="obj">The target object.</param>
        /// <returns>True for same, false for different.</returns>
        public override bool Equals(object obj)
        {
            Rgba rgba = obj as Rgba;
            if (rgba == null)
            {
                return false;
            }
            // Opacity is compared with exact double equality, so values that differ only by
            // rounding are not equal.
            if (rgba.R == this.R && 
                rgba.G == this.G && 
                rgba.B == this.B && 
                rgba.A == this.A)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the hashcode of this instance.
        /// </summary>
        public override int GetHashCode()
        {
            // Equal instances produce the same text, so their hash codes agree with Equals.
            // Changing a channel after the instance is stored in a hashed collection changes its
            // hash.
            return this.ToString().GetHashCode();

        }

        /// <summary>
        /// Returns a string representation for the rgba.
        /// </summary>
        /// <returns>The rgba string.</returns>
        public override string ToString()
        {
            return this.ToRgba();
        }

        internal string ToRgba()
        {
            // The channels are joined by the comma and space constant. For example, R=255, G=0,
            // B=0 and A=1 produce the numbers "255, 0, 0, 1" between the start and end constants.
            return GoogleMapConstants.String.RgbaStart + this.R + 
                GoogleMapConstants.String.CommaAndSpace + this.G +
                GoogleMapConstants.String.CommaAndSpace + this.B + 
                GoogleMapConstants.String.CommaAndSpace + this.A +
                GoogleMapConstants.String.RgbaEnd;
        }
    }
}
