namespace Calvario.Configuration.Contract
{
    /// <summary>
    /// Whose value a setting is: the stored UserID is the application user number (User),
    /// "PC\user" (Compound), "\user" (Domain), "PC\" (Machine) or "" (None, everyone). A read without
    /// scope tries them in this order. The programs' own names stand below as aliases.
    /// </summary>
    public enum UserScope
    {
        User,
        Compound,
        Domain,
        Machine,
        None,

        UserInFirma = User,
        UserInMandant = User,
        UserBase = User,
        ForUserInApp = User,
        Benutzer = User,
        Program = User,

        UserLocal = Compound,
        UserLocalMachine = Compound,

        WindowsUserName = Domain,

        DiskLocalMachineOnly = Machine,

        Global = None,
        System = None,
        WindowsDomainName = None,
        AppSpecific = None,
        Default = None,
        AllUsers = None,
        OP = None,
        Mandant = None,
        BusinessLogic = None,
        Alpha = None,
    }
}
