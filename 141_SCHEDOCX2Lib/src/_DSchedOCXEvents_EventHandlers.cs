/*
 * Declares the .NET delegate types for the scheduling control's COM events. Most parameters are
 * passed by ref, so a value a handler assigns travels back through the call. Only the Shift
 * arguments of KeyUp and KeyDown and all four arguments of the mouse events are by value. Strings
 * are marshaled as BSTR, and every delegate is marked ComVisible(false), which keeps it out of
 * what COM sees of the assembly.
 */
namespace SCHEDOCX2Lib
{
    using System.Runtime.InteropServices;

    // One delegate per event of _DSchedOCXEvents, with the event's own parameters; the event provider and sink helper
    // connect them to the control's connection point.

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarBegDoubleClickEventHandler(ref short TimeBlock);

    /// <summary>
    /// Bar events come in four groups: Beg, End, Mid and the whole bar. Each group has single,
    /// double, right single and right double clicks, and all of them pass only the TimeBlock
    /// number.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarBegRightDoubleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarBegRightSingleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarBegSingleClickEventHandler(ref short TimeBlock);

    /// <summary>
    /// The whole-bar group is split: its double click sits here, and its other three variants
    /// follow the Mid group.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarDoubleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarEndDoubleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarEndRightDoubleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarEndRightSingleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarEndSingleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarMidDoubleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarMidRightDoubleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarMidRightSingleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarMidSingleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarRightDoubleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarRightSingleClickEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_BarSingleClickEventHandler(ref short TimeBlock);

    /// <summary>
    /// Cell events pass the row and the column as ref shorts, so each can only hold values from
    /// -32768 to 32767.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_CellDoubleClickEventHandler(ref short Row, ref short Col);

    /// <summary>
    /// The focus events use the same row and column shape as the cell clicks.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_CellGotFocusEventHandler(ref short Row, ref short Col);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_CellLostFocusEventHandler(ref short Row, ref short Col);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_CellRightDoubleClickEventHandler(ref short Row, ref short Col);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_CellRightSingleClickEventHandler(ref short Row, ref short Col);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_CellSingleClickEventHandler(ref short Row, ref short Col);

    /// <summary>
    /// DisplayModeChanged, HeaderHeightChanged and InsertModeChanged each pass one short by ref,
    /// named after what changed.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_DisplayModeChangedEventHandler(ref short DisplayMode);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_HeaderHeightChangedEventHandler(ref short HeaderHeight);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_InsertModeChangedEventHandler(ref short InsertMode);

    /// <summary>
    /// The legend declares only single and double clicks with a Selection number; there are no
    /// right-button variants.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_LegendDoubleClickEventHandler(ref short Selection);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_LegendSingleClickEventHandler(ref short Selection);

    /// <summary>
    /// LegendSizeChanged passes one short by ref, like the other change events.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_LegendSizeChangedEventHandler(ref short LegendSize);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_ResChangedEventHandler(ref short Resource);

    /// <summary>
    /// ResColResized pairs the column index with a width, both passed by ref.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_ResColResizedEventHandler(ref short Col, ref short ColWidth);

    /// <summary>
    /// The four resource-header click variants pass only the column.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_ResHdrDoubleClickEventHandler(ref short Col);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_ResHdrRightDoubleClickEventHandler(ref short Col);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_ResHdrRightSingleClickEventHandler(ref short Col);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_ResHdrSingleClickEventHandler(ref short Col);

    /// <summary>
    /// ResHeightChanged passes a row and a height.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_ResHeightChangedEventHandler(ref short Row, ref short Height);

    /// <summary>
    /// The resource scroll-past events pass a row and a ScrollType, which arrives as a bare short,
    /// not an enum.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_ResScrollPastBegEventHandler(ref short Row, ref short ScrollType);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_ResScrollPastEndEventHandler(ref short Row, ref short ScrollType);

    /// <summary>
    /// ResViewChanged puts a Direction between the row and the ScrollType. The TS0 and TS1
    /// DateTimeViewChanged events have the same three-parameter shape, with a DateTime string in
    /// the row's place.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_ResViewChangedEventHandler(ref short Row, ref short Direction, ref short ScrollType);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_ResWidthChangedEventHandler(ref short ResWidth);

    /// <summary>
    /// DateTime here is a string parameter marshaled as BSTR, not a System.DateTime, so a handler
    /// receives text. A handler that keeps this parameter name must write System.DateTime in full
    /// to reach the type.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_SchedBackDoubleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short X, ref short Y);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_SchedBackRightDoubleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short X, ref short Y);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_SchedBackRightSingleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short X, ref short Y);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_SchedBackSingleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short X, ref short Y);

