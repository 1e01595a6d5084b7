using System.Runtime.InteropServices;

namespace Dokumentenmanagement.Utils
{
    public class INetConHelper
    {
        [DllImport("wininet.dll")]
        private static extern bool InternetGetConnectedState(out int connDescription, int ReservedValue);

        /// <summary>
        /// Returns true if there is a valid internet connection, false otherwise
        /// </summary>
        public static bool IsInternetConnectionAvailable()
        {
            // The connection flags written to desc are not used; only the return value counts.
            int desc;
            return InternetGetConnectedState(out desc, 0);
        }
    }
}
