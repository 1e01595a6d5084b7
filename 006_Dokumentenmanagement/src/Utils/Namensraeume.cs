// Namensräume der Geschwisterprojekte des DMS, die von Dateien hier importiert werden; sie halten nur die Typen, die hier aufgerufen werden.
namespace Dokumentenmanagement.UI { }
namespace Dokumentenmanagement.UI.TaskControls { }
namespace Dokumentenmanagement.UI.Auswerfen { }
namespace Dokumentenmanagement.Config.Model { }
namespace Dokumentenmanagement.Config.Generator { }
namespace Dokumentenmanagement.View { }
namespace Dokumentenmanagement.VelvelorWWS { }
namespace Dokumentenmanagement.UserSettings { }
namespace Dokumentenmanagement.Startup { }
namespace Dokumentenmanagement.Views.DokumentListeFilter { }
namespace Dokumentenmanagement.Viewmodels.MenuVMs { }
namespace DokumentenManagement.UnterschriftenLib { }
namespace DokumentenmanagementExtension.View { }
namespace DokumentenmanagementExtension.DA { }
namespace DMSLib.Globals { }
namespace DMSLib.LocalAdmin { }
namespace DM.DAL { }
namespace CodexConstants { }
namespace Utils { }
namespace Dokumentenmanagement.DataBaseAccess
{
	public static class DBDataAccess { }
}
// imported by CodexSSt.cs, nothing of it is called (the Syncfusion stand-in has no such namespace)
namespace Syncfusion.Compression.Base { }
