namespace evrilix.ReportServer.ClientApi.Objects
{
    /// <summary>
    /// How often a timed trigger fires; sent as its number.
    /// </summary>
    public enum TimeIntervalType
    {
        Once,
        ByMinute,
        Hourly,
        Daily,
        Weekly,
        Monthly,
        Quarterly
    }
}
