using System.Net.NetworkInformation;
using Calvario.INetConCheck.Contract;

namespace Calvario.INetConCheck
{
    /// <summary>
    /// Asks the operating system whether a network connection is up.
    /// </summary>
    public class INetConChecker : IINetConChecker
    {
        public bool IsConnectedToInternet()
        {
            return NetworkInterface.GetIsNetworkAvailable();
        }
    }
}
