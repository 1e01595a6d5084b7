/*
 * Loads the implementation DLL at run time and returns a new instance of its
 * DokumentenmanagementImpl class. A copy beside this API assembly is preferred over the shared
 * application-data folder.
 */
using System;
using System.IO;
using System.Reflection;

namespace Dokumentenmanagement.API
{
	public class DokumentenmanagementFactory
	{
		public static IDokumentenmanagement Create()
		{
			string strDLLNamespace = "Dokumentenmanagement.API.Impl";
			string strDLLPath = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData), string.Format("Codex\\Client\\WinArchivDMS\\{0}.dll", strDLLNamespace));
			// Liegt die Implementierung neben dieser API im Programmordner (Build-Ausgabe), wird diese geladen.
			string strProgrammPfad = Path.Combine(Path.GetDirectoryName(typeof(DokumentenmanagementFactory).Assembly.Location), strDLLNamespace + ".dll");
			if (File.Exists(strProgrammPfad))
			{
				strDLLPath = strProgrammPfad;
			}

			// Throws if neither location holds the file, and the exception names the shared-folder
			// path.
			if (!File.Exists(strDLLPath))
			{
				throw new FileNotFoundException(string.Format("{0}.dll nicht gefunden.", strDLLNamespace), strDLLPath);
			}

			Assembly assembly = Assembly.UnsafeLoadFrom(strDLLPath);
			// GetType returns null if the class is missing, which makes CreateInstance throw, and
			// the cast fails if the class does not implement IDokumentenmanagement.
			return (IDokumentenmanagement)Activator.CreateInstance(assembly.GetType(string.Format("{0}.DokumentenmanagementImpl", strDLLNamespace)));
		}
	}
}
