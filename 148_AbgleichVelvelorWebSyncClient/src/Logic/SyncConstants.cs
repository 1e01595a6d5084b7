using AbgleichVelvelor.Shared;

namespace AbgleichVelvelor.WebSyncClient.Logic
{
    /// <summary>
    /// Client type of the scopes of the Velvelor databases.
    /// </summary>
    public static class DbName
    {
        public const string Velvelor = ClientType.Velvelor;
    }

    /// <summary>
    /// Sub-scopes of a company database; each is also the column of XVELVELORGlobal_Sichten that
    /// names the company whose tables the scope takes.
    /// </summary>
    public static class SyncType
    {
        public const string Nachka = nameof(Nachka);
        public const string Projek = nameof(Projek);
        public const string PrjPos = nameof(PrjPos);
        public const string Repara = nameof(Repara);
    }
}
