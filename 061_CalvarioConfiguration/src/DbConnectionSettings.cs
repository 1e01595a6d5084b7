namespace Calvario.Configuration
{
    /// <summary>
    /// Connection values for the settings databases; only SqlServer is turned into a connection
    /// string here.
    /// </summary>
    public class DbConnectionSettings
    {
        public DbProvider DbProvider { get; set; }
        public string Server { get; set; }
        public string Password { get; set; }
        public string UserId { get; set; }
        public string DbPath { get; set; }
        /// <summary>
        /// The company number (FirmenNr) of the per-company database "Velvelor&lt;NNN&gt;".
        /// </summary>
        public int DbNo { get; set; }
    }
}
