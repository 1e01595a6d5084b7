/*
 * Carries the handler's answer on whether the sync may start now.
 */
namespace Calvario.AbgleichLauncher.Events
{
  internal class CheckSyncStartTimeEventArgs
  {
    public bool StartTimeReached { get; set; }
  }
}
