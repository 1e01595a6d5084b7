/*
 * Lets the sync handler report that the run was cancelled.
 */
namespace Calvario.AbgleichLauncher.Events
{
  internal class StartSyncEventArgs
  {
    public bool SyncCancelled { get; set; }
  }
}
