/*
 * Holds the values read from the command line, one property per option, as filled by
 * CmdLineParser.ParseCmdLine; UserId is the only non-string value.
 */
namespace CodexPdfEditor.CmdLine
{
    public class CmdLineArgs
    {
        public string DokumentGUID { get; set; }
        public string InputFilePath { get; set; }
        public string OutputFilePath { get; set; }
        public string SqlServerName { get; set; }
        public string SqlUserName { get; set; }
        public string SqlPassword { get; set; }
        public string UserName { get; set; }
        public string AppName { get; set; }
        public int UserId { get; set; }
		public string DbPath { get; set; }
		public string VelvelorServerPath { get; set; }
    }
}
