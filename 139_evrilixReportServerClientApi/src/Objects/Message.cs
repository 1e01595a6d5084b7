namespace evrilix.ReportServer.ClientApi.Objects
{
    /// <summary>
    /// A message of the server's log.
    /// </summary>
    public class Message
    {
        public MessageType Type { get; set; }
        public string Text { get; set; }
    }
}
