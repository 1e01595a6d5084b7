// Stand-in for the Cassia library (Windows Terminal Services sessions), with the members that 033 calls.
// The current session is read from the process environment: CLIENTNAME is set by Windows in a
// remote-desktop session and is absent in a local one.
using System;

namespace Cassia
{
    public interface ITerminalServicesSession
    {
        string ClientName { get; }
        string UserName { get; }
    }

    public class TerminalServicesManager
    {
        public ITerminalServicesSession CurrentSession => new Session(
            Environment.GetEnvironmentVariable("CLIENTNAME") ?? "", Environment.UserName);

        private sealed class Session : ITerminalServicesSession
        {
            public Session(string clientName, string userName) { ClientName = clientName; UserName = userName; }
            public string ClientName { get; }
            public string UserName { get; }
        }
    }
}
