/*
 * Publishes static detail and load-status events, reads the current status from a shared PageCache
 * and hands new statuses to it through Attach. Private helpers build the event arguments and fire
 * with a null sender.
 */
using System;

internal static class StatusEvents
{
  private static readonly PageCache cache;

  internal static event EventHandler<EmptyEventArgs> DetailChanged;

  internal static event EventHandler<LoadStateEventArgs> StatusChanged;

  internal static StatusCode Source
  {
    get
    {
      return StatusEvents.cache.CurrentStatus;
    }
  }

  internal static void Attach(StatusCode a)
  {
    StatusEvents.cache.crq(a);
  }

  private static void OnSourceChanged(object a, EventArgs b)
  {
    // A source change is answered by re-initializing LocationLookup.
    LocationLookup.Initialize();
  }

  private static void RaiseDetailChanged()
  {
    EmptyEventArgs E_0 = new EmptyEventArgs();
    EventHandler<EmptyEventArgs> detailChanged = StatusEvents.DetailChanged;
    if (detailChanged == null)
      return;
    detailChanged((object) null, E_0);
  }

  private static void RaiseStatusChanged(StatusCode a, int b)
  {
    LoadStateEventArgs E_0 = new LoadStateEventArgs();
    E_0.Status = a;
    E_0.ErrorCode = b;
    // Copying the delegate to a local before the null check means a handler removed on another
    // thread cannot cause a null call.
    EventHandler<LoadStateEventArgs> statusChanged = StatusEvents.StatusChanged;
    if (statusChanged == null)
      return;
    statusChanged((object) null, E_0);
  }
}
