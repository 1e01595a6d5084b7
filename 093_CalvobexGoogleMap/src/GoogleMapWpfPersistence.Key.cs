// Rest of the partial class GoogleMapWpfPersistence and the types of its licence-key check (not in the repository;
// written from its callers). The key's formats and the confirmation service can't be had: no key parses (the check
// ends as NoKey, which is not valid) and the confirmation service's stand-in (PersistenceClient) always refuses.
using System;
using System.Threading;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap
{
    internal partial class GoogleMapWpfPersistence
    {
        /// <summary>The licence key being checked.</summary>
        internal string Key { get => key.Value; set => key.Value = value; }

        /// <summary>How the confirmation service is reached.</summary>
        internal ConnectionSettings Connection { get => connection.Value; set => connection.Value = value; }

        private static bool RequiresConfirmation(PersistenceKeyKind kind) => kind == PersistenceKeyKind.Online;
    }

    /// <summary>A check that runs in the background until it is cancelled.</summary>
    internal abstract class Persistence
    {
        protected Persistence(int? interval) { }

        protected CancellationTokenSource Cancellation { get; set; }

        protected abstract void Run();
    }

    internal static class PersistenceHost
    {
        internal delegate void InvalidHandler();

        internal static string ProductCode => "Calvobex.GoogleMap.Wpf";
    }

    internal sealed class HostInformation
    {
        internal string MachineName { get; } = Environment.MachineName;

        internal HostInformation() { }
        internal HostInformation(HostInformation other) { MachineName = other.MachineName; }
    }

    internal sealed class PersistentField<T>
    {
        private readonly TaskProperty<T> value;
        internal PersistentField(T initial) { value = new TaskProperty<T>(initial); }
        internal T Value { get => value.Value; set => this.value.Value = value; }
    }

    internal sealed class ConnectionSettings
    {
        internal string Address { get; set; }
    }

    internal enum PersistenceStatus { None, NoKey, Valid, Refused }

    internal enum OfflineStatus { None, NoKey }

    internal enum PersistenceKeyKind { Online, Offline }

    internal static class PersistenceStatuses
    {
        internal static bool IsValid(PersistenceStatus status) => status == PersistenceStatus.Valid;
    }

    internal sealed class PersistenceKey
    {
        internal PersistenceKeyKind Kind { get; }
        private PersistenceKey(PersistenceKeyKind kind) { Kind = kind; }
        internal bool IsWellFormed() => false;
    }

    /// <summary>The key formats are not known here: no key parses.</summary>
    internal static class PersistenceKeyParser
    {
        internal static PersistenceKey ParseOnline(string key) => null;
        internal static PersistenceKey ParseOffline(string key) => null;
    }

    internal static class PersistenceEvaluator
    {
        internal static PersistenceStatus Evaluate(PersistenceKey key, HostInformation host) => PersistenceStatus.Refused;

        internal static OfflineStatus EvaluateOffline(PersistenceKey key, HostInformation host, string productCode, out int remaining)
        {
            remaining = 0;
            return OfflineStatus.NoKey;
        }
    }

    internal sealed class PersistenceRequest
    {
        internal bool Enabled { get; }
        internal string Identifier { get; }
        internal PersistenceRequest(bool enabled, string identifier) { Enabled = enabled; Identifier = identifier; }
    }

    internal static class PersistenceSerializer
    {
        internal static string SerializeHost(HostInformation host) => host.MachineName;
        internal static string SerializeRequest(PersistenceRequest request) => request.Enabled + ";" + request.Identifier;
    }

    internal static class PersistenceEnvironment
    {
        internal static bool IsStrict() => true;
    }

    /// <summary>Stand-in for the licence confirmation service (it can't be had): it always refuses.</summary>
    internal static class PersistenceClient
    {
        internal static Task<GoogleMapWpfPersistenceOption> SendAsync(string product, string key, string payload, string hostSignature,
            PersistenceRequest request, ConnectionSettings connection) =>
            Task.FromResult(new GoogleMapWpfPersistenceOption(false, PersistenceStatus.Refused));
    }
}
