
namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Represents a duration of some sort.
    /// </summary>
    public class Duration
    {
        private string _text;
        private int? _value;

        /// <summary>
        /// Gets or sets a human readable duration.
        /// </summary>
        public string Text
        {
            get { return _text; }
            set { _text = value; }
        }
        /// <summary>
        /// Get or sets the duration in seconds.
        /// </summary>
        public int? Value
        {
            get { return _value; }
            set { _value = value; }
        }
        /// <summary>
        /// Initialize a new instance of Duration class.
        /// </summary>
        /// <param name="text">Sets <see cref="Text"/> property.</param>
        /// <param name="value">Sets <see cref="Value"/> property.</param>
        public Duration(string text, int? value)
        {
            Text = text;
            Value = value;
        }

        /// <summary>
        /// Reads the text from slot 0 and the seconds from slot 2. A missing slot leaves that
        /// property null.
        /// </summary>
        internal Duration(string json, uint level)
        {
            string separator = DecodingUtilities.GetNextContext(level);
            var r = DecodingUtilities.GetContextValues(json, separator);
            if (r[0] != DecodingUtilities.DataNotAvailable)
                Text = DecodingUtilities.DecodeString(r[0]);
            else
                Text = null;
            if (r[2] != DecodingUtilities.DataNotAvailable)
                Value = (int)DecodingUtilities.DecodeDouble(r[2]);
            else
                Value = null;
        }
    }
}
