namespace evrilix.ReportServer.ClientApi.Objects
{
    /// <summary>
    /// An export or printer profile of the server, named by its ID (a template names its default one).
    /// </summary>
    public class ExportProfileBase
    {
        public string Id { get; set; }
    }
}
