using System;
using Calvobex.GoogleMap.Exceptions;

namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Represents the time of an event, the time is specified both
    /// as a <see cref="DateTime"/> object and a string in a human
    /// readable format. In addition, the time zone is specified.
    /// </summary>
    public class Time
    {
        private string _text;
        private string _timeZone;
        private DateTime? _value;

        /// <summary>
        /// Contains the human-readable time.
        /// </summary>
        public string Text
        {
            get { return _text; }
            set { _text = value; }
        }
        /// <summary>
        /// Contains the time zone of this time, expressed as the
        /// name of the time zone defined by the CLDR.
        /// </summary>
        public string TimeZone
        {
            get { return _timeZone; }
            set { _timeZone = value; }
        }

        /// <summary>
        /// Contains the time in <see cref="DateTime"/>. 
        /// </summary>
        public DateTime? Value
        {
            get { return _value; }
            set { _value = value; }
        }

        /// <summary>
        /// Initializes a new instance of Time class.
        /// </summary>
        /// <param name="text">Initializes <see cref="Text"/> property.</param>
        /// <param name="timeZone">Initializes <see cref="TimeZone"/> property.</param>
        /// <param name="value">Initializes <see cref="Value"/> property.</param>
        public Time(string text, string timeZone, DateTime? value)
        {
            Text = text;
            TimeZone = timeZone;
            Value = value;
        }

        /// <summary>
        /// Reads the text from slot 0, the time zone from slot 2 and the DateTime from slot 5. A
        /// missing slot leaves that property null.
        /// </summary>
        internal Time(string json, uint level)
        {
            string separator = DecodingUtilities.GetNextContext(level);
            var r = DecodingUtilities.GetContextValues(json, separator);

            if (r[0] != DecodingUtilities.DataNotAvailable)
                Text = DecodingUtilities.DecodeString(r[0]);
            else
                Text = null;
            if (r[2] != DecodingUtilities.DataNotAvailable)
                TimeZone = DecodingUtilities.DecodeString(r[2]);
            else
                TimeZone = null;
            if (r[5] != DecodingUtilities.DataNotAvailable)
                Value = DecodingUtilities.DecodeDateTime(r[5]);
            else Value = null;
        }
    }
}
