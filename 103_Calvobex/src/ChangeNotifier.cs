/*
 * Keeps a locked flag that the type initializer seeds from ValueProvider.hyq(1), then builds a
 * StatusPoller whose label comes from SettingsHolder and whose completion callback recomputes the
 * flag from hyq(0) and raises Changed.
 */
using System;

internal static partial class ChangeNotifier
{
  private static readonly LockedValue<bool> state;

  static ChangeNotifier()
  {
    ChangeNotifier.state = new LockedValue<bool>(ValueProvider.hyq(1) != 0);
    StatusPoller poller = new StatusPoller();
    poller.ResultProvider = new LabelProvider(ChangeNotifier.GetLabel);
    poller.OnCompleted = new ChangeCallback(ChangeNotifier.OnPollCompleted);
    ChangeNotifier.coo = poller;
    // Runs only after both delegates are set and the poller is stored in coo.
    ChangeNotifier.coo.IsReady();
  }

  internal static event EventHandler Changed;

  private static void OnPollCompleted()
  {
    ChangeNotifier.state.Value = ValueProvider.hyq(0) != 0;
    EventHandler eventHandler = ChangeNotifier.Changed;
    if (eventHandler == null)
      return;
    // Handlers get a null sender and empty arguments; the event only signals that the flag was
    // recomputed.
    eventHandler((object) null, new EventArgs());
  }

  private static string GetLabel()
  {
    return SettingsHolder.Instance.icu;
  }
}
