namespace Calvario.Configuration.Contract
{
    /// <summary>
    /// The settings table a value lives in: each member names one "&lt;X…&gt;_Einstellungen" table
    /// (…GLOBAL in the database "Velvelor", the others per company in "Velvelor&lt;NNN&gt;").
    /// The programs name the same table under their own names; these stand below as aliases.
    /// </summary>
    public enum SettingsDb
    {
        XPASGLOBAL,
        XPAS,
        XARCHIVGLOBAL,
        XARCHIV,
        XPLANERGLOBAL,
        XPLANER,
        XBZPGLOBAL,
        XBZP,
        XVELVELORGLOBAL,
        XVELVELOR,
        XTELEFONIEPLUSGLOBAL,
        XTELEFONIEPLUS,
        XOPGLOBAL,
        XOP,
        XWINARCHIVDMSGLOBAL,
        XWINARCHIVDMS,
        XAPMGLOBAL,
        XAPM,

        // PAS global settings (AdminWebServiceBaseUrl, DatenWebServiceBaseUrl, SyncWebServiceBaseUrl, RegKeyCode)
        Default = XPASGLOBAL,
        SettingsPAS = XPASGLOBAL,
        PASGlobal = XPASGLOBAL,
        SelreVex = XPASGLOBAL,
        Codex = XPASGLOBAL,
        SavePassword = XPASGLOBAL,
        Geschaeftsdaten = XPASGLOBAL,

        // Velvelor global settings (AbgleichVelvelor_*)
        SettingsVelvelor = XVELVELORGLOBAL,
        VelvelorEinstellungen = XVELVELORGLOBAL,
        CalvarioUebergreifend = XVELVELORGLOBAL,
        WinPlaner = XVELVELORGLOBAL,
        Lizenzierung = XVELVELORGLOBAL,
        VelvelorUserSettings = XVELVELORGLOBAL,
        Dokumentenmanagement = XVELVELORGLOBAL,
        VelvelorGlobal = XVELVELORGLOBAL,
        VelveLorGlobal = XVELVELORGLOBAL,
        AdminClient = XVELVELORGLOBAL,
        User = XVELVELORGLOBAL,
        Velvelor = XVELVELORGLOBAL,

        // Velvelor settings of one company (ERechExport_ExportPfad_*)
        WinArchivScan = XVELVELOR,

        // OP (ProfiBuchen) settings: per company and global
        GlobalSettings = XOP,
        UsersOptionalSettings = XOPGLOBAL,

        // WinArchivDMS settings: per company (Merklisten…) and global (CodexAppPro…)
        WinArchivDms = XWINARCHIVDMS,
        CodexAppPro = XWINARCHIVDMSGLOBAL,

        // Archive / mail settings: per company (WinMail_P…_OutlookFolderID) and global (WinMailPro_…)
        SqlServer = XARCHIV,
        CodexSettings = XARCHIVGLOBAL,
    }
}
