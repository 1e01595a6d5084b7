/*
 * Keeps two string settings, Primary and Secondary, each inside a LockedValue, and reports changes
 * through two static events shared by all instances. Changing Primary raises PrimaryChanged and
 * then SecondaryChanged, while changing Secondary raises only SecondaryChanged, both with a null
 * sender. Assigning the value already stored raises nothing.
 */
using System;
using System.Diagnostics;
using System.Threading;

internal class ViewSettings
{
	internal static event EventHandler PrimaryChanged
	{
		add
		{
			// Subscribe without a lock: combine the handler with a snapshot and publish the result
			// only if the field still holds that snapshot, otherwise retry with the newer value
			// that CompareExchange returned.
			EventHandler eventHandler = ViewSettings.primaryChanged;
			for (;;)
			{
				EventHandler eventHandler2 = eventHandler;
				EventHandler value2 = (EventHandler)Delegate.Combine(eventHandler2, value);
				eventHandler = Interlocked.CompareExchange<EventHandler>(ref ViewSettings.primaryChanged, value2, eventHandler2);
				if (eventHandler == eventHandler2)
				{
					break;
				}
			}
		}
		remove
		{
			EventHandler eventHandler = ViewSettings.primaryChanged;
			for (;;)
			{
				EventHandler eventHandler2 = eventHandler;
				// Same retry loop as add; removing a handler that is not subscribed leaves the
				// delegate unchanged.
				EventHandler value2 = (EventHandler)Delegate.Remove(eventHandler2, value);
				eventHandler = Interlocked.CompareExchange<EventHandler>(ref ViewSettings.primaryChanged, value2, eventHandler2);
				if (eventHandler == eventHandler2)
				{
					break;
				}
			}
		}
	}

	internal static event EventHandler SecondaryChanged
	{
		add
		{
			EventHandler eventHandler = ViewSettings.secondaryChanged;
			for (;;)
			{
				EventHandler eventHandler2 = eventHandler;
				EventHandler value2 = (EventHandler)Delegate.Combine(eventHandler2, value);
				eventHandler = Interlocked.CompareExchange<EventHandler>(ref ViewSettings.secondaryChanged, value2, eventHandler2);
				if (eventHandler == eventHandler2)
				{
					break;
				}
			}
		}
		remove
		{
			EventHandler eventHandler = ViewSettings.secondaryChanged;
			for (;;)
			{
				EventHandler eventHandler2 = eventHandler;
				EventHandler value2 = (EventHandler)Delegate.Remove(eventHandler2, value);
				eventHandler = Interlocked.CompareExchange<EventHandler>(ref ViewSettings.secondaryChanged, value2, eventHandler2);
				if (eventHandler == eventHandler2)
				{
					break;
				}
			}
		}
	}

	internal ViewSettings()
	{
		// Both start empty, so a first assignment of an empty string raises no event.
		this.primary = new LockedValue<string>(string.Empty);
		this.secondary = new LockedValue<string>(string.Empty);
	}

	internal string Primary
	{
		get
		{
			return this.primary.Value;
		}
		set
		{
			// Strings compare by value here, so an equal string skips both the write and the
			// events.
			if (this.primary.Value == value)
			{
				return;
			}
			this.primary.Value = value;
			// Copying the field to a local keeps the null check and the call on the same delegate,
			// even if a handler unsubscribes in between.
			EventHandler eventHandler = ViewSettings.primaryChanged;
			if (eventHandler != null)
			{
				eventHandler(null, new EventArgs());
			}
			// SecondaryChanged subscribers also hear of Primary changes, after the PrimaryChanged
			// handlers have run.
			EventHandler eventHandler2 = ViewSettings.secondaryChanged;
			if (eventHandler2 == null)
			{
				return;
			}
			eventHandler2(null, new EventArgs());
		}
	}

	internal string Secondary
	{
		get
		{
			return this.secondary.Value;
		}
		set
		{
			if (this.secondary.Value == value)
			{
				return;
			}
			this.secondary.Value = value;
			EventHandler eventHandler = ViewSettings.secondaryChanged;
			if (eventHandler == null)
			{
				return;
			}
			eventHandler(null, new EventArgs());
		}
	}

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static EventHandler primaryChanged;

	[DebuggerBrowsable(DebuggerBrowsableState.Never)]
	private static EventHandler secondaryChanged;

	private readonly LockedValue<string> primary;

	private readonly LockedValue<string> secondary;
}
