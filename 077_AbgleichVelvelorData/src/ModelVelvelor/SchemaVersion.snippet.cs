/*
 * Entity for the SchemaVersions set, keyed by Id, with the script name and applied time.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelor
{
    public partial class SchemaVersion
    {
        public int Id { get; set; }
        public string ScriptName { get; set; }
        public DateTime Applied { get; set; }
    }
}
