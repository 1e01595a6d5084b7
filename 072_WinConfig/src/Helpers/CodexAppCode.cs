namespace WinConfig.Helpers;

/// <summary>The app codes of the cloud apps: O DokuApp, A Arbeitszeit-App, F Photo-App, T Zeit-App.</summary>
public static class CodexAppCode
{
    public static string GetAppName(string appCode) => appCode switch
    {
        "O" => "DokuApp",
        "A" => "Arbeitszeit-App",
        "F" => "Photo-App",
        "T" => "Zeit-App",
        _ => appCode,
    };
}
