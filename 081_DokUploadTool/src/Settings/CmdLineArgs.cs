namespace DokUploadTool.Settings;

internal class CmdLineArgs
{
    /// <summary>
    /// Only read in ConfigureAppConfiguration, where it locates calsavex.ini.
    /// </summary>
    public string VelvelorServerPath { get; set; } = "";
    public int FirmenNr { get; set; }
    /// <summary>
    /// Raw pipe-separated list, split into AppConfig.DokumentGUIDs.
    /// </summary>
    public string DokumentGuids { get; set; } = "";
    public AppMode AppMode { get; set; }
}
