/*
 * Declares the COM dispatch event interface through which a control reports clicks, focus changes,
 * resizes, scrolling, time block edits and redraws to a .NET handler. A handler object
 * implementing this interface is called through IDispatch, and each call is matched to a member by
 * the DispId on that member, not by its name or its place in the declaration. The members hold no
 * shared state, and nothing here fixes an order in which events arrive. Almost every argument is
 * passed by reference, so a handler can write values back to the control's arguments.
 */
namespace SCHEDOCX2Lib
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// InterfaceType(2) is ComInterfaceType.InterfaceIsIDispatch, so calls arrive only through
    /// IDispatch and never through a vtable; ComImport and the Guid bind the interface to the
    /// control's existing event interface, so the Guid must stay exactly as it is.
    /// </summary>
    [ComImport, Guid("7D246A06-1B14-11D2-BEFA-00006E228339"), InterfaceType(2), TypeLibType(0x1000)]
    public interface _DSchedOCXEvents
    {
        /// <summary>
        /// The first sixteen ids, 1 to 0x10, cover single, double, right-button and begin, middle
        /// or end variants of bar clicks, and each passes only the TimeBlock number.
        /// </summary>
        [DispId(1)]
        void BarBegDoubleClick(ref short TimeBlock);
        [DispId(2)]
        void BarBegRightDoubleClick(ref short TimeBlock);
        [DispId(3)]
        void BarBegRightSingleClick(ref short TimeBlock);
        [DispId(4)]
        void BarBegSingleClick(ref short TimeBlock);
        [DispId(5)]
        void BarDoubleClick(ref short TimeBlock);
        [DispId(6)]
        void BarEndDoubleClick(ref short TimeBlock);
        [DispId(7)]
        void BarEndRightDoubleClick(ref short TimeBlock);
        [DispId(8)]
        void BarEndRightSingleClick(ref short TimeBlock);
        [DispId(9)]
        void BarEndSingleClick(ref short TimeBlock);
        [DispId(10)]
        void BarMidDoubleClick(ref short TimeBlock);
        [DispId(11)]
        void BarMidRightDoubleClick(ref short TimeBlock);
        [DispId(12)]
        void BarMidRightSingleClick(ref short TimeBlock);
        [DispId(13)]
        void BarMidSingleClick(ref short TimeBlock);
        [DispId(14)]
        void BarRightDoubleClick(ref short TimeBlock);
        [DispId(15)]
        void BarRightSingleClick(ref short TimeBlock);
        [DispId(0x10)]
        void BarSingleClick(ref short TimeBlock);
        /// <summary>
        /// Cell events pass the row and column as two shorts, in that order.
        /// </summary>
        [DispId(0x11)]
        void CellDoubleClick(ref short Row, ref short Col);
        [DispId(0x12)]
        void CellGotFocus(ref short Row, ref short Col);
        [DispId(0x13)]
        void CellLostFocus(ref short Row, ref short Col);
        /// <summary>
        /// Mixing decimal and hex ids changes nothing: 0x13 is 19, then 20, then 0x15 is 21, and
        /// the custom ids run without gaps from 1 to 0x4c, which is 76.
        /// </summary>
        [DispId(20)]
        void CellRightDoubleClick(ref short Row, ref short Col);
        [DispId(0x15)]
        void CellRightSingleClick(ref short Row, ref short Col);
        [DispId(0x16)]
        void CellSingleClick(ref short Row, ref short Col);
        [DispId(0x17)]
        void DisplayModeChanged(ref short DisplayMode);
        [DispId(0x18)]
        void HeaderHeightChanged(ref short HeaderHeight);
        [DispId(0x19)]
        void InsertModeChanged(ref short InsertMode);
        [DispId(0x1a)]
        void LegendDoubleClick(ref short Selection);
        [DispId(0x1b)]
        void LegendSingleClick(ref short Selection);
        [DispId(0x1c)]
        void LegendSizeChanged(ref short LegendSize);
        [DispId(0x1d)]
        void ResChanged(ref short Resource);
        [DispId(30)]
        void ResColResized(ref short Col, ref short ColWidth);
        [DispId(0x1f)]
        void ResHdrDoubleClick(ref short Col);
        [DispId(0x20)]
        void ResHdrRightDoubleClick(ref short Col);
        [DispId(0x21)]
        void ResHdrRightSingleClick(ref short Col);
        [DispId(0x22)]
        void ResHdrSingleClick(ref short Col);
        [DispId(0x23)]
        void ResHeightChanged(ref short Row, ref short Height);
        [DispId(0x24)]
        void ResScrollPastBeg(ref short Row, ref short ScrollType);
        [DispId(0x25)]
        void ResScrollPastEnd(ref short Row, ref short ScrollType);
        [DispId(0x26)]
        void ResViewChanged(ref short Row, ref short Direction, ref short ScrollType);
        [DispId(0x27)]
        void ResWidthChanged(ref short ResWidth);
        /// <summary>
        /// The date and time arrive as BSTR text rather than as a System.DateTime value, so
        /// handlers must parse the string themselves; X and Y here are by-reference shorts, unlike
        /// the pixel ints of the stock mouse events below.
        /// </summary>
        [DispId(40)]
        void SchedBackDoubleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short X, ref short Y);
        [DispId(0x29)]
        void SchedBackRightDoubleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short X, ref short Y);
        [DispId(0x2a)]
        void SchedBackRightSingleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short X, ref short Y);
        [DispId(0x2b)]
        void SchedBackSingleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short X, ref short Y);
        [DispId(0x2c)]
        void TBBegChanged(ref short TimeBlock, [MarshalAs(UnmanagedType.BStr)] ref string DateTime);
        /// <summary>
        /// Like the other by-reference arguments here, Abort is passed by reference, so any value
        /// the handler assigns is written back to the control's argument when the call returns.
        /// </summary>
        [DispId(0x2d)]
        void TBChangeBegin(ref short TimeBlock, ref short ChangeType, ref short Abort);
        [DispId(0x2e)]
        void TBChanged(ref short TimeBlock);
        [DispId(0x2f)]
        void TBDurChanged(ref short TimeBlock, [MarshalAs(UnmanagedType.BStr)] ref string Duration);
        [DispId(0x30)]
        void TBEndChanged(ref short TimeBlock, [MarshalAs(UnmanagedType.BStr)] ref string DateTime);
        [DispId(0x31)]
        void TBPullDown(ref short TBPullDown, ref short Resource);
        [DispId(50)]
        void TBPullDownEnd(ref short TBChanged);
        /// <summary>
        /// The TS0 group takes ids 0x33 to 0x3e, which is 51 to 62, and pairs a date and time
        /// string with a scale index or scroll values.
        /// </summary>
        [DispId(0x33)]
        void TS0MajorDoubleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);
        [DispId(0x34)]
        void TS0MajorRightDoubleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);
        [DispId(0x35)]
        void TS0MajorRightSingleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);
        [DispId(0x36)]
        void TS0MajorSingleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);
        [DispId(0x37)]
        void TS0MinorDoubleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);
        [DispId(0x38)]
        void TS0MinorRightDoubleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);
        [DispId(0x39)]
        void TS0MinorRightSingleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);
        [DispId(0x3a)]
        void TS0MinorSingleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);
        [DispId(0x3b)]
        void TS0ScrollPastBeg([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short ScrollType);
        [DispId(60)]
        void TS0ScrollPastEnd([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short ScrollType);
        [DispId(0x3d)]
        void TS0DateTimeViewChanged([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short Direction, ref short ScrollType);
        [DispId(0x3e)]
        void TS0SizeChanged(ref short Size);
        /// <summary>
        /// The TS1 group mirrors the TS0 group member for member, with the same signatures and each
        /// id exactly 12 higher: TS0MajorDoubleClick is 0x33 = 51, and this one is 0x3f = 63 = 51 +
        /// 12.
        /// </summary>
        [DispId(0x3f)]
        void TS1MajorDoubleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);
        [DispId(0x40)]
        void TS1MajorRightDoubleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);
        [DispId(0x41)]
        void TS1MajorRightSingleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);
        [DispId(0x42)]
        void TS1MajorSingleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMajor);
        [DispId(0x43)]
        void TS1MinorDoubleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);
        [DispId(0x44)]
        void TS1MinorRightDoubleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);
        [DispId(0x45)]
        void TS1MinorRightSingleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);
        [DispId(70)]
        void TS1MinorSingleClick([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short TSMinor);
        [DispId(0x47)]
        void TS1ScrollPastBeg([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short ScrollType);
        [DispId(0x48)]
        void TS1ScrollPastEnd([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short ScrollType);
        [DispId(0x49)]
        void TS1DateTimeViewChanged([MarshalAs(UnmanagedType.BStr)] ref string DateTime, ref short Direction, ref short ScrollType);
        [DispId(0x4a)]
        void TS1SizeChanged(ref short Size);
        /// <summary>
        /// The draw notifications take the last two custom ids, 75 and 76, and each passes the
        /// display mode by reference.
        /// </summary>
        [DispId(0x4b)]
        void OnDrawBefore(ref short DisplayMode);
        [DispId(0x4c)]
        void OnDrawAfter(ref short DisplayMode);
        /// <summary>
        /// Negative ids are the standard OLE stock event ids: -602 is KeyDown, -603 KeyPress and
        /// -604 KeyUp. Shift is passed by value, so of these arguments only KeyCode or KeyAscii can
        /// be written back.
        /// </summary>
        [DispId(-604)]
        void KeyUp(ref short KeyCode, short Shift);
        [DispId(-603)]
        void KeyPress(ref short KeyAscii);
        [DispId(-602)]
        void KeyDown(ref short KeyCode, short Shift);
        /// <summary>
        /// Ids -605 to -607 are the stock MouseDown, MouseMove and MouseUp events. Every argument
        /// is passed by value, and X and Y are ints aliased to the OLE pixel position types, so
        /// they cover a wider range than the short coordinates of the schedule background events.
        /// </summary>
        [DispId(-607)]
        void MouseUp(short Button, short Shift, [ComAliasName("StdType.OLE_XPOS_PIXELS")] int X, [ComAliasName("StdType.OLE_YPOS_PIXELS")] int Y);
        [DispId(-606)]
        void MouseMove(short Button, short Shift, [ComAliasName("StdType.OLE_XPOS_PIXELS")] int X, [ComAliasName("StdType.OLE_YPOS_PIXELS")] int Y);
        [DispId(-605)]
        void MouseDown(short Button, short Shift, [ComAliasName("StdType.OLE_XPOS_PIXELS")] int X, [ComAliasName("StdType.OLE_YPOS_PIXELS")] int Y);
    }
}
