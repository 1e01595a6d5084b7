/*
 * Lists the category colors as named integers, from categoryColorNone at 0 to
 * categoryColorDarkMaroon at 25, with no gaps.
 */
namespace Calvario.OutlookConnector.Contract.Models
{
    public enum CategoryColor
    {
        categoryColorNone = 0,
        categoryColorRed = 1,
        categoryColorOrange = 2,
        categoryColorPeach = 3,
        categoryColorYellow = 4,
        categoryColorGreen = 5,
        categoryColorTeal = 6,
        categoryColorOlive = 7,
        categoryColorBlue = 8,
        categoryColorPurple = 9,
        categoryColorMaroon = 10,
        categoryColorSteel = 11,
        categoryColorDarkSteel = 12,
        categoryColorGray = 13,
        categoryColorDarkGray = 14,
        categoryColorBlack = 15,
        /// <summary>
        /// The explicit numbers fix each name's integer value, so reordering or inserting members
        /// does not shift the values of existing ones.
        /// </summary>
        categoryColorDarkOrange = 16,
        categoryColorDarkRed = 17,
        categoryColorDarkPeach = 18,
        categoryColorDarkYellow = 19,
        categoryColorDarkGreen = 20,
        categoryColorDarkTeal = 21,
        categoryColorDarkOlive = 22,
        categoryColorDarkBlue = 23,
        categoryColorDarkPurple = 24,
        categoryColorDarkMaroon = 25
    }
}
