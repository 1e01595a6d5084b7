/*
 * Holds the details of one place as get/set properties. They are filled either directly through
 * the public constructor or by parsing a delimited string through the internal constructor. The
 * internal constructor gets a separator from Tokenizer for its start index, splits the input into
 * a token array and maps tokens at fixed positions onto properties, turning Tokenizer.NULL into
 * null. Nested values are rebuilt from a single token each, either by their own constructors or by
 * Tokenizer.process, with the start index raised by two.
 */
using System;
using Calvobex.GoogleMap.Exceptions;
using System.Collections.Generic;
using Calvobex.GoogleMap.Geocodings;

namespace Calvobex.GoogleMap.Places
{
    /// <summary>
    /// Every property is a plain wrapper over a private field with no checks, so any value,
    /// including null, can be set at any time after construction.
    /// </summary>
    public class PlaceResult
    {
        private List<GeocoderAddressComponent> m_AddressComponents;

        public List<GeocoderAddressComponent> AddressComponents
        {
            get { return m_AddressComponents; }
            set { m_AddressComponents = value; }
        }
        private string m_AdrAddress;

        public string AdrAddress
        {
            get { return m_AdrAddress; }
            set { m_AdrAddress = value; }
        }
        /// <summary>
        /// Nullable, so a missing status is kept apart from every enum value; price level, rating,
        /// rating total and UTC offset use the same pattern, with null meaning the value was
        /// absent.
        /// </summary>
        private EBusinessStatus? m_BusinessStatus;

        public EBusinessStatus? BusinessStatus
        {
            get { return m_BusinessStatus; }
            set { m_BusinessStatus = value; }
        }
        private string m_FormattedAddress;

        public string FormattedAddress
        {
            get { return m_FormattedAddress; }
            set { m_FormattedAddress = value; }
        }
        private string m_FormattedPhoneNumber;

        public string FormattedPhoneNumber
        {
            get { return m_FormattedPhoneNumber; }
            set { m_FormattedPhoneNumber = value; }
        }
        private PlaceGeometry m_Geometry;

        public PlaceGeometry Geometry
        {
            get { return m_Geometry; }
            set { m_Geometry = value; }
        }
        private List<string> m_HtmlAttributions;

        public List<string> HtmlAttributions
        {
            get { return m_HtmlAttributions; }
            set { m_HtmlAttributions = value; }
        }
        private string m_Icon;

        public string Icon
        {
            get { return m_Icon; }
            set { m_Icon = value; }
        }
        private string m_IconBackgroundColor;

        public string IconBackgroundColor
        {
            get { return m_IconBackgroundColor; }
            set { m_IconBackgroundColor = value; }
        }
        private string m_IconMaskBaseUri;

        public string IconMaskBaseUri
        {
            get { return m_IconMaskBaseUri; }
            set { m_IconMaskBaseUri = value; }
        }
        private string m_InternationalPhoneNumber;

        public string InternationalPhoneNumber
        {
            get { return m_InternationalPhoneNumber; }
            set { m_InternationalPhoneNumber = value; }
        }
        private string m_Name;

        public string Name
        {
            get { return m_Name; }
            set { m_Name = value; }
        }
        private PlaceOpeningHours m_OpeningHours;

        public PlaceOpeningHours OpeningHours
        {
            get { return m_OpeningHours; }
            set { m_OpeningHours = value; }
        }
        private List<PlacePhoto> m_Photos;

        public List<PlacePhoto> Photos
        {
            get { return m_Photos; }
            set { m_Photos = value; }
        }
        private string m_PlaceId;

        public string PlaceId
        {
            get { return m_PlaceId; }
            set { m_PlaceId = value; }
        }
        private PlacePlusCode m_PlusCode;

        public PlacePlusCode PlusCode
        {
            get { return m_PlusCode; }
            set { m_PlusCode = value; }
        }
        private EPriceLevel? m_PriceLevel;

        public EPriceLevel? PriceLevel
        {
            get { return m_PriceLevel; }
            set { m_PriceLevel = value; }
        }
        private double? m_Rating;

        public double? Rating
        {
            get { return m_Rating; }
            set { m_Rating = value; }
        }
        private List<PlaceReview> m_Reviews;

        public List<PlaceReview> Reviews
        {
            get { return m_Reviews; }
            set { m_Reviews = value; }
        }
        private List<string> m_Types;

        public List<string> Types
        {
            get { return m_Types; }
            set { m_Types = value; }
        }
        private string m_Url;

