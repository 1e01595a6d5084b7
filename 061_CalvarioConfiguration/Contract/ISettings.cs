namespace Calvario.Configuration.Contract
{
    /// <summary>
    /// Typed settings of one settings store. A key may be given with a category ("category_key");
    /// a read without scope tries every scope, a write takes the scope it is given.
    /// </summary>
    public interface ISettings
    {
        bool TryReadSetting<TValue>(string key, out TValue value);

        bool TryReadSetting<TValue>(string category, string key, out TValue value);

        void WriteSetting<TValue>(string key, TValue value, UserScope userScope);

        void WriteSetting<TValue>(string category, string key, TValue value, UserScope userScope);
    }
}
