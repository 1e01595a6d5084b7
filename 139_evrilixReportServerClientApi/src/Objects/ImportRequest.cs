namespace evrilix.ReportServer.ClientApi.Objects
{
    /// <summary>
    /// The password of an exported package and the database login its data sources are imported with.
    /// </summary>
    public class ImportRequest
    {
        public string Password { get; set; }
        public string DatabaseUsername { get; set; }
        public string DatabasePassword { get; set; }
    }

    /// <summary>
    /// What an import brought in, and why it failed if it did.
    /// </summary>
    public class ImportResult
    {
        public bool Success { get; set; }
        public string ErrorMessage { get; set; }
    }
}
