/*
 * Holds the optional filters of a place search and builds the query fragment that appends them.
 * Every filter except Type starts unset, and only set filters are written, each as a "&name=value"
 * pair. Derived requests override the fragment to describe their search area instead.
 */
using Calvobex.GoogleMap.Cultures;
using Calvobex.GoogleMap.Exceptions;
using System;

namespace Calvobex.GoogleMap.Places
{
    /// <summary>
    /// Represents a Place search request
    /// </summary>
    public class PlaceSearchRequest : PlaceRequest
    {
        private string _keyword;
        private EPriceLevel? _minPriceLevel;
        private EPriceLevel? _maxPriceLevel;
        private bool? _openNow;
        private ERankBy? _rankBy;
        private string _type;

        public string Keyword
        {
            get { return this._keyword; }
            set
            {
     
                this._keyword = value;
            }
        }

        public EPriceLevel? MaxPriceLevel
        {
            get { return this._maxPriceLevel; }
            set
            {                
                this._maxPriceLevel = value;
            }
        }

        public EPriceLevel? MinPriceLevel
        {
            get { return this._minPriceLevel; }
            set
            {           
                this._minPriceLevel = value;
            }
        }

        public bool? OpenNow
        {
            get { return this._openNow; }
            set
            {
                
                this._openNow = value;
            }
        }

        public ERankBy? RankBy
        {
            get { return this._rankBy; }
            set
            {
                
                this._rankBy = value;
            }
        }

        public string Type
        {
            get { return this._type; }
            set
            {        

                this._type = value;
            }
        }

        #region CTOR       
        /// <summary>
        /// Type is taken from the caller and may be null; every other filter starts null so it
        /// stays out of the query until set.
        /// </summary>
        public PlaceSearchRequest(string type, ECultureType? preferredCultureInResults) :
            base(preferredCultureInResults)
        {
            Keyword = null;
            MaxPriceLevel = null;
            MinPriceLevel = null;
            OpenNow = null;
            RankBy = null;
            Type = type;        
        }
        #endregion

        public override void Validate()
        {


        }    

        internal override string GetNearbyQueryParameters(uint level)
        {
            // Type is always written, as an empty value when null; enum filters are written as
            // their underlying integer through the (int) cast. Example: Type "cafe", Keyword
            // "tea", OpenNow true and nothing else set gives "&types=cafe&keyword=tea&opennow".
            return "&types=" + this.Type +
                   (this.Keyword == null ? String.Empty : "&keyword=" + this.Keyword) + 
                   (this.MinPriceLevel == null ? String.Empty : "&minprice=" + (int) this.MinPriceLevel) +
                   (this.MaxPriceLevel == null ? String.Empty : "&maxprice=" + (int) this.MaxPriceLevel) +
                   (this.OpenNow == null || this.OpenNow == false ? String.Empty : "&opennow") +
                   (this.RankBy == null ? String.Empty : "&rankby=" + (int) this.RankBy);
        }
    }
}
