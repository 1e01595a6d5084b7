namespace Brineria.Ade.Api
{
    /// <summary>
    /// Versionen der AdeApi
    /// </summary>
    public static class AdeApiVersion
    {
        /// <summary>
        /// Erste Version der neuen Ade-Api
        /// </summary>
        public const string V2 = "v2";
    }
}