    /// <summary>
    /// TBBegChanged and TBEndChanged pass the time block with a DateTime string. TBDurChanged,
    /// declared below, passes a Duration string in its place.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TBBegChangedEventHandler(ref short TimeBlock, [MarshalAs(UnmanagedType.BStr)] ref string DateTime);

    /// <summary>
    /// TimeBlock, ChangeType and Abort are all by ref, so a value the handler assigns to any of
    /// them is passed back when it returns.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TBChangeBeginEventHandler(ref short TimeBlock, ref short ChangeType, ref short Abort);

    /// <summary>
    /// TBChanged carries only the time block, unlike the three changed events around it that add a
    /// string.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TBChangedEventHandler(ref short TimeBlock);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TBDurChangedEventHandler(ref short TimeBlock, [MarshalAs(UnmanagedType.BStr)] ref string Duration);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TBEndChangedEventHandler(ref short TimeBlock, [MarshalAs(UnmanagedType.BStr)] ref string DateTime);

    /// <summary>
    /// TBPullDown passes a short with the same name as the event, plus a Resource. TBPullDownEnd
    /// passes only TBChanged.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TBPullDownEventHandler(ref short TBPullDown, ref short Resource);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TBPullDownEndEventHandler(ref short TBChanged);

    /// <summary>
    /// The TS0 major and minor events come in the same four click variants as the bars. Each passes
    /// a DateTime string with the TSMajor or TSMinor number.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS0MajorDoubleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS0MajorRightDoubleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS0MajorRightSingleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS0MajorSingleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS0MinorDoubleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS0MinorRightDoubleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS0MinorRightSingleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS0MinorSingleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);

    /// <summary>
    /// The TS0 scroll-past events pass a DateTime string where the resource ones pass a row.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS0ScrollPastBegEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short ScrollType);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS0ScrollPastEndEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short ScrollType);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS0DateTimeViewChangedEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short Direction, ref short ScrollType);

    /// <summary>
    /// The size change passes only a Size short by ref.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS0SizeChangedEventHandler(ref short Size);

    /// <summary>
    /// TS1 repeats TS0's signatures one for one. A handler method with the matching signature can
    /// therefore be attached to either, but the delegate types are distinct and can't be converted
    /// into each other.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS1MajorDoubleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS1MajorRightDoubleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS1MajorRightSingleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS1MajorSingleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS1MinorDoubleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS1MinorRightDoubleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS1MinorRightSingleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS1MinorSingleClickEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS1ScrollPastBegEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short ScrollType);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS1ScrollPastEndEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short ScrollType);

    /// <summary>
    /// The TS1 view-changed event has the same three-parameter shape as TS0's.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS1DateTimeViewChangedEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short Direction, ref short ScrollType);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_TS1SizeChangedEventHandler(ref short Size);

    /// <summary>
    /// OnDrawBefore and OnDrawAfter both carry DisplayMode by ref, the same shape as
    /// DisplayModeChanged.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_OnDrawBeforeEventHandler(ref short DisplayMode);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_OnDrawAfterEventHandler(ref short DisplayMode);

    /// <summary>
    /// KeyUp and KeyDown pass KeyCode by ref but Shift by value, so a handler can write a new key
    /// code back but cannot change Shift.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_KeyUpEventHandler(ref short KeyCode, short Shift);

    /// <summary>
    /// KeyPress has only KeyAscii, passed by ref.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_KeyPressEventHandler(ref short KeyAscii);

    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_KeyDownEventHandler(ref short KeyCode, short Shift);

    /// <summary>
    /// The mouse events are the only delegates here with no ref parameter. X and Y are plain ints,
    /// and ComAliasName only records the type library's pixel type name for them.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_MouseUpEventHandler(short Button, short Shift, [ComAliasName("StdType.OLE_XPOS_PIXELS")] int X, [ComAliasName("StdType.OLE_YPOS_PIXELS")] int Y);

    /// <summary>
    /// MouseMove shares MouseUp's signature.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_MouseMoveEventHandler(short Button, short Shift, [ComAliasName("StdType.OLE_XPOS_PIXELS")] int X, [ComAliasName("StdType.OLE_YPOS_PIXELS")] int Y);

    /// <summary>
    /// MouseDown shares the same four by-value parameters as MouseUp and MouseMove.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DSchedOCXEvents_MouseDownEventHandler(short Button, short Shift, [ComAliasName("StdType.OLE_XPOS_PIXELS")] int X, [ComAliasName("StdType.OLE_YPOS_PIXELS")] int Y);

}
