namespace DokUploadTool.Settings;

using Microsoft.Extensions.Configuration;

internal class CalsavexIni(IConfiguration config)
{
    /// <summary>
    /// Keys come from the [Version] section of calsavex.ini; missing keys read as empty strings.
    /// </summary>
    public string SqlServer => config["Version:SQLServer"] ?? "";
    public string SqlUser => config["Version:SQLUser"] ?? "";
    public string SqlPasswort => config["Version:SQLPasswort"] ?? "";
}
