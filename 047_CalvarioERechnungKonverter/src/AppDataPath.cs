/*
 * Builds the machine-wide shared data folder whose converter and validator subfolders hold the
 * Java tools.
 */
using System;
using System.IO;

namespace Calvario.ERechnungKonverter
{
    internal static class AppDataPath
    {
        public static String Value => Path.Combine( Environment.GetFolderPath( Environment.SpecialFolder.CommonApplicationData ), "Calvario\\Client\\Velvelor\\Shared\\Calvario.ERechnungKonverter" );
    }
}
