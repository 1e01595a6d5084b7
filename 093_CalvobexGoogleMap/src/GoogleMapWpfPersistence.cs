/*
 * Checks a stored key once after a random start delay, then keeps reporting the outcome until
 * cancelled. Run waits, then calls CheckAsync, which resets the persistent status fields and fills
 * them from an online or offline key evaluation. For some online keys, ConfirmAsync lets a server
 * response replace the status. After that, Run repeats every interval, raising Invalidated or
 * calling the host's invalidate delegate while the status is not valid. The PersistentField
 * members are the state shared between these steps, and checkCompleted marks when the first check
 * is over.
 */
using System;
using System.Threading;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap
{
    internal partial class GoogleMapWpfPersistence : Persistence
    {
        #region Events

        #region Internals
        /// <summary>
        /// Occurs when the key is found to be invalid.
        /// </summary>
        internal event EventHandler Invalidated;
        #endregion

        #endregion

        #region Fields

        private static readonly int MinimumDelayMinutes;
        private static readonly int MaximumDelayMinutes;
        private static readonly int RepeatIntervalMinutes;

        /// <summary>
        /// Called when no Invalidated handler is attached, and also when Run starts without a
        /// cancellation source.
        /// </summary>
        private readonly PersistenceHost.InvalidHandler invalidate;
        private readonly string product;
        private readonly HostInformation hostInformation;
        private readonly string hostSignature;
        private readonly string identifier;
        private readonly bool enabled;
        private readonly PersistentField<ConnectionSettings> connection;
        private readonly PersistentField<bool> usesOnlineKey;
        private readonly PersistentField<PersistenceStatus> status;
        private readonly PersistentField<OfflineStatus> offlineStatus;
        /// <summary>
        /// Count produced by the offline evaluation; it stays 0 for online keys and for missing
        /// keys.
        /// </summary>
        private readonly PersistentField<int> remaining;
        private readonly PersistentField<bool> checkCompleted;
        private readonly PersistentField<string> key;

        #endregion

        #region Constructors & Destructors.

        #region Internals

        internal GoogleMapWpfPersistence(PersistenceHost.InvalidHandler invalidate, string product, HostInformation hostInformation, string identifier, bool enabled)
            : base(default(int?))
        {
            this.invalidate = invalidate;
            this.product = product;
            // A new HostInformation is built from the argument, and its serialized form is
            // computed once here and then sent with every confirmation request.
            this.hostInformation = new HostInformation(hostInformation);
            this.hostSignature = PersistenceSerializer.SerializeHost(this.hostInformation);
            this.identifier = identifier;
            this.enabled = enabled;
            connection = new PersistentField<ConnectionSettings>(null);
            usesOnlineKey = new PersistentField<bool>(true);
            status = new PersistentField<PersistenceStatus>(PersistenceStatus.None);
            offlineStatus = new PersistentField<OfflineStatus>(OfflineStatus.None);
            remaining = new PersistentField<int>(0);
            checkCompleted = new PersistentField<bool>(false);
            key = new PersistentField<string>(string.Empty);
        }

        #endregion

        #endregion

        #region Methods.

        #region Privates

        private async Task CheckAsync()
        {
            // Reset to the no-key state first, so an empty key, or a key that neither parser
            // accepts, leaves NoKey in both statuses.
            usesOnlineKey.Value = true;
            status.Value = PersistenceStatus.NoKey;
            offlineStatus.Value = OfflineStatus.NoKey;
            remaining.Value = 0;
            if (string.IsNullOrEmpty(Key))
            {
                return;
            }
            var onlineKey = PersistenceKeyParser.ParseOnline(Key);
            var offlineKey = PersistenceKeyParser.ParseOffline(Key);
            // When both parsers accept the text, the online key wins; the offline branch runs only
            // otherwise.
            if (onlineKey != null && onlineKey.IsWellFormed())
            {
                usesOnlineKey.Value = true;
                remaining.Value = 0;
                status.Value = PersistenceEvaluator.Evaluate(onlineKey, hostInformation);
                // An invalid local evaluation returns before any server confirmation is attempted.
                if (!PersistenceStatuses.IsValid(status.Value))
                {
                    return;
                }
                if (RequiresConfirmation(onlineKey.Kind))
                {
                    await ConfirmAsync();
                }
            }
            else if (offlineKey != null && offlineKey.IsWellFormed())
            {
                usesOnlineKey.Value = false;
                int remainingValue;
                offlineStatus.Value = PersistenceEvaluator.EvaluateOffline(offlineKey, hostInformation, PersistenceHost.ProductCode, out remainingValue);
                remaining.Value = remainingValue;
            }
        }

        private async Task ConfirmAsync()
        {
            var request = new PersistenceRequest(enabled, identifier);
            var payload = PersistenceSerializer.SerializeRequest(request);
            var response = await PersistenceClient.SendAsync(product, Key, payload, hostSignature, request, Connection);
            // In non-strict mode an accepted response keeps the locally evaluated status; a
            // rejected response, or strict mode, adopts the server's status.
            if (PersistenceEnvironment.IsStrict() || !response.Accepted)
            {
                status.Value = response.Status;
            }
        }

        #endregion

        #region Protected

        protected override async void Run()
        {
            checkCompleted.Value = false;
            // Without a cancellation source the loops have nothing to poll, and the host is told
            // at once that the key is invalid.
            if (Cancellation == null)
            {
                invalidate();
                return;
            }
            // Random.Next excludes the upper bound, so the delay is at least MinimumDelayMinutes
            // and below MaximumDelayMinutes. The wait polls once a second, so cancellation ends it
            // within about a second, and the check below still runs once after that.
            var delay = new Random().Next(MinimumDelayMinutes, MaximumDelayMinutes);
            var startedAt = DateTime.UtcNow;
            while (!Cancellation.IsCancellationRequested)
            {
                if ((DateTime.UtcNow - startedAt).TotalMinutes > delay)
                {
                    break;
                }
                Thread.Sleep(1000);
            }
            await CheckAsync();
            checkCompleted.Value = true;
            // CheckAsync is not called again here, so each pass reports the same result, notifying
            // every RepeatIntervalMinutes for as long as it is invalid.
            while (!Cancellation.IsCancellationRequested)
            {
                if (!PersistenceStatuses.IsValid(status.Value))
                {
                    if (Invalidated != null)
                    {
                        Invalidated(this, new EventArgs());
                    }
                    else
                    {
                        invalidate();
                    }
                }
                startedAt = DateTime.UtcNow;
                while (!Cancellation.IsCancellationRequested)
                {
                    if ((DateTime.UtcNow - startedAt).TotalMinutes > RepeatIntervalMinutes)
                    {
                        break;
                    }
                    Thread.Sleep(1000);
                }
            }
        }

        #endregion

        #endregion
    }
}
