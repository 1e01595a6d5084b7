
/*
 * Holds one opening or closing moment: day, hours, minutes, a time string and a next-date value,
 * each of them nullable. The parsing constructor splits its member string with the delimiter for
 * its level. It converts slots 0, 2, 5, 6 and 4 independently, so a slot equal to
 * ReplyConvert.Empty leaves only its own property null.
 */
namespace Calvobex.GoogleMap.Places
{
    public class PlaceOpeningHoursTime
    {
        private int? _day;
        private int? _hours;
        private int? _minutes;
        private string _time;
        private ulong? _nextDate;

        public int? Day
        {
            get { return _day; }
            set { _day = value; }
        }

        public int? Hours
        {
            get { return _hours; }
            set { _hours = value; }
        }

        public int? Minutes
        {
            get { return _minutes; }
            set { _minutes = value; }
        }

        public string Time
        {
            get { return _time; }
            set { _time = value; }
        }

        public ulong? NextDate
        {
            get { return _nextDate; }
            set { _nextDate = value; }
        }

        public PlaceOpeningHoursTime(int? day, int? hours, int? minutes, string time, ulong? nextDate)
        {
            Day = day;
            Hours = hours;
            Minutes = minutes;
            Time = time;
            NextDate = nextDate;
        }

        internal PlaceOpeningHoursTime(string source, uint level)
        {
            string key = ReplyConvert.GetMemberDelimiter(level);
            // The split must produce at least seven parts, because slot 6 is read. Slots 1 and 3
            // are not used.
            string[] parts = ReplyConvert.SplitMembers(source, key);

            Day = (parts[0] != ReplyConvert.Empty) ? ReplyConvert.Convert_ToInt32(parts[0]) : default(int?);
            Hours = (parts[2] != ReplyConvert.Empty) ? ReplyConvert.Convert_ToInt32(parts[2]) : default(int?);
            Minutes = (parts[5] != ReplyConvert.Empty) ? ReplyConvert.Convert_ToInt32(parts[5]) : default(int?);
            Time = (parts[6] != ReplyConvert.Empty) ? ReplyConvert.Convert_ToString(parts[6]) : null;
            // NextDate comes from slot 4 and Time from slot 6, so the slot order differs from the
            // order of the properties.
            NextDate = (parts[4] != ReplyConvert.Empty) ? ReplyConvert.Convert_ToUInt64(parts[4]) : default(ulong?);
        }
    }
}
