/*
 * Configuration object for the app: user, server and import paths, a folder entry ID, attachment
 * extensions, temp path, company number and two startup flags, both of which default to false.
 */
using CommunityToolkit.Mvvm.ComponentModel;

namespace WinMailPro.Services;
public class AppConfig
{
    public string Benutzer { get; set; }
    public string VelvelorServerPath { get; set; }
    public string ImportPath { get; set; }
    public string OutlookFolderEntryID { get; set; }
    public string AttachmentFileExtensions { get; set; }
    public bool CloseAppOnImport { get; set; } = false;
    public string TempPath { get; set; }
    public int FirmenNr { get; set; }
    public bool OpenUIOnStartup {get;set;} = false;
}
