namespace WinMail.Host
{
    /// <summary>
    /// Command line arguments binding class.
    /// This is used to map expected command line switch values.
    /// </summary>
    internal class CmdLineArgs
    {
        /// <summary>
        /// Property names must match the command line switch keys, since configuration binding maps
        /// keys to properties by name.
        /// </summary>
        public string DbServerName { get; set; }
        public string DbUserName { get; set; }
        public string DbPassword { get; set; }
        public string VelvelorServerPath { get; set; }
    }
}
