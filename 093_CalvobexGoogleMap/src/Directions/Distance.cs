
namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Represents a distance.
    /// </summary>
    public class Distance
    {
        private string _text;
        private int? _value;
        /// <summary>
        /// Contains the human-readable distance.
        /// </summary>
        public string Text
        {
            get { return _text; }
            set { _text = value; }
        }

        /// <summary>
        /// Contains the distance in meters.
        /// </summary>
        public int? Value
        {
            get { return _value; }
            set { _value = value; }
        }
        /// <summary>
        /// Initialize a new instance of Distance class.
        /// </summary>
        /// <param name="text"></param>
        /// <param name="value"></param>
        public Distance(string text, int? value)
        {
            Text = text;
            Value = value;
        }

        /// <summary>
        /// Reads the text from slot 0 and the metre value from slot 2. A missing slot leaves that
        /// property null.
        /// </summary>
        internal Distance(string json, uint level)
        {
            string separator = DecodingUtilities.GetNextContext(level);
            var r = DecodingUtilities.GetContextValues(json, separator);

            if (r[0] != DecodingUtilities.DataNotAvailable)
                Text = DecodingUtilities.DecodeString(r[0]);
            else
                Text = null;
            if (r[2] != DecodingUtilities.DataNotAvailable)
                Value = (int)DecodingUtilities.DecodeDouble(r[2]);
            else Value = null;
        }
    }
}
