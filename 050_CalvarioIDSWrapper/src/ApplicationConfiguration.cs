namespace Calvario.IDSWrapper;

/// <summary>
/// The application settings that the .NET 6+ WinForms SDK generates as ApplicationConfiguration (net48 has no generator).
/// </summary>
internal static class ApplicationConfiguration
{
    public static void Initialize()
    {
        Application.EnableVisualStyles();
        Application.SetCompatibleTextRenderingDefault(false);
    }
}
