namespace AbgleichVelvelor.Lib.Utils
{
    /// <summary>
    /// Enthält statische Konstanten
    /// </summary>
    internal class Consts
    {
        /// <summary>
        /// Value must be replaced by the real secret before use; nothing here derives it.
        /// </summary>
        internal const string Secret = "YOUR_SECRET";
    }
}
