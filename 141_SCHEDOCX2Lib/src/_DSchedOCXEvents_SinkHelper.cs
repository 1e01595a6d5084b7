/*
 * Receives calls through the _DSchedOCXEvents interface and hands each one to a matching delegate
 * field, so .NET code can handle them without implementing the whole interface. Every method
 * follows one pattern: it reads its own delegate field and, if it is not null, invokes it with the
 * same arguments in the same order. Because most parameters are passed by ref, values a handler
 * assigns flow back to whoever raised the event. The constructor starts every delegate at null and
 * m_dwCookie at 0, so a fresh helper ignores every call until handlers are assigned.
 * ClassInterface None means COM sees only the interfaces the class implements, not a generated
 * class interface.
 */
namespace SCHEDOCX2Lib
{
  [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
  public sealed partial class _DSchedOCXEvents_SinkHelper : _DSchedOCXEvents
  {
    #region event forwarders.
    /// <summary>
    /// KeyCode is forwarded by ref, so a handler that assigns a new value, say 0, changes what the
    /// caller sees after the call returns. Shift is by value, and edits to it stay inside the
    /// handler.
    /// </summary>
    public void KeyUp(ref short KeyCode, short Shift)
    {
      if (m_KeyUpDelegate != null) m_KeyUpDelegate(ref KeyCode, Shift);
    }

    /// <summary>
    /// With no delegate assigned the call is a no-op and KeyAscii comes back unchanged. A handler
    /// that sets it to another code returns that code to the caller.
    /// </summary>
    public void KeyPress(ref short KeyAscii)
    {
      if (m_KeyPressDelegate != null) m_KeyPressDelegate(ref KeyAscii);
    }

    /// <summary>
    /// Matches KeyUp in shape: KeyCode can be rewritten by the handler, while Shift is a read-only
    /// copy.
    /// </summary>
    public void KeyDown(ref short KeyCode, short Shift)
    {
      if (m_KeyDownDelegate != null) m_KeyDownDelegate(ref KeyCode, Shift);
    }

    /// <summary>
    /// All four mouse arguments are passed by value, so unlike the key and draw events a handler
    /// cannot send any value back to the caller through them.
    /// </summary>
    public void MouseUp(short Button, short Shift, int x, int y)
    {
      if (m_MouseUpDelegate != null) m_MouseUpDelegate(Button, Shift, x, y);
    }

    public void MouseMove(short Button, short Shift, int x, int y)
    {
      if (m_MouseMoveDelegate != null) m_MouseMoveDelegate(Button, Shift, x, y);
    }

    public void MouseDown(short Button, short Shift, int x, int y)
    {
      if (m_MouseDownDelegate != null) m_MouseDownDelegate(Button, Shift, x, y);
    }

    /// <summary>
    /// DrawPave is by ref. If the delegate combines several handlers, C# runs them in order on the
    /// same variable, so a value of 1 set by the first is what the second receives.
    /// </summary>
    public void OnDrawAfter(ref short DrawPave)
    {
      if (m_OnDrawAfterDelegate != null) m_OnDrawAfterDelegate(ref DrawPave);
    }

    public void OnDrawBefore(ref short DrawPave)
    {
      if (m_OnDrawBeforeDelegate != null) m_OnDrawBeforeDelegate(ref DrawPave);
    }

    /// <summary>
    /// The TS1 group forwards one-to-one to the m_TS1 delegates, and the TS0 group further down
    /// mirrors it with separate fields. Assigning a TS1 handler has no effect on TS0 calls.
    /// </summary>
    public void TS1SizeChanged(ref short TrackRow)
    {
      if (m_TS1SizeChangedDelegate != null) m_TS1SizeChangedDelegate(ref TrackRow);
    }

    /// <summary>
    /// Three ref arguments are forwarded in the same order: a string and two shorts. A handler may
    /// replace the TrackID string as well as change the row and column.
    /// </summary>
    public void TS1DateTimeViewChanged(ref string TrackID, ref short TrackRow, ref short TrackCol)
    {
      if (m_TS1DateTimeViewChangedDelegate != null) m_TS1DateTimeViewChangedDelegate(ref TrackID, ref TrackRow, ref TrackCol);
    }

    /// <summary>
    /// The scroll-past events pass TrackID and TrackRow by ref. Any exception a handler throws is
    /// not caught here and propagates out of this method to its caller.
    /// </summary>
    public void TS1ScrollPastEnd(ref string TrackID, ref short TrackRow)
    {
      if (m_TS1ScrollPastEndDelegate != null) m_TS1ScrollPastEndDelegate(ref TrackID, ref TrackRow);
    }

    public void TS1ScrollPastBeg(ref string TrackID, ref short TrackRow)
    {
      if (m_TS1ScrollPastBegDelegate != null) m_TS1ScrollPastBegDelegate(ref TrackID, ref TrackRow);
    }

    /// <summary>
    /// The eight click forwarders for TS1 share one signature: TrackID and TrackRow by ref. Minor
    /// and Major, single and double, left and right clicks each have a separate delegate field.
    /// </summary>
    public void TS1MinorSingleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS1MinorSingleClickDelegate != null) m_TS1MinorSingleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS1MinorRightSingleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS1MinorRightSingleClickDelegate != null) m_TS1MinorRightSingleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS1MinorRightDoubleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS1MinorRightDoubleClickDelegate != null) m_TS1MinorRightDoubleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS1MinorDoubleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS1MinorDoubleClickDelegate != null) m_TS1MinorDoubleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS1MajorSingleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS1MajorSingleClickDelegate != null) m_TS1MajorSingleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS1MajorRightSingleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS1MajorRightSingleClickDelegate != null) m_TS1MajorRightSingleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS1MajorRightDoubleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS1MajorRightDoubleClickDelegate != null) m_TS1MajorRightDoubleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS1MajorDoubleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS1MajorDoubleClickDelegate != null) m_TS1MajorDoubleClickDelegate(ref TrackID, ref TrackRow);
    }

    /// <summary>
    /// Mirrors TS1SizeChanged but uses m_TS0SizeChangedDelegate. Only TrackRow is forwarded, and it
    /// is passed by ref.
    /// </summary>
    public void TS0SizeChanged(ref short TrackRow)
    {
      if (m_TS0SizeChangedDelegate != null) m_TS0SizeChangedDelegate(ref TrackRow);
    }

    public void TS0DateTimeViewChanged(ref string TrackID, ref short TrackRow, ref short TrackCol)
    {
      if (m_TS0DateTimeViewChangedDelegate != null) m_TS0DateTimeViewChangedDelegate(ref TrackID, ref TrackRow, ref TrackCol);
    }

    public void TS0ScrollPastEnd(ref string TrackID, ref short TrackRow)
    {
      if (m_TS0ScrollPastEndDelegate != null) m_TS0ScrollPastEndDelegate(ref TrackID, ref TrackRow);
    }

    public void TS0ScrollPastBeg(ref string TrackID, ref short TrackRow)
    {
      if (m_TS0ScrollPastBegDelegate != null) m_TS0ScrollPastBegDelegate(ref TrackID, ref TrackRow);
    }

    /// <summary>
    /// The TS0 click forwarders repeat the TS1 set with their own fields, so one handler can serve
    /// both groups only if it is assigned to both fields.
    /// </summary>
    public void TS0MinorSingleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS0MinorSingleClickDelegate != null) m_TS0MinorSingleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS0MinorRightSingleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS0MinorRightSingleClickDelegate != null) m_TS0MinorRightSingleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS0MinorRightDoubleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS0MinorRightDoubleClickDelegate != null) m_TS0MinorRightDoubleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS0MinorDoubleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS0MinorDoubleClickDelegate != null) m_TS0MinorDoubleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS0MajorSingleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS0MajorSingleClickDelegate != null) m_TS0MajorSingleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS0MajorRightSingleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS0MajorRightSingleClickDelegate != null) m_TS0MajorRightSingleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS0MajorRightDoubleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS0MajorRightDoubleClickDelegate != null) m_TS0MajorRightDoubleClickDelegate(ref TrackID, ref TrackRow);
    }

    public void TS0MajorDoubleClick(ref string TrackID, ref short TrackRow)
    {
      if (m_TS0MajorDoubleClickDelegate != null) m_TS0MajorDoubleClickDelegate(ref TrackID, ref TrackRow);
    }

    /// <summary>
    /// The TB forwarders take TrackRow by ref first and then event-specific values. This one
    /// forwards only the row.
    /// </summary>
    public void TBPullDownEnd(ref short TrackRow)
    {
      if (m_TBPullDownEndDelegate != null) m_TBPullDownEndDelegate(ref TrackRow);
    }

    /// <summary>
    /// Progress is forwarded by ref after TrackRow. A handler's writes to either argument reach the
    /// caller once the delegate returns.
    /// </summary>
    public void TBPullDown(ref short TrackRow, ref short Progress)
    {
      if (m_TBPullDownDelegate != null) m_TBPullDownDelegate(ref TrackRow, ref Progress);
    }

    /// <summary>
    /// The string arguments of TBEndChanged, TBDurChanged and TBBegChanged are by ref, so a handler
    /// can replace the text the caller reads back.
    /// </summary>
    public void TBEndChanged(ref short TrackRow, ref string TaskEnd)
    {
      if (m_TBEndChangedDelegate != null) m_TBEndChangedDelegate(ref TrackRow, ref TaskEnd);
    }

    public void TBDurChanged(ref short TrackRow, ref string TaskDur)
    {
      if (m_TBDurChangedDelegate != null) m_TBDurChangedDelegate(ref TrackRow, ref TaskDur);
    }

    public void TBChanged(ref short TrackRow)
    {
      if (m_TBChangedDelegate != null) m_TBChangedDelegate(ref TrackRow);
    }

    /// <summary>
    /// Proceed is the last by-ref argument. Whatever value the handler leaves in it, for example 0
    /// in place of 1, is the value the caller reads after this call. With no handler it comes back
    /// exactly as passed.
    /// </summary>
    public void TBChangeBegin(ref short TrackRow, ref short ChangeFlags, ref short Proceed)
    {
      if (m_TBChangeBeginDelegate != null) m_TBChangeBeginDelegate(ref TrackRow, ref ChangeFlags, ref Proceed);
    }

    public void TBBegChanged(ref short TrackRow, ref string TaskBeg)
    {
      if (m_TBBegChangedDelegate != null) m_TBBegChangedDelegate(ref TrackRow, ref TaskBeg);
    }

    /// <summary>
    /// The SchedBack forwarders pass SchedName, SchedRow and SchedCol by ref, in that order. Each
    /// click kind has its own delegate field.
    /// </summary>
    public void SchedBackSingleClick(ref string SchedName, ref short SchedRow, ref short SchedCol)
    {
      if (m_SchedBackSingleClickDelegate != null) m_SchedBackSingleClickDelegate(ref SchedName, ref SchedRow, ref SchedCol);
    }

    public void SchedBackRightSingleClick(ref string SchedName, ref short SchedRow, ref short SchedCol)
    {
      if (m_SchedBackRightSingleClickDelegate != null) m_SchedBackRightSingleClickDelegate(ref SchedName, ref SchedRow, ref SchedCol);
    }

    public void SchedBackRightDoubleClick(ref string SchedName, ref short SchedRow, ref short SchedCol)
    {
      if (m_SchedBackRightDoubleClickDelegate != null) m_SchedBackRightDoubleClickDelegate(ref SchedName, ref SchedRow, ref SchedCol);
    }

    public void SchedBackDoubleClick(ref string SchedName, ref short SchedRow, ref short SchedCol)
    {
      if (m_SchedBackDoubleClickDelegate != null) m_SchedBackDoubleClickDelegate(ref SchedName, ref SchedRow, ref SchedCol);
    }

    /// <summary>
    /// The Res forwarders use short row and column arguments, all by ref. This one passes only the
    /// column.
    /// </summary>
    public void ResWidthChanged(ref short ResCol)
    {
      if (m_ResWidthChangedDelegate != null) m_ResWidthChangedDelegate(ref ResCol);
    }

    /// <summary>
    /// ResRow, TopRow and MouseCol reach the handler in that order. Swapping the order of arguments
    /// here would silently mix up what handlers receive, because all three are shorts.
    /// </summary>
    public void ResViewChanged(ref short ResRow, ref short TopRow, ref short MouseCol)
    {
      if (m_ResViewChangedDelegate != null) m_ResViewChangedDelegate(ref ResRow, ref TopRow, ref MouseCol);
    }

    public void ResScrollPastEnd(ref short ResRow, ref short TopRow)
    {
      if (m_ResScrollPastEndDelegate != null) m_ResScrollPastEndDelegate(ref ResRow, ref TopRow);
    }

    public void ResScrollPastBeg(ref short ResRow, ref short TopRow)
    {
      if (m_ResScrollPastBegDelegate != null) m_ResScrollPastBegDelegate(ref ResRow, ref TopRow);
    }

    /// <summary>
    /// ResHeight travels by ref with the row, so a handler may adjust the height value returned to
    /// the caller.
    /// </summary>
    public void ResHeightChanged(ref short ResRow, ref short ResHeight)
    {
      if (m_ResHeightChangedDelegate != null) m_ResHeightChangedDelegate(ref ResRow, ref ResHeight);
    }

    public void ResHdrSingleClick(ref short ResRow)
    {
      if (m_ResHdrSingleClickDelegate != null) m_ResHdrSingleClickDelegate(ref ResRow);
    }

    public void ResHdrRightSingleClick(ref short ResRow)
    {
      if (m_ResHdrRightSingleClickDelegate != null) m_ResHdrRightSingleClickDelegate(ref ResRow);
    }

    public void ResHdrRightDoubleClick(ref short ResRow)
    {
      if (m_ResHdrRightDoubleClickDelegate != null) m_ResHdrRightDoubleClickDelegate(ref ResRow);
    }

    public void ResHdrDoubleClick(ref short ResRow)
    {
      if (m_ResHdrDoubleClickDelegate != null) m_ResHdrDoubleClickDelegate(ref ResRow);
    }

    /// <summary>
    /// ColNum and NewWidth are both shorts passed by ref. A handler that changes NewWidth sends its
    /// value back to the caller.
    /// </summary>
    public void ResColResized(ref short ColNum, ref short NewWidth)
    {
      if (m_ResColResizedDelegate != null) m_ResColResizedDelegate(ref ColNum, ref NewWidth);
    }

    public void ResChanged(ref short ResRow)
    {
      if (m_ResChangedDelegate != null) m_ResChangedDelegate(ref ResRow);
    }

    /// <summary>
    /// Each Legend forwarder takes only TrackRow by ref and checks its own delegate before invoking
    /// it.
    /// </summary>
    public void LegendSizeChanged(ref short TrackRow)
    {
      if (m_LegendSizeChangedDelegate != null) m_LegendSizeChangedDelegate(ref TrackRow);
    }

    public void LegendSingleClick(ref short TrackRow)
    {
      if (m_LegendSingleClickDelegate != null) m_LegendSingleClickDelegate(ref TrackRow);
    }

    public void LegendDoubleClick(ref short TrackRow)
    {
      if (m_LegendDoubleClickDelegate != null) m_LegendDoubleClickDelegate(ref TrackRow);
    }

    /// <summary>
    /// The mode and height change forwarders each pass a single short by ref to their own delegate.
    /// </summary>
    public void InsertModeChanged(ref short NewInsertStyle)
    {
      if (m_InsertModeChangedDelegate != null) m_InsertModeChangedDelegate(ref NewInsertStyle);
    }

    public void HeaderHeightChanged(ref short HdrHeight)
    {
      if (m_HeaderHeightChangedDelegate != null) m_HeaderHeightChangedDelegate(ref HdrHeight);
    }

    public void DisplayModeChanged(ref short DispMode)
    {
      if (m_DisplayModeChangedDelegate != null) m_DisplayModeChangedDelegate(ref DispMode);
    }

    /// <summary>
    /// The Cell forwarders pass TrackRow and TrackCol by ref. Focus changes are forwarded the same
    /// way as clicks, each to its own field.
    /// </summary>
    public void CellSingleClick(ref short TrackRow, ref short TrackCol)
    {
      if (m_CellSingleClickDelegate != null) m_CellSingleClickDelegate(ref TrackRow, ref TrackCol);
    }

    public void CellRightSingleClick(ref short TrackRow, ref short TrackCol)
    {
      if (m_CellRightSingleClickDelegate != null) m_CellRightSingleClickDelegate(ref TrackRow, ref TrackCol);
    }

    public void CellRightDoubleClick(ref short TrackRow, ref short TrackCol)
    {
      if (m_CellRightDoubleClickDelegate != null) m_CellRightDoubleClickDelegate(ref TrackRow, ref TrackCol);
    }

    public void CellLostFocus(ref short TrackRow, ref short TrackCol)
    {
      if (m_CellLostFocusDelegate != null) m_CellLostFocusDelegate(ref TrackRow, ref TrackCol);
    }

    public void CellGotFocus(ref short TrackRow, ref short TrackCol)
    {
      if (m_CellGotFocusDelegate != null) m_CellGotFocusDelegate(ref TrackRow, ref TrackCol);
    }

    public void CellDoubleClick(ref short TrackRow, ref short TrackCol)
    {
      if (m_CellDoubleClickDelegate != null) m_CellDoubleClickDelegate(ref TrackRow, ref TrackCol);
    }

    /// <summary>
    /// The Bar forwarders take TrackRow by ref. Separate fields exist for the whole bar and for its
    /// Beg, Mid and End parts, so a whole-bar handler is not invoked for a part click.
    /// </summary>
    public void BarSingleClick(ref short TrackRow)
    {
      if (m_BarSingleClickDelegate != null) m_BarSingleClickDelegate(ref TrackRow);
    }

    public void BarRightSingleClick(ref short TrackRow)
    {
      if (m_BarRightSingleClickDelegate != null) m_BarRightSingleClickDelegate(ref TrackRow);
    }

    public void BarRightDoubleClick(ref short TrackRow)
    {
      if (m_BarRightDoubleClickDelegate != null) m_BarRightDoubleClickDelegate(ref TrackRow);
    }

    /// <summary>
    /// The Mid part uses four fields, for single, double, right single and right double clicks.
    /// Each needs its own assignment.
    /// </summary>
    public void BarMidSingleClick(ref short TrackRow)
    {
      if (m_BarMidSingleClickDelegate != null) m_BarMidSingleClickDelegate(ref TrackRow);
    }

    public void BarMidRightSingleClick(ref short TrackRow)
    {
      if (m_BarMidRightSingleClickDelegate != null) m_BarMidRightSingleClickDelegate(ref TrackRow);
    }

    public void BarMidRightDoubleClick(ref short TrackRow)
    {
      if (m_BarMidRightDoubleClickDelegate != null) m_BarMidRightDoubleClickDelegate(ref TrackRow);
    }

    public void BarMidDoubleClick(ref short TrackRow)
    {
      if (m_BarMidDoubleClickDelegate != null) m_BarMidDoubleClickDelegate(ref TrackRow);
    }

    /// <summary>
    /// The End part has the same four click kinds as Mid, forwarded to the m_BarEnd fields.
    /// </summary>
    public void BarEndSingleClick(ref short TrackRow)
    {
      if (m_BarEndSingleClickDelegate != null) m_BarEndSingleClickDelegate(ref TrackRow);
    }

    public void BarEndRightSingleClick(ref short TrackRow)
    {
      if (m_BarEndRightSingleClickDelegate != null) m_BarEndRightSingleClickDelegate(ref TrackRow);
    }

    public void BarEndRightDoubleClick(ref short TrackRow)
    {
      if (m_BarEndRightDoubleClickDelegate != null) m_BarEndRightDoubleClickDelegate(ref TrackRow);
    }

    public void BarEndDoubleClick(ref short TrackRow)
    {
      if (m_BarEndDoubleClickDelegate != null) m_BarEndDoubleClickDelegate(ref TrackRow);
    }

    /// <summary>
    /// The whole bar has its own double-click field, m_BarDoubleClickDelegate, separate from the
    /// per-part double-click fields.
    /// </summary>
    public void BarDoubleClick(ref short TrackRow)
    {
      if (m_BarDoubleClickDelegate != null) m_BarDoubleClickDelegate(ref TrackRow);
    }

    /// <summary>
    /// The Beg part starts the last group of four click forwarders, which follow the same pattern
    /// as Mid and End.
    /// </summary>
    public void BarBegSingleClick(ref short TrackRow)
    {
      if (m_BarBegSingleClickDelegate != null) m_BarBegSingleClickDelegate(ref TrackRow);
    }

    public void BarBegRightSingleClick(ref short TrackRow)
    {
      if (m_BarBegRightSingleClickDelegate != null) m_BarBegRightSingleClickDelegate(ref TrackRow);
    }

    public void BarBegRightDoubleClick(ref short TrackRow)
    {
      if (m_BarBegRightDoubleClickDelegate != null) m_BarBegRightDoubleClickDelegate(ref TrackRow);
    }

    /// <summary>
    /// The last forwarder, like every method above, does nothing when its field is null, and the
    /// caller gets the ref argument back unchanged.
    /// </summary>
    public void BarBegDoubleClick(ref short TrackRow)
    {
      if (m_BarBegDoubleClickDelegate != null) m_BarBegDoubleClickDelegate(ref TrackRow);
    }
    #endregion

    #region Simple sink support.
    //constructor
    internal _DSchedOCXEvents_SinkHelper()
    {
      // m_dwCookie starts at 0. This constructor never assigns it any other value.
      m_dwCookie            = 0;
      // Every delegate field is set to null, so each forwarder above skips its handler until a
      // caller assigns a delegate to that field.
      m_KeyUpDelegate = null;
      m_KeyPressDelegate = null;
      m_KeyDownDelegate = null;
      m_MouseUpDelegate = null;
      m_MouseMoveDelegate = null;
      m_MouseDownDelegate = null;
      m_OnDrawAfterDelegate = null;
      m_OnDrawBeforeDelegate = null;
      m_TS1SizeChangedDelegate = null;
      m_TS1DateTimeViewChangedDelegate = null;
      m_TS1ScrollPastEndDelegate = null;
      m_TS1ScrollPastBegDelegate = null;
      m_TS1MinorSingleClickDelegate = null;
      m_TS1MinorRightSingleClickDelegate = null;
      m_TS1MinorRightDoubleClickDelegate = null;
      m_TS1MinorDoubleClickDelegate = null;
      m_TS1MajorSingleClickDelegate = null;
      m_TS1MajorRightSingleClickDelegate = null;
      m_TS1MajorRightDoubleClickDelegate = null;
      m_TS1MajorDoubleClickDelegate = null;
      m_TS0SizeChangedDelegate = null;
      m_TS0DateTimeViewChangedDelegate = null;
      m_TS0ScrollPastEndDelegate = null;
      m_TS0ScrollPastBegDelegate = null;
      m_TS0MinorSingleClickDelegate = null;
      m_TS0MinorRightSingleClickDelegate = null;
      m_TS0MinorRightDoubleClickDelegate = null;
      m_TS0MinorDoubleClickDelegate = null;
      m_TS0MajorSingleClickDelegate = null;
      m_TS0MajorRightSingleClickDelegate = null;
      m_TS0MajorRightDoubleClickDelegate = null;
      m_TS0MajorDoubleClickDelegate = null;
      m_TBPullDownEndDelegate = null;
      m_TBPullDownDelegate = null;
      m_TBEndChangedDelegate = null;
      m_TBDurChangedDelegate = null;
      m_TBChangedDelegate = null;
      m_TBChangeBeginDelegate = null;
      m_TBBegChangedDelegate = null;
      m_SchedBackSingleClickDelegate = null;
      m_SchedBackRightSingleClickDelegate = null;
      m_SchedBackRightDoubleClickDelegate = null;
      m_SchedBackDoubleClickDelegate = null;
      m_ResWidthChangedDelegate = null;
      m_ResViewChangedDelegate = null;
      m_ResScrollPastEndDelegate = null;
      m_ResScrollPastBegDelegate = null;
      m_ResHeightChangedDelegate = null;
      m_ResHdrSingleClickDelegate = null;
      m_ResHdrRightSingleClickDelegate = null;
      m_ResHdrRightDoubleClickDelegate = null;
      m_ResHdrDoubleClickDelegate = null;
      m_ResColResizedDelegate = null;
      m_ResChangedDelegate = null;
      m_LegendSizeChangedDelegate = null;
      m_LegendSingleClickDelegate = null;
      m_LegendDoubleClickDelegate = null;
      m_InsertModeChangedDelegate = null;
      m_HeaderHeightChangedDelegate = null;
      m_DisplayModeChangedDelegate = null;
      m_CellSingleClickDelegate = null;
      m_CellRightSingleClickDelegate = null;
      m_CellRightDoubleClickDelegate = null;
      m_CellLostFocusDelegate = null;
      m_CellGotFocusDelegate = null;
      m_CellDoubleClickDelegate = null;
      m_BarSingleClickDelegate = null;
      m_BarRightSingleClickDelegate = null;
      m_BarRightDoubleClickDelegate = null;
      m_BarMidSingleClickDelegate = null;
      m_BarMidRightSingleClickDelegate = null;
      m_BarMidRightDoubleClickDelegate = null;
      m_BarMidDoubleClickDelegate = null;
      m_BarEndSingleClickDelegate = null;
      m_BarEndRightSingleClickDelegate = null;
      m_BarEndRightDoubleClickDelegate = null;
      m_BarEndDoubleClickDelegate = null;
      m_BarDoubleClickDelegate = null;
      m_BarBegSingleClickDelegate = null;
      m_BarBegRightSingleClickDelegate = null;
      m_BarBegRightDoubleClickDelegate = null;
      // The constructor is internal, so only code in the same assembly can create a helper and set
      // its fields.
      m_BarBegDoubleClickDelegate = null;
    }
    #endregion
  }
}
