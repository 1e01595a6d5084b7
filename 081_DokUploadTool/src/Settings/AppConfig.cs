/*
 * Holds the run parameters taken from the command line for the view model.
 */
namespace DokUploadTool.Settings;

internal class AppConfig
{
    public int FirmenNr { get; set; }
    public List<string> DokumentGUIDs { get; set; } = new();
    public AppMode AppMode { get; set; }
}