        public string Url
        {
            get { return m_Url; }
            set { m_Url = value; }
        }
        /// <summary>
        /// Held as a double because the parser reads it with Tokenizer.getDouble, even though it is
        /// a total.
        /// </summary>
        private double? m_UserRatingsTotal;

        public double? UserRatingsTotal
        {
            get { return m_UserRatingsTotal; }
            set { m_UserRatingsTotal = value; }
        }
        private int? m_UtcOffsetMinutes;

        public int? UtcOffsetMinutes
        {
            get { return m_UtcOffsetMinutes; }
            set { m_UtcOffsetMinutes = value; }
        }
        private string m_Vicinity;

        public string Vicinity
        {
            get { return m_Vicinity; }
            set { m_Vicinity = value; }
        }
        private string m_Website;

        public string Website
        {
            get { return m_Website; }
            set { m_Website = value; }
        }
        /// <summary>
        /// Stores each argument as given through the setters, with no validation, and any argument
        /// may be null. The lists are kept by reference, not copied, so later changes the caller
        /// makes to them are visible through this object.
        /// </summary>
        public PlaceResult(List<GeocoderAddressComponent> addressComponents, string adrAddress, EBusinessStatus? businessStatus,string formattedAddress, string formattedPhoneNumber, PlaceGeometry geometry,List<string> htmlAttributions, string icon, string iconBackgroundColor, string iconMaskBaseUri, string internationalPhoneNumber, string name, PlaceOpeningHours openingHours, List<PlacePhoto> photos, string placeId, PlacePlusCode plusCode, EPriceLevel? priceLevel,double? rating, List<PlaceReview> reviews, List<string> types, string url, double? userRatingsTotal, int? utcOffsetMinutes, string vicinity, string website)
        {
            AddressComponents = addressComponents;
            AdrAddress = adrAddress;
            BusinessStatus = businessStatus;
            FormattedAddress = formattedAddress;
            FormattedPhoneNumber = formattedPhoneNumber;
            Geometry = geometry;
            HtmlAttributions = htmlAttributions;
            Icon = icon;
            IconBackgroundColor = iconBackgroundColor;
            IconMaskBaseUri = iconMaskBaseUri;
            InternationalPhoneNumber = internationalPhoneNumber;
            Name = name;
            OpeningHours = openingHours;
            Photos = photos;
            PlaceId = placeId;
            PlusCode = plusCode;
            PriceLevel = priceLevel;
            Rating = rating;
            Reviews = reviews;
            Types = types;
            Url = url;
            UserRatingsTotal = userRatingsTotal;
            UtcOffsetMinutes = utcOffsetMinutes;
            Vicinity = vicinity;
            Website = website;
        }
        /// <summary>
        /// Parses one place, where startIdx chooses the separator for this level. Reading index 32
        /// means the token array must hold at least 33 entries, or an IndexOutOfRangeException is
        /// thrown. Token positions follow the serialized layout, not property order: for example,
        /// Name is token 23, Website token 10 and AddressComponents token 0.
        /// </summary>
        internal PlaceResult(string json, UInt32 startIdx)
        {
            // The separator depends on startIdx, so only this level's fields are split apart here.
            // Each nested part stays whole inside one token, which is then parsed again further
            // down.
            string separator = Tokenizer.getSeparator(startIdx);
            string[] tokens = Tokenizer.tokenize(json, separator);
            // A Tokenizer.NULL token leaves the list null rather than empty. Code reading
            // AddressComponents, Photos, Reviews, Types or HtmlAttributions must therefore check
            // for null before iterating.
            if (tokens[0] == Tokenizer.NULL)
                AddressComponents= null;
            else
            {
                AddressComponents = new List<GeocoderAddressComponent>();
                // Tokenizer.process fills the new list from this one token, and the children get
                // startIdx + 2. For example, a place parsed at index 0 hands index 2 to its
                // address components, and a place at 4 hands them 6.
                Tokenizer.process(AddressComponents, tokens[0], (UInt32)(startIdx + 2));
            }
            AdrAddress = (tokens[2] == Tokenizer.NULL) ? null : Tokenizer.getString(tokens[2]);
            // The status arrives as a string and is mapped to the enum by
            // XmlConvert.EBusinessStatus. The cast to the nullable type gives both branches of the
            // conditional one common type alongside null.
            BusinessStatus = (tokens[5] == Tokenizer.NULL) ? null :
                (EBusinessStatus?)XmlConvert.EBusinessStatus(Tokenizer.getString(tokens[5]));
            FormattedAddress = (tokens[6] == Tokenizer.NULL) ? null : Tokenizer.getString(tokens[6]);
            FormattedPhoneNumber = (tokens[4] == Tokenizer.NULL) ? null : Tokenizer.getString(tokens[4]);
            // The geometry token is parsed by the PlaceGeometry constructor at the next index.
            // OpeningHours and PlusCode below are built the same way from tokens 24 and 26.
            Geometry = (tokens[15] == Tokenizer.NULL) ? null : new PlaceGeometry(tokens[15], (UInt32)(startIdx + 2));
            if (tokens[16] == Tokenizer.NULL)
                HtmlAttributions= null;
            else
            {
                HtmlAttributions = new List<string>();
                // Attribution strings come from token 16 and are filled by Tokenizer.process at
                // startIdx + 2, just like the other lists.
                Tokenizer.process(HtmlAttributions, tokens[16], (UInt32)(startIdx + 2));
            }
            Icon = (tokens[9] == Tokenizer.NULL) ? null : Tokenizer.getString(tokens[9]);
            IconBackgroundColor = (tokens[17] == Tokenizer.NULL) ? null : Tokenizer.getString(tokens[17]);
            IconMaskBaseUri = (tokens[18] == Tokenizer.NULL) ? null : Tokenizer.getString(tokens[18]);
            InternationalPhoneNumber = (tokens[19] == Tokenizer.NULL) ? null : Tokenizer.getString(tokens[19]);
            Name = (tokens[23] == Tokenizer.NULL) ? null : Tokenizer.getString(tokens[23]);
            OpeningHours= (tokens[24] == Tokenizer.NULL) ? null : new PlaceOpeningHours(tokens[24], (UInt32)(startIdx + 2));
            if (tokens[7] == Tokenizer.NULL)
                Photos = null;
            else
            {
                Photos = new List<PlacePhoto>();
                // Photos come from token 7 and are built by the same list pattern, so an empty
                // list and a null list mean different things.
                Tokenizer.process(Photos, tokens[7], (UInt32)(startIdx + 2));
            }
            PlaceId = (tokens[25] == Tokenizer.NULL) ? null : Tokenizer.getString(tokens[25]);
            PlusCode = (tokens[26] == Tokenizer.NULL) ? null : new PlacePlusCode(tokens[26], (UInt32)(startIdx + 2));
            // The integer is cast straight to EPriceLevel, so a number with no matching enum
            // member is stored as it is, without error.
            PriceLevel = (tokens[27] == Tokenizer.NULL) ? null : (EPriceLevel?)Tokenizer.getInt(tokens[27]);
            // Rating is parsed as a double from token 11. The cast to double? lets the null branch
            // and the parsed value share one type.
            Rating = (tokens[11] == Tokenizer.NULL) ? null : (double?)Tokenizer.getDouble(tokens[11]);
            if (tokens[28] == Tokenizer.NULL)
                Reviews = null;
            else
            {
                Reviews = new List<PlaceReview>();
                // Reviews and Types, from tokens 28 and 29, follow the same null-or-filled-list
                // rule as the other collections.
                Tokenizer.process(Reviews, tokens[28], (UInt32)(startIdx + 2));
            }
            if (tokens[29] == Tokenizer.NULL)
                Types= null;
            else
            {
                Types = new List<string>();
                Tokenizer.process(Types, tokens[29], (UInt32)(startIdx + 2));
            }
            Url = (tokens[30] == Tokenizer.NULL) ? null : Tokenizer.getString(tokens[30]);
            // Read with getDouble, matching the double? property type, rather than with getInt.
            UserRatingsTotal = (tokens[31] == Tokenizer.NULL) ? null : (double?)Tokenizer.getDouble(tokens[31]);
            // The offset stays in minutes exactly as read, sign included; for example, a token of
            // 330 means 5 hours 30 minutes, and a token of -300 means 5 hours the other way.
            UtcOffsetMinutes = (tokens[3] == Tokenizer.NULL) ? null : (int?)Tokenizer.getInt(tokens[3]);
            Vicinity = (tokens[32] == Tokenizer.NULL) ? null : Tokenizer.getString(tokens[32]);
            // Website is read from token 10, one of the lower positions, which again shows that
            // the token layout and property order differ.
            Website = (tokens[10] == Tokenizer.NULL) ? null : Tokenizer.getString(tokens[10]);
        }
    }
}
