namespace Calvario.Configuration
{
    /// <summary>
    /// Database kinds; only SqlServer gets a connection string.
    /// </summary>
    public enum DbProvider
    {
        None,
        SqlServer,
        Jet,

        // the names the callers use for the same providers
        SQLServer = SqlServer,
        MsSql = SqlServer,
        MSSQL = SqlServer,
        SqlClient = SqlServer,
        OleDb = Jet
    }
}
