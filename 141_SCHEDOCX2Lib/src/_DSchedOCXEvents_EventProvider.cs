/*
 * Connects a COM object's connection-point events to .NET delegates. The constructor stores the
 * object as a connection-point container. On a first subscription, an add_ method calls Init to
 * look up one connection point and create an empty helper list. Each add_ call then advises a new
 * sink helper that holds the caller's delegate in one event-specific field, and records that
 * helper, with its cookie, in the list shared by every event. Each remove_ method finds the first
 * helper whose field for its event equals the given delegate, removes it and unadvises its cookie;
 * if that helper was the only one in the list, it releases the connection point and nulls both
 * fields so a later add starts over through Init. Every add and remove locks on the provider
 * instance, and Dispose runs Finalize and then suppresses the finalizer.
 */
namespace SCHEDOCX2Lib {
    
    
    internal sealed partial class _DSchedOCXEvents_EventProvider : System.IDisposable {
        /// <summary>
        /// Each add method calls this only while m_ConnectionPoint is null and while holding its
        /// lock. It asks the container for the connection point of the interface named by the GUID
        /// below, keeps that connection point, and starts a new empty helper list, so the two
        /// fields are set up together.
        /// </summary>
        private void Init() {
            // Filled through FindConnectionPoint's out parameter.
            System.Runtime.InteropServices.UCOMIConnectionPoint tmp = null;
            // The sixteen bytes build the interface identifier that FindConnectionPoint matches
            // against the container's outgoing interfaces; the Guid(byte[]) constructor requires
            // exactly sixteen entries and reads them in this order.
            System.Guid atlas = new System.Guid(new byte[] {
                        6,
                        106,
                        36,
                        125,
                        20,
                        27,
                        210,
                        17,
                        190,
                        250,
                        0,
                        0,
                        110,
                        34,
                        131,
                        57});
            // The identifier goes by ref, as the interop signature requires. If this call raises
            // an exception, Init stops before either field is assigned, m_ConnectionPoint stays as
            // it was, and the calling add method exits without advising anything.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref atlas, out tmp);
            // Storing the connection point is what lets later add calls see a non-null field and
            // skip Init.
            this.m_ConnectionPoint = ((System.Runtime.InteropServices.UCOMIConnectionPoint)(tmp));
            // A new empty ArrayList replaces whatever the field held. One list serves every
            // event's add and remove methods, so its Count covers subscriptions of all event kinds
            // together.
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Subscribes a KeyUp handler by giving it its own sink helper and its own advise call.
        /// Adding the same delegate twice therefore creates two helpers with two cookies, and each
        /// needs a separate remove_KeyUp call.
        /// </summary>
        public void add_KeyUp(_DSchedOCXEvents_KeyUpEventHandler handler) {
            // Locking on the instance makes the null test, Init, Advise and list insertion one
            // step, so two threads cannot both run Init, and neither can add to a list that
            // another thread is replacing or clearing.
            lock (this) {
                // A null connection point means either that no add has run yet or that the last
                // helper was removed and the connection released; both cases need a fresh lookup
                // and a fresh list.
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                // One helper per subscription gives each handler its own cookie, and remove uses
                // that cookie to disconnect exactly that subscription.
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                // Advise registers the helper with the COM object as an event sink and returns a
                // cookie. If it throws, the method exits before the helper reaches the list, so no
                // entry without a cookie is recorded.
                this.m_ConnectionPoint.Advise(helper, out cookie);
                // The cookie is kept on the helper itself because remove_KeyUp has only the helper
                // in hand when it calls Unadvise.
                helper.m_dwCookie = cookie;
                // Only the KeyUp field is set here; remove_KeyUp finds this helper again by
                // comparing that field with the delegate it is given.
                helper.m_KeyUpDelegate = handler;
                // Adding to the shared list raises Count, which every remove method uses to decide
                // when the connection point can be released.
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one KeyUp handler. It scans the shared list from the front, takes the first
        /// helper whose KeyUp delegate equals the argument, disconnects it and stops. A delegate
        /// that was never added leaves the list and the connection unchanged.
        /// </summary>
        public void remove_KeyUp(_DSchedOCXEvents_KeyUpEventHandler handler) {
            // Uses the same lock as the add methods, so the list cannot grow or be cleared during
            // the scan.
            lock (this) {
                int i = 0;
                // Read once, before any removal. It bounds the loop, and later a value of 1 shows
                // that the helper being removed was the only one in the list.
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    // The ArrayList holds items as object, so each is cast back to the helper
                    // type.
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    // The null test passes over helpers whose KeyUp slot is empty, such as helpers
                    // added for other events. Equals on delegates compares target and method, so a
                    // new delegate made from the same method on the same object still matches.
                    if (((helper.m_KeyUpDelegate != null) 
                                && helper.m_KeyUpDelegate.Equals(handler))) {
                        // Removal from the list comes before Unadvise, using the index found by
                        // the scan.
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // The stored cookie identifies this helper's own Advise call, so only this
                        // subscription's connection is cut.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // count still holds the size from before RemoveAt, so 1 means the list is
                        // now empty. Example: with one KeyUp and one MouseDown helper, count is 2
                        // here and nothing is released; removing the MouseDown one afterwards sees
                        // count 1 and releases.
                        if ((count == 1)) {
                            // Drops the runtime's reference to the COM connection point once no
                            // helper remains advised on it.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            // Nulling the connection point makes the next add of any event run
                            // Init again; the list is nulled with it because Init creates a new
                            // one.
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        // Leaving right after RemoveAt matters: the entries after i have shifted
                        // down and count is stale, so continuing would skip an entry and index
                        // past the end.
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a KeyPress handler through a new sink helper. When no connection point is
        /// held, Init runs first, so the lookup happens on the first subscription to any event, not
        /// at construction.
        /// </summary>
        public void add_KeyPress(_DSchedOCXEvents_KeyPressEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // The handler goes into the KeyPress slot, the field that remove_KeyPress compares
                // against.
                helper.m_KeyPressDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first KeyPress subscription whose delegate equals the argument. If the same
        /// handler was added twice, one call removes one helper and the other stays advised until a
        /// second call.
        /// </summary>
        public void remove_KeyPress(_DSchedOCXEvents_KeyPressEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_KeyPressDelegate != null) 
                                && helper.m_KeyPressDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // True only when this helper was the sole entry in the shared list,
                        // whatever events any earlier helpers were for.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Registers a KeyDown handler. The lock, lazy Init, Advise, cookie storage and list
        /// insertion run in that order, so a helper reaches the list only after it holds its
        /// cookie.
        /// </summary>
        public void add_KeyDown(_DSchedOCXEvents_KeyDownEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                // Advise returns the cookie through out, replacing the initial 0.
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_KeyDownDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Disconnects one KeyDown subscription. A handler that was never added, or was already
        /// removed, finds no match, and the list and connection stay as they were.
        /// </summary>
        public void remove_KeyDown(_DSchedOCXEvents_KeyDownEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_KeyDownDelegate != null) 
                                && helper.m_KeyDownDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // Clearing the list here leaves the list and connection point null
                            // together, the state the add methods detect through
                            // m_ConnectionPoint.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a MouseUp handler. A null handler is accepted: the helper is still advised and
        /// listed, with an empty MouseUp slot.
        /// </summary>
        public void add_MouseUp(_DSchedOCXEvents_MouseUpEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only this slot is assigned, and it is the one remove_MouseUp tests.
                helper.m_MouseUpDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Finds the MouseUp helper by delegate equality. Because helpers with an empty slot are
        /// skipped, a helper that was added with a null handler is not matched here.
        /// </summary>
        public void remove_MouseUp(_DSchedOCXEvents_MouseUpEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    // Equals on delegates compares target and method, so a newly built delegate
                    // for the same method and object as the one added still finds its helper.
                    if (((helper.m_MouseUpDelegate != null) 
                                && helper.m_MouseUpDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a MouseMove handler with its own helper and advise cookie, and appends the
        /// helper to the list shared with every other event.
        /// </summary>
        public void add_MouseMove(_DSchedOCXEvents_MouseMoveEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                // Advise goes to the connection point that Init looked up by the GUID there, the
                // same one used for every event.
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_MouseMoveDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one MouseMove handler. Helpers are scanned in the order they were added, so
        /// the oldest matching subscription is removed first.
        /// </summary>
        public void remove_MouseMove(_DSchedOCXEvents_MouseMoveEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_MouseMoveDelegate != null) 
                                && helper.m_MouseMoveDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Unadvise with the stored cookie cuts only this helper's link; other
                        // helpers on the same connection point stay advised.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a MouseDown handler. Example: right after construction the connection point is
        /// null, so this call runs Init, advises the helper, and leaves Count at 1.
        /// </summary>
        public void add_MouseDown(_DSchedOCXEvents_MouseDownEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // This is the field remove_MouseDown compares. It is set before the helper joins
                // the list on the next line.
                helper.m_MouseDownDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one MouseDown subscription. Continuing the example: with that single helper,
        /// count is 1, so after Unadvise the connection point is released and both fields are
        /// cleared.
        /// </summary>
        public void remove_MouseDown(_DSchedOCXEvents_MouseDownEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_MouseDownDelegate != null) 
                                && helper.m_MouseDownDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            // ReleaseComObject drops the runtime callable wrapper's reference; the
                            // field is nulled next so the released object is not used again.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes an OnDrawAfter handler. The lock keeps a concurrent remove from releasing the
        /// connection point between the null check and Advise.
        /// </summary>
        public void add_OnDrawAfter(_DSchedOCXEvents_OnDrawAfterEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Fills the OnDrawAfter slot; this method assigns no other event slot on the
                // helper.
                helper.m_OnDrawAfterDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Takes out the first helper whose OnDrawAfter delegate equals the handler. Because of the
        /// break, at most one helper is removed per call.
        /// </summary>
        public void remove_OnDrawAfter(_DSchedOCXEvents_OnDrawAfterEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_OnDrawAfterDelegate != null) 
                                && helper.m_OnDrawAfterDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            // Reached only when the list held exactly one helper before this
                            // removal, so no remaining subscription depends on the connection
                            // point.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds an OnDrawBefore handler. Every add, for any event, grows the same list by one, so
        /// the helper count reflects all subscriptions together.
        /// </summary>
        public void add_OnDrawBefore(_DSchedOCXEvents_OnDrawBeforeEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                // Each Advise returns a separate cookie, even for the same handler, which is why
                // the cookie is stored per helper and not on the provider.
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_OnDrawBeforeDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes an OnDrawBefore handler. Example: with the list [KeyUp helper, OnDrawBefore
        /// helper], count is 2; the match is found at i = 1, removed and unadvised, and because
        /// count is 2 the connection is kept.
        /// </summary>
        public void remove_OnDrawBefore(_DSchedOCXEvents_OnDrawBeforeEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_OnDrawBeforeDelegate != null) 
                                && helper.m_OnDrawBeforeDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            // With the field null, a later add of any event repeats the
                            // FindConnectionPoint lookup through Init.
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TS1SizeChanged handler with a dedicated helper, so removing it later leaves
        /// alone the helpers that other callers added for the same event.
        /// </summary>
        public void add_TS1SizeChanged(_DSchedOCXEvents_TS1SizeChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // remove_TS1SizeChanged matches on this field only.
                helper.m_TS1SizeChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first TS1SizeChanged helper equal to the given delegate. A null argument
        /// matches nothing, because a non-null delegate never equals null.
        /// </summary>
        public void remove_TS1SizeChanged(_DSchedOCXEvents_TS1SizeChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS1SizeChangedDelegate != null) 
                                && helper.m_TS1SizeChangedDelegate.Equals(handler))) {
                        // RemoveAt shifts later entries down by one; the loop is safe only because
                        // it breaks right after.
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TS1DateTimeViewChanged handler, running Init first when the provider holds no
        /// connection point, either because none was made yet or because the last one was released.
        /// </summary>
        public void add_TS1DateTimeViewChanged(_DSchedOCXEvents_TS1DateTimeViewChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                // Here the helper becomes an event sink on the connection point, and cookie
                // receives the identifier needed to undo this call.
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_TS1DateTimeViewChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches one TS1DateTimeViewChanged handler, using the cookie saved at add time to undo
        /// exactly that Advise.
        /// </summary>
        public void remove_TS1DateTimeViewChanged(_DSchedOCXEvents_TS1DateTimeViewChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS1DateTimeViewChangedDelegate != null) 
                                && helper.m_TS1DateTimeViewChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Compares the count read before removal, not the list's current Count,
                        // which is already one less at this point.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TS1ScrollPastEnd handler. This event and every other one share a single
        /// connection point, lock and helper list.
        /// </summary>
        public void add_TS1ScrollPastEnd(_DSchedOCXEvents_TS1ScrollPastEndEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_TS1ScrollPastEndDelegate = handler;
                // Recording the helper keeps a reference to it and to its cookie for the matching
                // remove call.
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes a TS1ScrollPastEnd handler by linear search. The cost grows with the total
        /// number of helpers for all events, not just this one.
        /// </summary>
        public void remove_TS1ScrollPastEnd(_DSchedOCXEvents_TS1ScrollPastEndEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS1ScrollPastEndDelegate != null) 
                                && helper.m_TS1ScrollPastEndDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // The list goes with the connection point; Init supplies a new empty
                            // one on the next add.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TS1ScrollPastBeg handler: one helper, one Advise, one cookie and one new list
        /// entry per call.
        /// </summary>
        public void add_TS1ScrollPastBeg(_DSchedOCXEvents_TS1ScrollPastBegEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // The delegate sits in the TS1ScrollPastBeg field, which lets the remove method
                // tell this helper apart from helpers for other events.
                helper.m_TS1ScrollPastBegDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one TS1ScrollPastBeg subscription. Duplicates need one call each, and the
        /// earliest-added match goes first.
        /// </summary>
        public void remove_TS1ScrollPastBeg(_DSchedOCXEvents_TS1ScrollPastBegEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS1ScrollPastBegDelegate != null) 
                                && helper.m_TS1ScrollPastBegDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Example: three helpers in total give count 3 here, so removing one of
                        // them leaves the connection point in place for the other two.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TS1MinorSingleClick handler. Init is reached only under the lock, so only
        /// one thread can perform the connection-point lookup.
        /// </summary>
        public void add_TS1MinorSingleClick(_DSchedOCXEvents_TS1MinorSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Sets the field that remove_TS1MinorSingleClick compares using Equals.
                helper.m_TS1MinorSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches the first TS1MinorSingleClick helper that holds an equal delegate, unadvises
        /// it, and, if it was the last helper overall, releases the connection point.
        /// </summary>
        public void remove_TS1MinorSingleClick(_DSchedOCXEvents_TS1MinorSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS1MinorSingleClickDelegate != null) 
                                && helper.m_TS1MinorSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Unadvise runs after the helper has left the list, using the cookie read
                        // from that same helper.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Registers a TS1MinorRightSingleClick handler in its own helper, advised separately from
        /// every other helper on the same connection point.
        /// </summary>
        public void add_TS1MinorRightSingleClick(_DSchedOCXEvents_TS1MinorRightSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only the TS1MinorRightSingleClick slot is filled on this helper.
                helper.m_TS1MinorRightSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unregisters one TS1MinorRightSingleClick handler. Helpers for other events are stepped
        /// over when their slot for this event is empty.
        /// </summary>
        public void remove_TS1MinorRightSingleClick(_DSchedOCXEvents_TS1MinorRightSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS1MinorRightSingleClickDelegate != null) 
                                && helper.m_TS1MinorRightSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // When this was the only helper, nothing else is advised, so the
                        // connection point is released and the provider returns to its state
                        // before Init.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TS1MinorRightDoubleClick handler. Calling it twice with the same delegate creates
        /// two helpers and two cookies.
        /// </summary>
        public void add_TS1MinorRightDoubleClick(_DSchedOCXEvents_TS1MinorRightDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // This field is the match key for remove_TS1MinorRightDoubleClick.
                helper.m_TS1MinorRightDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the earliest TS1MinorRightDoubleClick helper equal to the argument. With two
        /// identical subscriptions, two calls are needed to remove both.
        /// </summary>
        public void remove_TS1MinorRightDoubleClick(_DSchedOCXEvents_TS1MinorRightDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS1MinorRightDoubleClickDelegate != null) 
                                && helper.m_TS1MinorRightDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            // At this point the helper list holds nothing, so releasing the COM
                            // reference leaves no helper advised on it.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TS1MinorDoubleClick handler. If a remove method has released the
        /// connection, this call opens a fresh one through Init.
        /// </summary>
        public void add_TS1MinorDoubleClick(_DSchedOCXEvents_TS1MinorDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                // The helper object itself is passed to Advise as the sink.
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_TS1MinorDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one TS1MinorDoubleClick subscription; the search stops at the first equal
        /// delegate.
        /// </summary>
        public void remove_TS1MinorDoubleClick(_DSchedOCXEvents_TS1MinorDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS1MinorDoubleClickDelegate != null) 
                                && helper.m_TS1MinorDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // A count of 1 before removal means zero after it, the point at which the
                        // connection point is no longer needed.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TS1MajorSingleClick handler. Example: with KeyUp and MouseMove already
        /// subscribed, Count goes from 2 to 3 and Init does not run, since the connection point is
        /// held.
        /// </summary>
        public void add_TS1MajorSingleClick(_DSchedOCXEvents_TS1MajorSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // The handler is stored in the TS1MajorSingleClick slot of the new helper.
                helper.m_TS1MajorSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Takes one TS1MajorSingleClick subscription out. Continuing the example, count is 3 here,
        /// so the connection point survives the removal.
        /// </summary>
        public void remove_TS1MajorSingleClick(_DSchedOCXEvents_TS1MajorSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS1MajorSingleClickDelegate != null) 
                                && helper.m_TS1MajorSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // The list field is set to null only alongside the connection point.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TS1MajorRightSingleClick handler under the instance lock, first running
        /// Init if m_ConnectionPoint is null.
        /// </summary>
        public void add_TS1MajorRightSingleClick(_DSchedOCXEvents_TS1MajorRightSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                // The cookie returned here is passed back to Unadvise later by
                // remove_TS1MajorRightSingleClick.
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_TS1MajorRightSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one TS1MajorRightSingleClick handler and, if that empties the shared list,
        /// releases the connection point.
        /// </summary>
        public void remove_TS1MajorRightSingleClick(_DSchedOCXEvents_TS1MajorRightSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS1MajorRightSingleClickDelegate != null) 
                                && helper.m_TS1MajorRightSingleClickDelegate.Equals(handler))) {
                        // Removal uses the index found in the scan, so exactly this helper leaves
                        // the list.
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TS1MajorRightDoubleClick handler by advising a new helper and appending it to the
        /// shared list.
        /// </summary>
        public void add_TS1MajorRightDoubleClick(_DSchedOCXEvents_TS1MajorRightDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // The delegate sits in the TS1MajorRightDoubleClick field, the only field
                // remove_TS1MajorRightDoubleClick inspects.
                helper.m_TS1MajorRightDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first TS1MajorRightDoubleClick helper with an equal delegate; if none
        /// matches, the loop runs out at count without changing anything.
        /// </summary>
        public void remove_TS1MajorRightDoubleClick(_DSchedOCXEvents_TS1MajorRightDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS1MajorRightDoubleClickDelegate != null) 
                                && helper.m_TS1MajorRightDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Only a single helper before removal triggers the release; any larger
                        // count keeps the connection point for the helpers that remain.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TS1MajorDoubleClick handler. The new helper's cookie and delegate are both
        /// set before it is added to the list.
        /// </summary>
        public void add_TS1MajorDoubleClick(_DSchedOCXEvents_TS1MajorDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // This is the slot compared on removal.
                helper.m_TS1MajorDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches one TS1MajorDoubleClick subscription, identified by delegate equality rather
        /// than by a reference to the helper.
        /// </summary>
        public void remove_TS1MajorDoubleClick(_DSchedOCXEvents_TS1MajorDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS1MajorDoubleClickDelegate != null) 
                                && helper.m_TS1MajorDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Cuts this helper's connection using the cookie from its own Advise call.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TS0SizeChanged handler. This event and TS1SizeChanged use separate helpers and
        /// separate slots, though both go through the one connection point.
        /// </summary>
        public void add_TS0SizeChanged(_DSchedOCXEvents_TS0SizeChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // remove_TS0SizeChanged finds this helper through this field.
                helper.m_TS0SizeChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first TS0SizeChanged helper whose delegate equals the argument. A
        /// TS1SizeChanged helper holding the same delegate is passed over when its TS0SizeChanged
        /// slot is empty.
        /// </summary>
        public void remove_TS0SizeChanged(_DSchedOCXEvents_TS0SizeChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS0SizeChangedDelegate != null) 
                                && helper.m_TS0SizeChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // Nulled together with the connection point, so the next add rebuilds
                            // both through Init.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TS0DateTimeViewChanged handler; on the first subscription this also creates
        /// the connection point and the helper list.
        /// </summary>
        public void add_TS0DateTimeViewChanged(_DSchedOCXEvents_TS0DateTimeViewChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                // If Advise throws, the exception leaves the lock, and the helper is neither
                // listed nor given a cookie.
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_TS0DateTimeViewChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one TS0DateTimeViewChanged handler; the scan is bounded by the count read
        /// before the loop.
        /// </summary>
        public void remove_TS0DateTimeViewChanged(_DSchedOCXEvents_TS0DateTimeViewChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS0DateTimeViewChangedDelegate != null) 
                                && helper.m_TS0DateTimeViewChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Example: when this is the only subscription left, count is 1, so the
                        // connection point is released and m_ConnectionPoint becomes null.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TS0ScrollPastEnd handler with its own advise cookie, kept on its own helper.
        /// </summary>
        public void add_TS0ScrollPastEnd(_DSchedOCXEvents_TS0ScrollPastEndEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Fills the TS0ScrollPastEnd slot; no other slot is assigned by this method.
                helper.m_TS0ScrollPastEndDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one TS0ScrollPastEnd subscription. The list keeps insertion order, so earlier
        /// subscriptions are found first.
        /// </summary>
        public void remove_TS0ScrollPastEnd(_DSchedOCXEvents_TS0ScrollPastEndEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS0ScrollPastEndDelegate != null) 
                                && helper.m_TS0ScrollPastEndDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            // Releases the COM connection point only when no helper at all
                            // remains.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TS0ScrollPastBeg handler; each call leaves the shared list one entry
        /// longer.
        /// </summary>
        public void add_TS0ScrollPastBeg(_DSchedOCXEvents_TS0ScrollPastBegEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Match key for remove_TS0ScrollPastBeg.
                helper.m_TS0ScrollPastBegDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one TS0ScrollPastBeg handler found by an equal delegate and unadvises it by
        /// its cookie.
        /// </summary>
        public void remove_TS0ScrollPastBeg(_DSchedOCXEvents_TS0ScrollPastBegEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS0ScrollPastBegDelegate != null) 
                                && helper.m_TS0ScrollPastBegDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        // Stops after the removal, because count is stale and the indexes have
                        // shifted.
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TS0MinorSingleClick handler. Because Init is lazy, a provider that never gets a
        /// subscription never looks up a connection point.
        /// </summary>
        public void add_TS0MinorSingleClick(_DSchedOCXEvents_TS0MinorSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stores the handler in the TS0MinorSingleClick field.
                helper.m_TS0MinorSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches the earliest TS0MinorSingleClick helper whose delegate equals the argument.
        /// </summary>
        public void remove_TS0MinorSingleClick(_DSchedOCXEvents_TS0MinorSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS0MinorSingleClickDelegate != null) 
                                && helper.m_TS0MinorSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // True only if this one helper was the whole list before RemoveAt.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TS0MinorRightSingleClick handler by advising a new helper on the shared
        /// connection point.
        /// </summary>
        public void add_TS0MinorRightSingleClick(_DSchedOCXEvents_TS0MinorRightSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                // The out cookie identifies this advise for the matching Unadvise.
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_TS0MinorRightSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one TS0MinorRightSingleClick handler; if its helper was the last one, the
        /// connection point is released and the fields are reset.
        /// </summary>
        public void remove_TS0MinorRightSingleClick(_DSchedOCXEvents_TS0MinorRightSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS0MinorRightSingleClickDelegate != null) 
                                && helper.m_TS0MinorRightSingleClickDelegate.Equals(handler))) {
                        // Drops this helper from the list, so later scans and counts no longer
                        // include it.
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TS0MinorRightDoubleClick handler. No check stops the same delegate from being
        /// added again, and each add makes a new helper.
        /// </summary>
        public void add_TS0MinorRightDoubleClick(_DSchedOCXEvents_TS0MinorRightDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Sets the TS0MinorRightDoubleClick slot, which is matched on removal.
                helper.m_TS0MinorRightDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one TS0MinorRightDoubleClick subscription per call; others with the same
        /// delegate stay advised.
        /// </summary>
        public void remove_TS0MinorRightDoubleClick(_DSchedOCXEvents_TS0MinorRightDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS0MinorRightDoubleClickDelegate != null) 
                                && helper.m_TS0MinorRightDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Example: count 1 means this call empties the list, so the connection
                        // point goes too.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TS0MinorDoubleClick handler. The lock covers Init, so the list that Init
        /// creates is the one the helper is added to.
        /// </summary>
        public void add_TS0MinorDoubleClick(_DSchedOCXEvents_TS0MinorDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // remove_TS0MinorDoubleClick compares this field.
                helper.m_TS0MinorDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first TS0MinorDoubleClick helper that holds an equal delegate.
        /// </summary>
        public void remove_TS0MinorDoubleClick(_DSchedOCXEvents_TS0MinorDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS0MinorDoubleClickDelegate != null) 
                                && helper.m_TS0MinorDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // The helper list is cleared together with the connection point.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TS0MajorSingleClick handler through its own sink helper and cookie.
        /// </summary>
        public void add_TS0MajorSingleClick(_DSchedOCXEvents_TS0MajorSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // The delegate goes into the helper's TS0MajorSingleClick field.
                helper.m_TS0MajorSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one TS0MajorSingleClick subscription. When no helper matches, i reaches count
        /// and the method returns with no change.
        /// </summary>
        public void remove_TS0MajorSingleClick(_DSchedOCXEvents_TS0MajorSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS0MajorSingleClickDelegate != null) 
                                && helper.m_TS0MajorSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Unadvise uses the cookie stored on the removed helper.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TS0MajorRightSingleClick handler, advising the helper first and listing it
        /// last.
        /// </summary>
        public void add_TS0MajorRightSingleClick(_DSchedOCXEvents_TS0MajorRightSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only this slot is set on the helper.
                helper.m_TS0MajorRightSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one TS0MajorRightSingleClick handler. An add made after the final removal
        /// goes through Init again.
        /// </summary>
        public void remove_TS0MajorRightSingleClick(_DSchedOCXEvents_TS0MajorRightSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS0MajorRightSingleClickDelegate != null) 
                                && helper.m_TS0MajorRightSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Whether to release is decided from the total helper count before
                        // removal, not from the helpers of this event alone.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TS0MajorRightDoubleClick handler and appends its helper at the end of the list.
        /// </summary>
        public void add_TS0MajorRightDoubleClick(_DSchedOCXEvents_TS0MajorRightDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stored as the match key for remove_TS0MajorRightDoubleClick.
                helper.m_TS0MajorRightDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches one TS0MajorRightDoubleClick subscription found by delegate equality.
        /// </summary>
        public void remove_TS0MajorRightDoubleClick(_DSchedOCXEvents_TS0MajorRightDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS0MajorRightDoubleClickDelegate != null) 
                                && helper.m_TS0MajorRightDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            // Gives up the runtime's reference to the connection point when the
                            // last helper goes.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TS0MajorDoubleClick handler: lock, lazy Init and Advise, then the helper
        /// joins the list.
        /// </summary>
        public void add_TS0MajorDoubleClick(_DSchedOCXEvents_TS0MajorDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Assigns the TS0MajorDoubleClick slot.
                helper.m_TS0MajorDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first TS0MajorDoubleClick helper whose delegate equals the one passed in.
        /// </summary>
        public void remove_TS0MajorDoubleClick(_DSchedOCXEvents_TS0MajorDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TS0MajorDoubleClickDelegate != null) 
                                && helper.m_TS0MajorDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // After this both fields are null, the state the add methods detect
                            // through m_ConnectionPoint.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TBPullDownEnd handler with its own helper and advise cookie.
        /// </summary>
        public void add_TBPullDownEnd(_DSchedOCXEvents_TBPullDownEndEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Kept in the TBPullDownEnd field for matching on removal.
                helper.m_TBPullDownEndDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one TBPullDownEnd subscription, unadvises its cookie, and releases the
        /// connection point if no helper remains.
        /// </summary>
        public void remove_TBPullDownEnd(_DSchedOCXEvents_TBPullDownEndEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TBPullDownEndDelegate != null) 
                                && helper.m_TBPullDownEndDelegate.Equals(handler))) {
                        // The helper leaves the list before Unadvise is called with its cookie.
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TBPullDown handler. TBPullDown and TBPullDownEnd use separate slots, so the
        /// same delegate added to both gives two helpers.
        /// </summary>
        public void add_TBPullDown(_DSchedOCXEvents_TBPullDownEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only the TBPullDown slot receives the handler.
                helper.m_TBPullDownDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one TBPullDown handler. A helper from add_TBPullDownEnd is passed over when
        /// its TBPullDown slot is empty.
        /// </summary>
        public void remove_TBPullDown(_DSchedOCXEvents_TBPullDownEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TBPullDownDelegate != null) 
                                && helper.m_TBPullDownDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Example: two helpers in the list give count 2, so nothing is released.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TBEndChanged handler, running Init if the provider holds no connection point.
        /// </summary>
        public void add_TBEndChanged(_DSchedOCXEvents_TBEndChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // remove_TBEndChanged compares this field.
                helper.m_TBEndChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches the first TBEndChanged helper whose delegate equals the argument.
        /// </summary>
        public void remove_TBEndChanged(_DSchedOCXEvents_TBEndChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TBEndChangedDelegate != null) 
                                && helper.m_TBEndChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Disconnects just this subscription from the connection point.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TBDurChanged handler by advising a new helper and listing it.
        /// </summary>
        public void add_TBDurChanged(_DSchedOCXEvents_TBDurChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stores the handler in the TBDurChanged slot.
                helper.m_TBDurChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one TBDurChanged handler; duplicates need one call each.
        /// </summary>
        public void remove_TBDurChanged(_DSchedOCXEvents_TBDurChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TBDurChangedDelegate != null) 
                                && helper.m_TBDurChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // count was read before RemoveAt, so 1 means the list is now empty.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TBChanged handler; the new helper is advised on the single shared connection
        /// point.
        /// </summary>
        public void add_TBChanged(_DSchedOCXEvents_TBChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Match key for removal.
                helper.m_TBChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the earliest TBChanged helper with an equal delegate.
        /// </summary>
        public void remove_TBChanged(_DSchedOCXEvents_TBChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TBChangedDelegate != null) 
                                && helper.m_TBChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // Cleared so that Init starts a new list on the next subscription.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a TBChangeBegin handler, with one helper and one cookie per call.
        /// </summary>
        public void add_TBChangeBegin(_DSchedOCXEvents_TBChangeBeginEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Assigns the TBChangeBegin slot.
                helper.m_TBChangeBeginDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one TBChangeBegin handler and releases the connection point if its helper
        /// was the last.
        /// </summary>
        public void remove_TBChangeBegin(_DSchedOCXEvents_TBChangeBeginEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TBChangeBeginDelegate != null) 
                                && helper.m_TBChangeBeginDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        // Stops at the first match, so the shifted indexes are never read.
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a TBBegChanged handler; Init runs first when no connection point is held.
        /// </summary>
        public void add_TBBegChanged(_DSchedOCXEvents_TBBegChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stored in the TBBegChanged field.
                helper.m_TBBegChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches one TBBegChanged subscription by delegate equality.
        /// </summary>
        public void remove_TBBegChanged(_DSchedOCXEvents_TBBegChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_TBBegChangedDelegate != null) 
                                && helper.m_TBBegChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Only a count of 1 before removal leads to releasing the connection
                        // point.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a SchedBackSingleClick handler through a new helper added to the shared list.
        /// </summary>
        public void add_SchedBackSingleClick(_DSchedOCXEvents_SchedBackSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // remove_SchedBackSingleClick matches on this field.
                helper.m_SchedBackSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first SchedBackSingleClick helper whose delegate equals the argument.
        /// </summary>
        public void remove_SchedBackSingleClick(_DSchedOCXEvents_SchedBackSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_SchedBackSingleClickDelegate != null) 
                                && helper.m_SchedBackSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Reverses this helper's Advise using its stored cookie.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a SchedBackRightSingleClick handler with its own advise cookie.
        /// </summary>
        public void add_SchedBackRightSingleClick(_DSchedOCXEvents_SchedBackRightSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only the SchedBackRightSingleClick slot is set.
                helper.m_SchedBackRightSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one SchedBackRightSingleClick handler; with no match, the list is left
        /// unchanged.
        /// </summary>
        public void remove_SchedBackRightSingleClick(_DSchedOCXEvents_SchedBackRightSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_SchedBackRightSingleClickDelegate != null) 
                                && helper.m_SchedBackRightSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Release happens only when this helper was the last one of any event.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a SchedBackRightDoubleClick handler; adding one delegate repeatedly creates
        /// one helper per add.
        /// </summary>
        public void add_SchedBackRightDoubleClick(_DSchedOCXEvents_SchedBackRightDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Match key for remove_SchedBackRightDoubleClick.
                helper.m_SchedBackRightDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one SchedBackRightDoubleClick subscription, the earliest match in the list.
        /// </summary>
        public void remove_SchedBackRightDoubleClick(_DSchedOCXEvents_SchedBackRightDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_SchedBackRightDoubleClickDelegate != null) 
                                && helper.m_SchedBackRightDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            // After this, the next add of any event runs Init again.
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a SchedBackDoubleClick handler by advising a new helper.
        /// </summary>
        public void add_SchedBackDoubleClick(_DSchedOCXEvents_SchedBackDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stores the handler in the SchedBackDoubleClick slot.
                helper.m_SchedBackDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches one SchedBackDoubleClick handler, releasing the connection point if its helper
        /// was the only one listed.
        /// </summary>
        public void remove_SchedBackDoubleClick(_DSchedOCXEvents_SchedBackDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_SchedBackDoubleClickDelegate != null) 
                                && helper.m_SchedBackDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // Nulled together with the connection point.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a ResWidthChanged handler; a first subscription also creates the connection
        /// point and the list.
        /// </summary>
        public void add_ResWidthChanged(_DSchedOCXEvents_ResWidthChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Kept in the ResWidthChanged field.
                helper.m_ResWidthChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first ResWidthChanged helper equal to the argument.
        /// </summary>
        public void remove_ResWidthChanged(_DSchedOCXEvents_ResWidthChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_ResWidthChangedDelegate != null) 
                                && helper.m_ResWidthChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Example: count 1 here means no helper is left after the removal, so the
                        // connection point is released.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a ResViewChanged handler with its own helper and cookie.
        /// </summary>
        public void add_ResViewChanged(_DSchedOCXEvents_ResViewChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                // Advise supplies the cookie that is stored on the next line.
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                helper.m_ResViewChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one ResViewChanged handler found by delegate equality.
        /// </summary>
        public void remove_ResViewChanged(_DSchedOCXEvents_ResViewChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_ResViewChangedDelegate != null) 
                                && helper.m_ResViewChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Unadvise uses this helper's cookie only.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a ResScrollPastEnd handler; the list grows by one.
        /// </summary>
        public void add_ResScrollPastEnd(_DSchedOCXEvents_ResScrollPastEndEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Assigns the ResScrollPastEnd slot.
                helper.m_ResScrollPastEndDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one ResScrollPastEnd subscription, the first with an equal delegate.
        /// </summary>
        public void remove_ResScrollPastEnd(_DSchedOCXEvents_ResScrollPastEndEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_ResScrollPastEndDelegate != null) 
                                && helper.m_ResScrollPastEndDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            // Releases the COM reference once nothing remains advised.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a ResScrollPastBeg handler under the instance lock.
        /// </summary>
        public void add_ResScrollPastBeg(_DSchedOCXEvents_ResScrollPastBegEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Match key for removal.
                helper.m_ResScrollPastBegDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches the earliest ResScrollPastBeg helper with an equal delegate.
        /// </summary>
        public void remove_ResScrollPastBeg(_DSchedOCXEvents_ResScrollPastBegEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_ResScrollPastBegDelegate != null) 
                                && helper.m_ResScrollPastBegDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        // The break keeps the loop off the shifted entries.
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a ResHeightChanged handler through a new advised helper, running Init first
        /// if the connection point is null.
        /// </summary>
        public void add_ResHeightChanged(_DSchedOCXEvents_ResHeightChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // The handler goes into the ResHeightChanged slot that remove_ResHeightChanged
                // tests.
                helper.m_ResHeightChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one ResHeightChanged subscription; duplicates need one call each, and the oldest
        /// goes first.
        /// </summary>
        public void remove_ResHeightChanged(_DSchedOCXEvents_ResHeightChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_ResHeightChangedDelegate != null) 
                                && helper.m_ResHeightChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // True only when the list held this single helper, so the connection point
                        // is no longer needed.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a ResHdrSingleClick handler with its own helper, cookie and list entry.
        /// </summary>
        public void add_ResHdrSingleClick(_DSchedOCXEvents_ResHdrSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only this slot is assigned on the new helper.
                helper.m_ResHdrSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first ResHdrSingleClick helper whose delegate equals the argument; with
        /// no match, nothing changes.
        /// </summary>
        public void remove_ResHdrSingleClick(_DSchedOCXEvents_ResHdrSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_ResHdrSingleClickDelegate != null) 
                                && helper.m_ResHdrSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Undoes this helper's Advise with its own cookie, leaving the other
                        // helpers advised.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a ResHdrRightSingleClick handler under the lock shared with every add and
        /// remove.
        /// </summary>
        public void add_ResHdrRightSingleClick(_DSchedOCXEvents_ResHdrRightSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stored as the match key for remove_ResHdrRightSingleClick.
                helper.m_ResHdrRightSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one ResHdrRightSingleClick subscription found by delegate equality.
        /// </summary>
        public void remove_ResHdrRightSingleClick(_DSchedOCXEvents_ResHdrRightSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_ResHdrRightSingleClickDelegate != null) 
                                && helper.m_ResHdrRightSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Example: one helper for this event plus one for CellGotFocus gives count
                        // 2, so the connection is kept.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a ResHdrRightDoubleClick handler; a new helper is advised even when an equal
        /// delegate is already subscribed.
        /// </summary>
        public void add_ResHdrRightDoubleClick(_DSchedOCXEvents_ResHdrRightDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Fills the ResHdrRightDoubleClick slot.
                helper.m_ResHdrRightDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches the earliest ResHdrRightDoubleClick helper with an equal delegate.
        /// </summary>
        public void remove_ResHdrRightDoubleClick(_DSchedOCXEvents_ResHdrRightDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_ResHdrRightDoubleClickDelegate != null) 
                                && helper.m_ResHdrRightDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // The list is dropped with the connection point and rebuilt by Init on
                            // the next add.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a ResHdrDoubleClick handler by advising a new helper and appending it to the
        /// shared list.
        /// </summary>
        public void add_ResHdrDoubleClick(_DSchedOCXEvents_ResHdrDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // remove_ResHdrDoubleClick compares this field.
                helper.m_ResHdrDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one ResHdrDoubleClick handler, using the cookie saved when it was added.
        /// </summary>
        public void remove_ResHdrDoubleClick(_DSchedOCXEvents_ResHdrDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_ResHdrDoubleClickDelegate != null) 
                                && helper.m_ResHdrDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Compares the count from before RemoveAt, so 1 means the list has just
                        // become empty.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a ResColResized handler; on the first subscription, Init creates the connection
        /// point and list.
        /// </summary>
        public void add_ResColResized(_DSchedOCXEvents_ResColResizedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Kept in the ResColResized field for matching.
                helper.m_ResColResizedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first ResColResized helper whose delegate equals the argument.
        /// </summary>
        public void remove_ResColResized(_DSchedOCXEvents_ResColResizedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_ResColResizedDelegate != null) 
                                && helper.m_ResColResizedDelegate.Equals(handler))) {
                        // Removes the helper at the index where the match was found.
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a ResChanged handler with one new helper and one cookie.
        /// </summary>
        public void add_ResChanged(_DSchedOCXEvents_ResChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only the ResChanged slot is set here.
                helper.m_ResChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one ResChanged subscription; a null argument finds no match.
        /// </summary>
        public void remove_ResChanged(_DSchedOCXEvents_ResChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_ResChangedDelegate != null) 
                                && helper.m_ResChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Any count above 1 keeps the connection point for the helpers that
                        // remain.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a LegendSizeChanged handler through a new helper on the shared connection point.
        /// </summary>
        public void add_LegendSizeChanged(_DSchedOCXEvents_LegendSizeChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Match key for remove_LegendSizeChanged.
                helper.m_LegendSizeChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches the earliest LegendSizeChanged helper with an equal delegate.
        /// </summary>
        public void remove_LegendSizeChanged(_DSchedOCXEvents_LegendSizeChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_LegendSizeChangedDelegate != null) 
                                && helper.m_LegendSizeChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // Nulled along with the connection point, so both are rebuilt together
                            // by Init.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a LegendSingleClick handler; the helper holds its own cookie for later
        /// removal.
        /// </summary>
        public void add_LegendSingleClick(_DSchedOCXEvents_LegendSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stored in the LegendSingleClick slot.
                helper.m_LegendSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one LegendSingleClick handler and may release the connection point.
        /// </summary>
        public void remove_LegendSingleClick(_DSchedOCXEvents_LegendSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_LegendSingleClickDelegate != null) 
                                && helper.m_LegendSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Uses the stored cookie to disconnect only this helper.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a LegendDoubleClick handler by advising a new helper and listing it.
        /// </summary>
        public void add_LegendDoubleClick(_DSchedOCXEvents_LegendDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // The field remove_LegendDoubleClick compares with Equals.
                helper.m_LegendDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first LegendDoubleClick helper that holds an equal delegate.
        /// </summary>
        public void remove_LegendDoubleClick(_DSchedOCXEvents_LegendDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_LegendDoubleClickDelegate != null) 
                                && helper.m_LegendDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Example: if this is the only helper, count is 1, so the connection point
                        // is released.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes an InsertModeChanged handler, running Init first if m_ConnectionPoint is
        /// null.
        /// </summary>
        public void add_InsertModeChanged(_DSchedOCXEvents_InsertModeChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Assigns the InsertModeChanged slot.
                helper.m_InsertModeChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one InsertModeChanged subscription; the scan runs in insertion order.
        /// </summary>
        public void remove_InsertModeChanged(_DSchedOCXEvents_InsertModeChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_InsertModeChangedDelegate != null) 
                                && helper.m_InsertModeChangedDelegate.Equals(handler))) {
                        // Takes the matched helper out of the shared list.
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a HeaderHeightChanged handler with its own helper and cookie.
        /// </summary>
        public void add_HeaderHeightChanged(_DSchedOCXEvents_HeaderHeightChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Kept in the HeaderHeightChanged field.
                helper.m_HeaderHeightChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first HeaderHeightChanged helper whose delegate equals the argument.
        /// </summary>
        public void remove_HeaderHeightChanged(_DSchedOCXEvents_HeaderHeightChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_HeaderHeightChangedDelegate != null) 
                                && helper.m_HeaderHeightChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Release depends on the total helper count before removal, across all
                        // events.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a DisplayModeChanged handler; each call appends one helper.
        /// </summary>
        public void add_DisplayModeChanged(_DSchedOCXEvents_DisplayModeChangedEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Match key for remove_DisplayModeChanged.
                helper.m_DisplayModeChangedDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches one DisplayModeChanged subscription found by delegate equality.
        /// </summary>
        public void remove_DisplayModeChanged(_DSchedOCXEvents_DisplayModeChangedEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_DisplayModeChangedDelegate != null) 
                                && helper.m_DisplayModeChangedDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // Cleared together with the connection point.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a CellSingleClick handler through a new advised helper.
        /// </summary>
        public void add_CellSingleClick(_DSchedOCXEvents_CellSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stores the handler in the CellSingleClick slot.
                helper.m_CellSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the earliest CellSingleClick helper with an equal delegate.
        /// </summary>
        public void remove_CellSingleClick(_DSchedOCXEvents_CellSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_CellSingleClickDelegate != null) 
                                && helper.m_CellSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Disconnects this subscription alone, through its cookie.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a CellRightSingleClick handler under the instance lock.
        /// </summary>
        public void add_CellRightSingleClick(_DSchedOCXEvents_CellRightSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only the CellRightSingleClick slot is set.
                helper.m_CellRightSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one CellRightSingleClick handler; with no match, the list is left as it
        /// was.
        /// </summary>
        public void remove_CellRightSingleClick(_DSchedOCXEvents_CellRightSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_CellRightSingleClickDelegate != null) 
                                && helper.m_CellRightSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // True only if this helper was the sole entry before removal.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a CellRightDoubleClick handler; repeated adds of one delegate each create a helper.
        /// </summary>
        public void add_CellRightDoubleClick(_DSchedOCXEvents_CellRightDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Match key for remove_CellRightDoubleClick.
                helper.m_CellRightDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one CellRightDoubleClick subscription per call.
        /// </summary>
        public void remove_CellRightDoubleClick(_DSchedOCXEvents_CellRightDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_CellRightDoubleClickDelegate != null) 
                                && helper.m_CellRightDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            // Drops the runtime's reference to the connection point now that no
                            // helper uses it.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a CellLostFocus handler with its own helper and cookie.
        /// </summary>
        public void add_CellLostFocus(_DSchedOCXEvents_CellLostFocusEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Fills the CellLostFocus slot.
                helper.m_CellLostFocusDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches the first CellLostFocus helper whose delegate equals the argument.
        /// </summary>
        public void remove_CellLostFocus(_DSchedOCXEvents_CellLostFocusEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_CellLostFocusDelegate != null) 
                                && helper.m_CellLostFocusDelegate.Equals(handler))) {
                        // Removes the matched helper at index i.
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a CellGotFocus handler. CellGotFocus and CellLostFocus use separate slots and
        /// helpers.
        /// </summary>
        public void add_CellGotFocus(_DSchedOCXEvents_CellGotFocusEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stored in the CellGotFocus field.
                helper.m_CellGotFocusDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one CellGotFocus handler. A CellLostFocus helper is passed over when its
        /// CellGotFocus slot is empty.
        /// </summary>
        public void remove_CellGotFocus(_DSchedOCXEvents_CellGotFocusEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_CellGotFocusDelegate != null) 
                                && helper.m_CellGotFocusDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Example: with two helpers, count is 2 here and the connection stays.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a CellDoubleClick handler by advising and listing a new helper.
        /// </summary>
        public void add_CellDoubleClick(_DSchedOCXEvents_CellDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // remove_CellDoubleClick compares this field.
                helper.m_CellDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the earliest CellDoubleClick helper with an equal delegate.
        /// </summary>
        public void remove_CellDoubleClick(_DSchedOCXEvents_CellDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_CellDoubleClickDelegate != null) 
                                && helper.m_CellDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // The list is nulled so that Init rebuilds it with the connection
                            // point.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a BarSingleClick handler with its own cookie on the shared connection point.
        /// </summary>
        public void add_BarSingleClick(_DSchedOCXEvents_BarSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Assigns the BarSingleClick slot.
                helper.m_BarSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one BarSingleClick handler found by delegate equality.
        /// </summary>
        public void remove_BarSingleClick(_DSchedOCXEvents_BarSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarSingleClickDelegate != null) 
                                && helper.m_BarSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Undoes this helper's advise using its stored cookie.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a BarRightSingleClick handler, running Init first if needed.
        /// </summary>
        public void add_BarRightSingleClick(_DSchedOCXEvents_BarRightSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Match key for remove_BarRightSingleClick.
                helper.m_BarRightSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first BarRightSingleClick helper whose delegate equals the argument.
        /// </summary>
        public void remove_BarRightSingleClick(_DSchedOCXEvents_BarRightSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarRightSingleClickDelegate != null) 
                                && helper.m_BarRightSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Only a count of 1 before removal releases the connection point.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a BarRightDoubleClick handler through a new helper.
        /// </summary>
        public void add_BarRightDoubleClick(_DSchedOCXEvents_BarRightDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stored in the BarRightDoubleClick slot.
                helper.m_BarRightDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches one BarRightDoubleClick subscription, the earliest match.
        /// </summary>
        public void remove_BarRightDoubleClick(_DSchedOCXEvents_BarRightDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarRightDoubleClickDelegate != null) 
                                && helper.m_BarRightDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // Nulled together with the connection point.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a BarMidSingleClick handler with one helper and one list entry.
        /// </summary>
        public void add_BarMidSingleClick(_DSchedOCXEvents_BarMidSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only the BarMidSingleClick slot is assigned.
                helper.m_BarMidSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one BarMidSingleClick subscription; duplicates need one call each.
        /// </summary>
        public void remove_BarMidSingleClick(_DSchedOCXEvents_BarMidSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarMidSingleClickDelegate != null) 
                                && helper.m_BarMidSingleClickDelegate.Equals(handler))) {
                        // Takes the matched helper out of the list before unadvising it.
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a BarMidRightSingleClick handler under the instance lock.
        /// </summary>
        public void add_BarMidRightSingleClick(_DSchedOCXEvents_BarMidRightSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Match key for remove_BarMidRightSingleClick.
                helper.m_BarMidRightSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first BarMidRightSingleClick helper with an equal delegate.
        /// </summary>
        public void remove_BarMidRightSingleClick(_DSchedOCXEvents_BarMidRightSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarMidRightSingleClickDelegate != null) 
                                && helper.m_BarMidRightSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Example: count 3 here leaves two helpers, so the connection point stays.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a BarMidRightDoubleClick handler by advising a new helper.
        /// </summary>
        public void add_BarMidRightDoubleClick(_DSchedOCXEvents_BarMidRightDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Fills the BarMidRightDoubleClick slot.
                helper.m_BarMidRightDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one BarMidRightDoubleClick subscription found by delegate equality.
        /// </summary>
        public void remove_BarMidRightDoubleClick(_DSchedOCXEvents_BarMidRightDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarMidRightDoubleClickDelegate != null) 
                                && helper.m_BarMidRightDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            // Releases the connection point once the last helper is gone.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a BarMidDoubleClick handler with its own helper and cookie.
        /// </summary>
        public void add_BarMidDoubleClick(_DSchedOCXEvents_BarMidDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stored in the BarMidDoubleClick field.
                helper.m_BarMidDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches the earliest BarMidDoubleClick helper with an equal delegate.
        /// </summary>
        public void remove_BarMidDoubleClick(_DSchedOCXEvents_BarMidDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarMidDoubleClickDelegate != null) 
                                && helper.m_BarMidDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Cuts this helper's connection only.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a BarEndSingleClick handler, with Init run lazily on the first subscription.
        /// </summary>
        public void add_BarEndSingleClick(_DSchedOCXEvents_BarEndSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // remove_BarEndSingleClick compares this field.
                helper.m_BarEndSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the first BarEndSingleClick helper whose delegate equals the argument.
        /// </summary>
        public void remove_BarEndSingleClick(_DSchedOCXEvents_BarEndSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarEndSingleClickDelegate != null) 
                                && helper.m_BarEndSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // True only when this helper was the whole list.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a BarEndRightSingleClick handler through a new advised helper.
        /// </summary>
        public void add_BarEndRightSingleClick(_DSchedOCXEvents_BarEndRightSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Assigns the BarEndRightSingleClick slot.
                helper.m_BarEndRightSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one BarEndRightSingleClick handler; with no match, nothing changes.
        /// </summary>
        public void remove_BarEndRightSingleClick(_DSchedOCXEvents_BarEndRightSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarEndRightSingleClickDelegate != null) 
                                && helper.m_BarEndRightSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        // Exits after one removal, before the stale count or the shifted indexes
                        // are used.
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a BarEndRightDoubleClick handler, one helper per call.
        /// </summary>
        public void add_BarEndRightDoubleClick(_DSchedOCXEvents_BarEndRightDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Match key for remove_BarEndRightDoubleClick.
                helper.m_BarEndRightDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one BarEndRightDoubleClick subscription, the earliest match.
        /// </summary>
        public void remove_BarEndRightDoubleClick(_DSchedOCXEvents_BarEndRightDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarEndRightDoubleClickDelegate != null) 
                                && helper.m_BarEndRightDoubleClickDelegate.Equals(handler))) {
                        // Removes the matched helper from the shared list.
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a BarEndDoubleClick handler with its own cookie.
        /// </summary>
        public void add_BarEndDoubleClick(_DSchedOCXEvents_BarEndDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stored in the BarEndDoubleClick slot.
                helper.m_BarEndDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches the first BarEndDoubleClick helper with an equal delegate.
        /// </summary>
        public void remove_BarEndDoubleClick(_DSchedOCXEvents_BarEndDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarEndDoubleClickDelegate != null) 
                                && helper.m_BarEndDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            // Gives up the COM reference once no helper remains.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a BarDoubleClick handler by advising and listing a new helper.
        /// </summary>
        public void add_BarDoubleClick(_DSchedOCXEvents_BarDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Only the BarDoubleClick slot is set.
                helper.m_BarDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Unsubscribes one BarDoubleClick handler found by delegate equality.
        /// </summary>
        public void remove_BarDoubleClick(_DSchedOCXEvents_BarDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarDoubleClickDelegate != null) 
                                && helper.m_BarDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Disconnects through this helper's cookie.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a BarBegSingleClick handler under the shared lock.
        /// </summary>
        public void add_BarBegSingleClick(_DSchedOCXEvents_BarBegSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Match key for remove_BarBegSingleClick.
                helper.m_BarBegSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes the earliest BarBegSingleClick helper with an equal delegate.
        /// </summary>
        public void remove_BarBegSingleClick(_DSchedOCXEvents_BarBegSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarBegSingleClickDelegate != null) 
                                && helper.m_BarBegSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // The count from before removal decides whether the connection point is
                        // released.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a BarBegRightSingleClick handler with a dedicated helper.
        /// </summary>
        public void add_BarBegRightSingleClick(_DSchedOCXEvents_BarBegRightSingleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Fills the BarBegRightSingleClick slot.
                helper.m_BarBegRightSingleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one BarBegRightSingleClick subscription.
        /// </summary>
        public void remove_BarBegRightSingleClick(_DSchedOCXEvents_BarBegRightSingleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarBegRightSingleClickDelegate != null) 
                                && helper.m_BarBegRightSingleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // Nulled so the next add rebuilds the list through Init.
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Adds a BarBegRightDoubleClick handler; each add advises a new helper.
        /// </summary>
        public void add_BarBegRightDoubleClick(_DSchedOCXEvents_BarBegRightDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // Stored in the BarBegRightDoubleClick field.
                helper.m_BarBegRightDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Detaches the first BarBegRightDoubleClick helper with an equal delegate.
        /// </summary>
        public void remove_BarBegRightDoubleClick(_DSchedOCXEvents_BarBegRightDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarBegRightDoubleClickDelegate != null) 
                                && helper.m_BarBegRightDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        // Example: count 1 means this removal empties the list, so the connection
                        // point is released.
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Subscribes a BarBegDoubleClick handler through a new helper and cookie.
        /// </summary>
        public void add_BarBegDoubleClick(_DSchedOCXEvents_BarBegDoubleClickEventHandler handler) {
            lock (this) {
                if ((this.m_ConnectionPoint == null)) {
                    this.Init();
                }
                _DSchedOCXEvents_SinkHelper helper = new _DSchedOCXEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(helper, out cookie);
                helper.m_dwCookie = cookie;
                // remove_BarBegDoubleClick compares this field.
                helper.m_BarBegDoubleClickDelegate = handler;
                this.m_aEventSinkHelpers.Add(helper);
            }
        }
        
        /// <summary>
        /// Removes one BarBegDoubleClick subscription, the earliest equal delegate.
        /// </summary>
        public void remove_BarBegDoubleClick(_DSchedOCXEvents_BarBegDoubleClickEventHandler handler) {
            lock (this) {
                int i = 0;
                int count = this.m_aEventSinkHelpers.Count;
                for (
                ; (i < count); i = (i + 1)) {
                    _DSchedOCXEvents_SinkHelper helper = ((_DSchedOCXEvents_SinkHelper)(this.m_aEventSinkHelpers[i]));
                    if (((helper.m_BarBegDoubleClickDelegate != null) 
                                && helper.m_BarBegDoubleClickDelegate.Equals(handler))) {
                        this.m_aEventSinkHelpers.RemoveAt(i);
                        // Undoes only this helper's Advise.
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                        if ((count == 1)) {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Only stores the object as a connection-point container; nothing is looked up or advised
        /// until the first add method runs Init. The cast throws at construction if the object does
        /// not expose that interface.
        /// </summary>
        public _DSchedOCXEvents_EventProvider(object container) {
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.UCOMIConnectionPointContainer)(container));
        }
        
        /// <summary>
        /// Calls the class's Finalize cleanup directly, then tells the garbage collector to skip
        /// the finalizer for this instance, so the cleanup does not run a second time when the
        /// object is collected.
        /// </summary>
        public void Dispose() {
            this.Finalize();
            // If Finalize throws, this line is not reached and the finalizer stays registered.
            System.GC.SuppressFinalize(this);
        }
    }
}
