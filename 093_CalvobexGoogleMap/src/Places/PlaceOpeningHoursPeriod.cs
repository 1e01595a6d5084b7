
namespace Calvobex.GoogleMap.Places
{
    /// <summary>
    /// One open/close pair. Close may be null when the response gives only an opening time.
    /// </summary>
    public class PlaceOpeningHoursPeriod
    {
        private PlaceOpeningHoursTime _open;
        private PlaceOpeningHoursTime _close;

        public PlaceOpeningHoursTime Open
        {
            get { return _open; }
            set { _open = value; }
        }

        public PlaceOpeningHoursTime Close
        {
            get { return _close; }
            set { _close = value; }
        }

        public PlaceOpeningHoursPeriod(PlaceOpeningHoursTime open, PlaceOpeningHoursTime close)
        {
            Open = open;
            Close = close;
        }

        /// <summary>
        /// Slot 0 is the opening time and slot 2 the closing time. Both are read with level + 2,
        /// matching the offset the parent uses for its own children.
        /// </summary>
        internal PlaceOpeningHoursPeriod(string source, uint level)
        {
            string key = ReplyConvert.GetMemberDelimiter(level);
            string[] parts = ReplyConvert.SplitMembers(source, key);

            Open = (parts[0] == ReplyConvert.Empty) ? null : new PlaceOpeningHoursTime(parts[0], level + 2);
            Close = (parts[2] == ReplyConvert.Empty) ? null : new PlaceOpeningHoursTime(parts[2], level + 2);
        }
    }
}
