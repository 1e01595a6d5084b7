/*
 * Holds the COM connection point state of an event provider: the connection point container, the
 * connection point, and the sink helpers whose cookies Finalize unadvises before it releases the
 * connection point.
 */
namespace SCHEDOCX2Lib {
    
    internal sealed partial class _DSchedOCXEvents_EventProvider {
        private System.Runtime.InteropServices.UCOMIConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Each entry is a sink helper carrying the cookie from its advise; Finalize passes each
        /// cookie to Unadvise.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        private System.Runtime.InteropServices.UCOMIConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Cuts every connection still advised and releases the connection point; Dispose runs it.
        /// </summary>
#pragma warning disable CS0465
        private void Finalize() {
#pragma warning restore CS0465
            lock (this) {
                // A null connection point means teardown already ran or nothing was connected, so
                // repeated calls do nothing.
                if ((this.m_ConnectionPoint == null)) {
                    return;
                }
                // Exceptions from Unadvise or the release are swallowed, so the fields below still
                // get cleared.
                try {
                    foreach (_DSchedOCXEvents_SinkHelper helper in this.m_aEventSinkHelpers) {
                        this.m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                    }
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                }
                catch (System.Exception) {
                }
                // Clearing here makes any later call stop at the null check.
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
            }
        }
    }
}
