/*
 * Holds the command-line values for the document, database login, user and application name.
 */
namespace CodexImageEditor.WinArchivDMS.CommandLine
{
    public class CommandLineArgs
    {
        public string DokumentGUID { get; set; }

        public string SqlServerName { get; set; }
        public string SqlUserName { get; set; }
        public string SqlPassword { get; set; }

        public string UserName { get; set; }
        public string AppName { get; set; }
        /// <summary>
        /// Stays 0 when the UserId option is absent or the handler never runs.
        /// </summary>
        public int UserId { get; set; }
    }
}
