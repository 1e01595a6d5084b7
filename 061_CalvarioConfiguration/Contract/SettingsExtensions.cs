namespace Calvario.Configuration.Contract
{
    public static class SettingsExtensions
    {
        /// <summary>
        /// The form with a preset value: a found setting replaces it, a missing one leaves it as it was.
        /// </summary>
        public static bool TryReadSetting<TValue>(this ISettings settings, string key, ref TValue value)
        {
            if (!settings.TryReadSetting(key, out TValue found))
                return false;
            value = found;
            return true;
        }
    }
}
