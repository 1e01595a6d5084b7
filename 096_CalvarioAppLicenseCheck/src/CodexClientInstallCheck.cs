using System;
using LIC_Check_Interfaces;

namespace Calvario.AppLicenseCheck
{
    /// <summary>
    /// The client programs that check their installation at start; the value is the program's licence module number.
    /// </summary>
    public enum EnumAppType
    {
        WinArchivDMS = 1500
    }

    /// <summary>
    /// Start check of a client program, after the module licences were read: the program's module must be licensed.
    /// </summary>
    public static class CodexClientInstallCheck
    {
        /// <summary>
        /// Throws when no licences were read or the program's module is not licensed.
        /// </summary>
        public static void PerformCheck(EnumAppType appType, ILizenzierung lizenzierung)
        {
            if (lizenzierung == null)
                throw new ArgumentNullException(nameof(lizenzierung), "Die Lizenzen wurden nicht eingelesen.");
            if (!lizenzierung[(int)appType])
                throw new UnauthorizedAccessException($"Für das Modul {(int)appType} ({appType}) ist keine Lizenz vorhanden.");
        }
    }
}
