/*
 * Records one applied script by name, together with the time it was applied, keyed by an integer
 * Id.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class SchemaVersion
{
    public int Id { get; set; }

    public string ScriptName { get; set; } = null!;

    public DateTime Applied { get; set; }
}
