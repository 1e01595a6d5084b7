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

        /// <summary>
        /// The form without scope: the value is written for everyone (UserScope.None).
        /// </summary>
        public static void WriteSetting<TValue>(this ISettings settings, string category, string key, TValue value) =>
            settings.WriteSetting(category, key, value, UserScope.None);
    }
}
