namespace Calvario.Configuration
{
    /// <summary>
    /// User ids under which shared settings are read: CodexDb is the common user 0 that the callers
    /// pass for settings that belong to no application user.
    /// </summary>
    public static class DbName
    {
        public const int CodexDb = 0;
    }
}
