namespace evrilix.ReportServer.ClientApi.Objects
{
    /// <summary>
    /// A parameter of a report's data, as the server describes it: where its values come from, their type and
    /// the control that asks for it.
    /// </summary>
    public class ReportDataParameter
    {
        public string Guid { get; set; }
        public string Name { get; set; }
        public string DefaultValue { get; set; }
        public ReportDataParameterSourceMode SourceMode { get; set; }
        public ReportDataParameterSourceType SourceType { get; set; }
        public ReportDataParameterControlType ControlType { get; set; }
    }

    /// <summary>
    /// One value a parameter may take.
    /// </summary>
    public class Choice
    {
        public string Value { get; set; }
        public string Text { get; set; }
    }
}
