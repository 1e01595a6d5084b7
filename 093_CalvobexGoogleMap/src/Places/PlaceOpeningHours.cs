/*
 * Holds a place's opening hours as a list of periods, a list of weekday texts and an optional
 * open-now flag. It is built either from values or by parsing a delimited member string. The
 * parsing constructor splits the string with the delimiter for its level and passes each nested
 * list to ReplyConvert.ReadArray at level + 2. The period and time types parse their own slots the
 * same way, each one two levels deeper.
 */
using System.Collections.Generic;

namespace Calvobex.GoogleMap.Places
{
    public class PlaceOpeningHours
    {
        private List<PlaceOpeningHoursPeriod> _periods;
        private List<string> _weekdayTexts;
        /// <summary>
        /// Null means the reply held no value, which is distinct from false.
        /// </summary>
        private bool? _isOpenNow;

        public List<PlaceOpeningHoursPeriod> Periods
        {
            get { return _periods; }
            set { _periods = value; }
        }

        public List<string> WeekdayTexts
        {
            get { return _weekdayTexts; }
            set { _weekdayTexts = value; }
        }

        public bool? IsOpenNow
        {
            get { return _isOpenNow; }
            set { _isOpenNow = value; }
        }

        public PlaceOpeningHours(List<PlaceOpeningHoursPeriod> periods, List<string> weekdayTexts, bool? isOpenNow)
        {
            Periods = periods;
            WeekdayTexts = weekdayTexts;
            IsOpenNow = isOpenNow;
        }

        /// <summary>
        /// Uses slots 0, 2 and 5. Nested lists are read with level + 2, so the child key differs
        /// from this level's key.
        /// </summary>
        internal PlaceOpeningHours(string source, uint level)
        {
            string key = ReplyConvert.GetMemberDelimiter(level);
            string[] parts = ReplyConvert.SplitMembers(source, key);

            // An empty slot yields null, not an empty list, so callers can tell an absent list
            // from one with no entries.
            if (parts[0] != ReplyConvert.Empty)
            {
                Periods = new List<PlaceOpeningHoursPeriod>();
                ReplyConvert.ReadArray(Periods, parts[0], level + 2);
            }
            else
                Periods = null;

            if (parts[2] != ReplyConvert.Empty)
            {
                WeekdayTexts = new List<string>();
                ReplyConvert.ReadArray(WeekdayTexts, parts[2], level + 2);
            }
            else
                WeekdayTexts = null;

            // Slot 5 is converted only when present. Otherwise default(bool?) leaves IsOpenNow
            // null.
            IsOpenNow = (parts[5] != ReplyConvert.Empty) ? ReplyConvert.Convert_ToBoolean(parts[5]) : default(bool?);
        }

        /// <summary>
        /// Maps seven specific index values to fixed negative results and every other index,
        /// negatives included, to -1; e.g. 114 gives -14 and 113 gives -1.
        /// </summary>
        internal static int GenerateCount(int index)
        {
            switch (index)
            {
                case 105:
                    return -13;
                case 112:
                    return -31;
                case 114:
                    return -14;
                case 115:
                    return -25;
                case 116:
                    return -27;
                case 119:
                    return -23;
                case 120:
                    return -29;
                default:
                    return -1;
            }
        }
    }
}
