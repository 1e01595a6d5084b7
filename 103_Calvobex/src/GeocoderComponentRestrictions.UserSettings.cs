using System;
using Calvobex.GoogleMap.Geocoding;

internal class ComponentRestrictionsConverter
{

    private enum ItemOption
    {
        AdministrativeArea,
        Country,
        Locality,
        PostalCode,
        Route
    }
    private static readonly int OptionsLength = Enum.GetValues(typeof(ItemOption)).Length;


    /// <summary>
    /// Converts the restrictions into parts.
    /// </summary>
    /// <param name="Salt">Segment index selecting the separator between the parts.</param>
    /// <returns>Returns the parts as a single string value.</returns>
    internal static string FormatRestrictions(int Salt, GeocoderComponentRestrictions Vector)
    {
        string Bus;
        string str = String.Empty;
        if (Vector == null)
            str = StringLookup.hyy("", 62083);
        else
        {
            var builder = new System.Text.StringBuilder();
            Bus = SegmentHelper.GetSegment(Salt);
            builder.Append(SegmentHelper.DefaultIfEmpty(Vector.AdministrativeArea));
            builder.Append(Bus);
            builder.Append(SegmentHelper.DefaultIfEmpty(Vector.Country));
            builder.Append(Bus);
            builder.Append(SegmentHelper.DefaultIfEmpty(Vector.Locality));
            builder.Append(Bus);
            builder.Append(SegmentHelper.DefaultIfEmpty(Vector.PostalCode));
            builder.Append(Bus);
            builder.Append(SegmentHelper.DefaultIfEmpty(Vector.Route));
            str = builder.ToString();
        }
        return str;
    }

    /// <summary>
    /// Converts an encoded string into an instance of the restrictions.
    /// </summary>
    /// <param name="Salt">Segment index selecting the separator between the parts.</param>
    /// <param name="Item">The encoded string value to process.</param>
    /// <returns>Returns the restrictions, or null when the value does not hold all parts.</returns>
    internal static GeocoderComponentRestrictions ParseRestrictions(int Salt, string Item)
    {
        GeocoderComponentRestrictions china = null;
        if (!Item.Equals(StringLookup.hyy("", 61788)))
        {
            string[] strArray = SegmentHelper.SplitBySegment(Salt, Item);
            if (!((strArray == null) || (strArray.Length != OptionsLength)))
            {
                china = new GeocoderComponentRestrictions
                {
                    AdministrativeArea = SegmentHelper.NullIfPlaceholder(strArray[0]),
                    Country = SegmentHelper.NullIfPlaceholder(strArray[1]),
                    Locality = SegmentHelper.NullIfPlaceholder(strArray[2]),
                    PostalCode = SegmentHelper.NullIfPlaceholder(strArray[3]),
                    Route = SegmentHelper.NullIfPlaceholder(strArray[4])
                };
            }
        }
        return china;
    }
}
