// Stand-in for office.dll (Microsoft.Office.Core) and Extensibility.dll: not Office. The interfaces a COM add-in
// implements (IDTExtensibility2, IRibbonExtensibility) and the ones its host hands it (IRibbonControl, IRibbonUI,
// COMAddIn); the host (stubs/OfficeHost) implements the latter.
namespace Microsoft.Office.Core
{
    /// <summary>The add-in's ribbon: the host asks it for the ribbon XML.</summary>
    public interface IRibbonExtensibility
    {
        string GetCustomUI(string RibbonID);
    }

    /// <summary>The ribbon control that calls back (its id and tag from the ribbon XML).</summary>
    public interface IRibbonControl
    {
        string Id { get; }
        string Tag { get; }
    }

    /// <summary>The loaded ribbon, handed to the onLoad callback.</summary>
    public interface IRibbonUI
    {
        void Invalidate();
    }

    /// <summary>The host's entry for the loaded add-in.</summary>
    public interface COMAddIn
    {
        string ProgId { get; }
    }
}

namespace Extensibility
{
    public enum ext_ConnectMode { ext_cm_AfterStartup = 0, ext_cm_Startup = 1, ext_cm_External = 2, ext_cm_CommandLine = 3 }

    public enum ext_DisconnectMode { ext_dm_HostShutdown = 0, ext_dm_UserClosed = 1 }

    /// <summary>What the host calls on a COM add-in as it loads and unloads it.</summary>
    public interface IDTExtensibility2
    {
        void OnConnection(object Application, ext_ConnectMode ConnectMode, object AddInInst, ref System.Array custom);
        void OnDisconnection(ext_DisconnectMode RemoveMode, ref System.Array custom);
        void OnAddInsUpdate(ref System.Array custom);
        void OnStartupComplete(ref System.Array custom);
        void OnBeginShutdown(ref System.Array custom);
    }
}
