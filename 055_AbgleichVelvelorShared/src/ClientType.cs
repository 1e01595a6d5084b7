/*
 * Defines the two client type names as constants equal to their identifiers.
 */
namespace AbgleichVelvelor.Shared
{
    public static class ClientType
    {
        public const string Velvelor = nameof(Velvelor);
        public const string Apps = nameof(Apps);
    }
}
