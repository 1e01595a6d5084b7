namespace Calvario.Configuration
{
    /// <summary>
    /// Database kinds; only SqlServer gets a connection string.
    /// </summary>
    public enum DbProvider
    {
        None,
        SqlServer,
        Jet
    }
}
