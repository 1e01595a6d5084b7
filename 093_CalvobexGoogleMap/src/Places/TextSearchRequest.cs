/*
 * Abstract base for text place searches that holds the query plus optional region and type, and
 * passes the preferred culture on to PlaceRequest. Region and Type start as null for the caller to
 * set later. The bounds request inherits Validate from here, while the location-radius request
 * overrides both Validate and ToScriptObject.
 */
using Calvobex.GoogleMap.Cultures;

namespace Calvobex.GoogleMap.Places
{
    public abstract class TextSearchRequest : PlaceRequest
    {
        private string query;

        private string region;

        private string type;

        public string Query
        {
            get => (string)ojgsz.clpts(5579888, null, this, null);
            set => ojgsz.clpts(5579862, null, this, new object[] { value });
        }

        public string Region
        {
            get => (string)ojgsz.clpts(5579849, null, this, null);
            set => ojgsz.clpts(5579823, null, this, new object[] { value });
        }

        public string Type
        {
            get => (string)ojgsz.clpts(5579790, null, this, null);
            set => ojgsz.clpts(5585892, null, this, new object[] { value });
        }

        /// <summary>
        /// The query is stored as given, and Region and Type are set to null so that unset filters
        /// read as null.
        /// </summary>
        public TextSearchRequest(string query, ECultureType? preferredCultureInResults)
          : base(preferredCultureInResults)
        {
            this.Query = query;
            this.Region = null;
            this.Type = null;
        }

        /// <summary>
        /// TextSearchFromBoundsRequest uses this check unchanged, while
        /// TextSearchFromLocationRadiusRequest replaces it without calling base.
        /// </summary>
        public override void Validate()
        {
            ojgsz.clpts(5585863, null, this, null);
        }

        /// <summary>
        /// Passes the nesting level to ojgsz.clpts in a one-element array, in the same way as the
        /// derived overrides.
        /// </summary>
        internal override string ToScriptObject(uint level) =>
          (string)ojgsz.clpts(5585794, null, this, new object[] { level });
    }
}
