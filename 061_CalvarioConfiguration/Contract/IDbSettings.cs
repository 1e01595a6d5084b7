namespace Calvario.Configuration.Contract
{
    /// <summary>
    /// Settings that name their table (SettingsDb) and company (firmenNr) per call.
    /// </summary>
    public interface IDbSettings
    {
        bool TryReadSetting<TValue>(SettingsDb db, int firmenNr, string category, string key, UserScope userScope, out TValue value);

        void WriteSetting<TValue>(SettingsDb db, int firmenNr, string category, string key, TValue value, UserScope userScope);
    }
}
