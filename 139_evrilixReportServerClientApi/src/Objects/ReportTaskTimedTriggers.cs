/*
 * Gives each repeating interval its own trigger class, which only passes its TimeIntervalType to
 * the ReportTaskTimedTrigger base. Both monthly kinds pass TimeIntervalType.Monthly, so the
 * serialized EnableMonthlyDoW flag is the only thing that tells them apart.
 */
namespace evrilix.ReportServer.ClientApi.Objects
{
    // The repeating timed triggers, as the task service builds them from the server's IntervalType (monthly by
    // EnableMonthlyDoW); like OneTimeTrigger they hold the start and end boundary.

    public class MinuteByMinuteTrigger : ReportTaskTimedTrigger
    {
        public MinuteByMinuteTrigger(ReportTask parentTask) : base(parentTask, TimeIntervalType.ByMinute) { }
    }

    public class HourlyTrigger : ReportTaskTimedTrigger
    {
        public HourlyTrigger(ReportTask parentTask) : base(parentTask, TimeIntervalType.Hourly) { }
    }

    public class DailyTrigger : ReportTaskTimedTrigger
    {
        public DailyTrigger(ReportTask parentTask) : base(parentTask, TimeIntervalType.Daily) { }
    }

    public class WeeklyTrigger : ReportTaskTimedTrigger
    {
        public WeeklyTrigger(ReportTask parentTask) : base(parentTask, TimeIntervalType.Weekly) { }
    }

    public class MonthlyDaysTrigger : ReportTaskTimedTrigger
    {
        public MonthlyDaysTrigger(ReportTask parentTask) : base(parentTask, TimeIntervalType.Monthly) { }

        /// <summary>
        /// Newtonsoft.Json skips private members unless they are marked, so JsonProperty is what
        /// puts EnableMonthlyDoW = false into the JSON for this trigger.
        /// </summary>
        [Newtonsoft.Json.JsonProperty]
        private bool EnableMonthlyDoW => false;
    }

    public class MonthlyWeeksAndWeekDaysTrigger : ReportTaskTimedTrigger
    {
        public MonthlyWeeksAndWeekDaysTrigger(ReportTask parentTask) : base(parentTask, TimeIntervalType.Monthly) { }

        /// <summary>
        /// The same flag set to true; the interval type sent is identical to MonthlyDaysTrigger's.
        /// </summary>
        [Newtonsoft.Json.JsonProperty]
        private bool EnableMonthlyDoW => true;
    }

    public class QuarterlyTrigger : ReportTaskTimedTrigger
    {
        public QuarterlyTrigger(ReportTask parentTask) : base(parentTask, TimeIntervalType.Quarterly) { }
    }
}
