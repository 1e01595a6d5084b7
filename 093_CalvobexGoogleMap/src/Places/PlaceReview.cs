/*
 * Holds one user review of a place as eight settable values. A review is built either from values
 * given directly or, internally, by splitting an encoded source string and reading each value from
 * a fixed slot. A slot equal to the empty marker becomes null. Setters store the value as given,
 * with no checks.
 */
using Calvobex.GoogleMap.Cultures;

namespace Calvobex.GoogleMap.Places
{
    /// <summary>
    /// Represents a review made by a user to a place
    /// 
    /// https://developers.google.com/places/web-service/details#review
    /// 
    /// </summary>
    public class PlaceReview
    {
        private string _authorName;
        private string _language;
        private string _profilePhotoUrl;
        private string _relativeTimeDescription;
        private string _text;
        /// <summary>
        /// Null when the review carries no time value; the parsing constructor also leaves it null
        /// for an empty slot.
        /// </summary>
        private int? _time;
        private string _authorUrl;
        private double? _rating;   
        
        public string AuthorName
        {
            get { return this._authorName; }
            set
            {     
                this._authorName = value; 
            }
        }

        public string Language
        {
            get { return this._language; }
            set
            {
                this._language = value;
            }
        }

        public string ProfilePhotoUrl
        {
            get { return this._profilePhotoUrl; }
            set
            {
                this._profilePhotoUrl = value;
            }
        }

        public string RelativeTimeDescription
        {
            get { return this._relativeTimeDescription; }
            set
            {
                this._relativeTimeDescription = value;
            }
        }

        public string Text
        {
            get { return this._text; }
            set
            {
                this._text = value;
            }
        }

        public int? Time
        {
            get { return this._time; }
            set
            {
                this._time = value;
            }
        }

        public string AuthorUrl
        {
            get { return this._authorUrl; }
            set
            {  
                this._authorUrl = value;
            }
        }

        public double? Rating
        {
            get { return this._rating; }
            set
            {       
                this._rating = value;
            }
        }
        


        #region CTOR

        /// <summary>
        /// Stores every argument as passed, nulls included, through the property setters.
        /// </summary>
        public PlaceReview(
            string authorName,
            string language,
            string profilePhotoUrl,
            string relativeTimeDescription,
            string text,
            int? time,
            string authorUrl,
            double? rating)
        {
            AuthorName = authorName;
            Language = language;
            ProfilePhotoUrl = profilePhotoUrl;
            RelativeTimeDescription = relativeTimeDescription;
            Text = text;
            Time = time;
            AuthorUrl = authorUrl;
            Rating = rating;
        }

        internal PlaceReview(string source, uint level)
        {
            // The level selects which separator is used to split source, so the same source read
            // at a different level splits differently.
            var separator = ReplyData.ReturnKeyData(level);
            // The slots read are 0, 2, 4, 5, 6, 9, 15 and 16, so source must split into at least
            // 17 parts or the indexing throws IndexOutOfRangeException; all other slots are
            // ignored.
            string[] parts = ReplyData.SplitData(source, separator);
            // Each text slot maps the empty marker to null and is otherwise decoded; slot order
            // differs from property order, e.g. Text comes from slot 4 while Language comes from
            // slot 2.
            AuthorName = parts[0] == ReplyData.EmptyData
                ? null
                : ReplyData.DecodeData(parts[0]);
            Language = parts[2] == ReplyData.EmptyData
                ? null
                : ReplyData.DecodeData(parts[2]);
            ProfilePhotoUrl = parts[5] == ReplyData.EmptyData
                ? null
                : ReplyData.DecodeData(parts[5]);
            RelativeTimeDescription = parts[6] == ReplyData.EmptyData
                ? null
                : ReplyData.DecodeData(parts[6]);
            Text = parts[4] == ReplyData.EmptyData
                ? null
                : ReplyData.DecodeData(parts[4]);
            // Numeric slots use the same marker test but are parsed instead of decoded; the cast
            // gives the conditional a nullable type so null and the parsed value share one
            // expression.
            Time = parts[15] == ReplyData.EmptyData
                ? (int?)null
                : ReplyData.ParseIntData(parts[15]);
            AuthorUrl = parts[16] == ReplyData.EmptyData
                ? null
                : ReplyData.DecodeData(parts[16]);
            // Each assignment reads only its own slot, so reordering these statements does not
            // change the result.
            Rating = parts[9] == ReplyData.EmptyData
                ? (double?)null
                : ReplyData.ParseDoubleData(parts[9]);
        }
        #endregion
    }
}
