/*
 * Pairs an input line with an error message.
 */
namespace de.eltetor.dbToLodasAsciiConverter.entity
{
    public class ErrorItem
    {
        public string Line { get; set; }
        public string Errormessage { get; set; }
    }
}
