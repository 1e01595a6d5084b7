/*
 * Guards a sync run with one named distributed lock and stores when the next run is due as a
 * global setting. AquireSyncPermission first releases any handle it holds, then tries once for the
 * lock; ResetSyncPermission releases it. Both share the single handle field.
 * WriteNextSyncStartTime does not use the lock. Each method logs exceptions rather than throwing
 * them.
 */
using AbgleichVelvelor.Data;
using AbgleichVelvelor.Shared;
using Calvario.Configuration;
using Calvario.Configuration.Contract;
using Medallion.Threading;

namespace AbgleichVelvelor.Console.Logic;

internal class SyncLockHelper
{
    private readonly ILogger _logger;
    /// <summary>
    /// Null while no lock is held; acquire and reset both clear it.
    /// </summary>
    private IDistributedSynchronizationHandle? _lockHandle;
    private readonly IDistributedLockProvider _lockProvider;
    private readonly UserDbSettings _velvelorGlobalSettings;

    public SyncLockHelper(ILogger logger, IDistributedLockProvider lockProvider, UserDbSettings velvelorGlobalSettings)
    {
        _logger = logger;
        _lockProvider = lockProvider;
        _velvelorGlobalSettings = velvelorGlobalSettings;
    }

    public bool AquireSyncPermission()
    {
        try
        {
            if (_lockHandle is not null)
            {
                _lockHandle.Dispose();
                _lockHandle = null;
            }

            // TryAcquireLock returns null while another holder has the lock, so the result is then
            // false.
            _lockHandle = _lockProvider.TryAcquireLock("AbgleichVelvelorSyncPermission");
            return _lockHandle is not null;
        }
        catch (Exception ex)
        {
            _logger.Log(ex, "Fehler in SyncLockHelper.AquireSyncPermission");
            return false;
        }
    }

    public void WriteNextSyncStartTime()
    {
        try
        {
            int dbSetting;
            if (!_velvelorGlobalSettings.TryReadSetting("AbgleichVelvelor", "AbgleichIntervallSek", out dbSetting))
            {
                // Falls back to 60 seconds when TryReadSetting fails; at 12:00:00 local time the
                // next start is 12:01:00.
                dbSetting = 60;
            }

            DateTime naechsterStart = DateTime.Now.AddSeconds(dbSetting);

            _velvelorGlobalSettings.WriteSetting("AbgleichVelvelor", "NaechsterAbgleich", naechsterStart, UserScope.Global);
        }
        catch (Exception ex)
        {
            _logger.Log(ex, "Fehler in SyncLockHelper.WriteNextSyncStartTime");
        }
    }

    public void ResetSyncPermission()
    {
        try
        {
            if (_lockHandle is not null)
            {
                _lockHandle.Dispose();
                _lockHandle = null;
            }
        }
        catch (Exception ex)
        {
            _logger.Log(ex, "Fehler in SyncLockHelper.ResetSyncPermission");
        }
    }
}
