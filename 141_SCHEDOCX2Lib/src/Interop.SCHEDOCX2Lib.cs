/*
 * Declares the late-bound COM contract through which managed code drives a COM control. Each call
 * goes through IDispatch using the number in its DispIdAttribute, so those numbers choose the
 * member that runs, not the method names or their order. Most members are get_/set_ pairs that
 * share one DispId and take a short Index, giving indexed properties over time scales, bars,
 * resources, columns and time blocks. The rest add, find or clear items, or map between screen
 * points and date-time strings. Strings cross as BSTRs, colours as 32-bit OLE_COLOR values, and
 * ref parameters carry results back from the control.
 */
namespace SCHEDOCX2Lib
{
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// ComImport means the runtime provides no implementation: an instance comes only from casting
    /// a COM object that answers this GUID. InterfaceIsIDispatch sends every call through
    /// IDispatch::Invoke by DispId instead of a vtable slot, so changing a DispId quietly sends a
    /// call to another member, while reordering methods changes nothing. FHidden and FDispatchable
    /// repeat the type-library flags, which keep the interface out of object browsers and mark it
    /// as callable by dispatch.
    /// </summary>
    [ComImport]
    [GuidAttribute("7D246A05-1B14-11D2-BEFA-00006E228339")]
    [InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibTypeAttribute(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable)]
    public interface _DSchedOCX {
        
        /// <summary>
        /// Takes no arguments and returns nothing, so no count or status comes back. Any failure
        /// inside the control reaches the caller only as a COMException thrown by the dispatch
        /// call.
        /// </summary>
        [DispIdAttribute(59)]
        void ResClear();
        
        /// <summary>
        /// Same shape as ResClear, with no arguments and no result, but bound to its own DispId,
        /// 82.
        /// </summary>
        [DispIdAttribute(82)]
        void TBClear();
        
        /// <summary>
        /// X and Y are 16-bit shorts, so a point beyond 32767 cannot be passed. The date and time
        /// come back as a BSTR, and the caller must parse that text itself.
        /// </summary>
        [DispIdAttribute(107)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string PointToTime(short X, short Y);
        
        /// <summary>
        /// The date-time goes in as a string and the point comes back through the two ref shorts.
        /// C# requires both to be assigned before the call, so callers pass initialised locals such
        /// as 0 for the control to overwrite. TimeToPointLong at DispId 236 returns the same pair
        /// as ints, for values that do not fit in a short.
        /// </summary>
        [DispIdAttribute(108)]
        void TimeToPoint([MarshalAs(UnmanagedType.BStr)] string DateTime, ref short X, ref short Y);
        
        /// <summary>
        /// Fourteen positional arguments, bound by IDispatch in order, not by name, so two swapped
        /// string or short arguments still compile and dispatch without any error. BackColor and
        /// FontColor are OLE_COLOR values laid out as 0x00BBGGRR, so pure red is 0x000000FF and
        /// pure blue is 0x00FF0000. The call returns a short.
        /// </summary>
        [DispIdAttribute(109)]
        short AddResource(short Index, [MarshalAs(UnmanagedType.BStr)] string ResName, short BarDefault, [MarshalAs(UnmanagedType.BStr)] string User1, [MarshalAs(UnmanagedType.BStr)] string User2, [MarshalAs(UnmanagedType.BStr)] string User3, [MarshalAs(UnmanagedType.BStr)] string User4, short LineHeight, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint BackColor, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint FontColor, [MarshalAs(UnmanagedType.BStr)] string FontName, short FontSizePercent, bool FontBold, bool FontItalic);
        
        /// <summary>
        /// Beg, End and Dur are all strings, and the signature does not show which of them the
        /// control relies on when all three are given. User1 to User4 are free strings passed
        /// through with the block. AddTimeBlock2 at DispId 254 drops Index and adds IgnoreNonWork.
        /// </summary>
        [DispIdAttribute(110)]
        short AddTimeBlock(short Index, short Resource, [MarshalAs(UnmanagedType.BStr)] string Beg, [MarshalAs(UnmanagedType.BStr)] string End, [MarshalAs(UnmanagedType.BStr)] string Dur, short Bar, short Group, [MarshalAs(UnmanagedType.BStr)] string User1, [MarshalAs(UnmanagedType.BStr)] string User2, [MarshalAs(UnmanagedType.BStr)] string User3, [MarshalAs(UnmanagedType.BStr)] string User4);
        
        /// <summary>
        /// At 26 positional arguments this is the longest call here. The order is name, size and
        /// offset percents, colour, pattern, adjustable flag, then text settings and font settings.
        /// Two matching groups follow, for the beginning and then the end: symbol, type, colour,
        /// size percent and offset percent. TextClip, FontBold and FontItalic are bool in this
        /// call, while get_BarTextClip, get_BarFontBold and get_BarFontItalic use short.
        /// </summary>
        [DispIdAttribute(111)]
        short AddBar(short Index, [MarshalAs(UnmanagedType.BStr)] string Name, short SizePercent, short OffsetPercent, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint Color, short Pattern, short Adjustable, short TextPos, short TextField, [MarshalAs(UnmanagedType.BStr)] string TextFormat, bool TextClip, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint FontColor, [MarshalAs(UnmanagedType.BStr)] string FontName, short FontSizePercent, bool FontBold, bool FontItalic, short BegSymbol, short BegType, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint BegColor, short BegSizePercent, short BegOffsetPercent, short EndSymbol, short EndType, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint EndColor, short EndSizePercent, short EndOffsetPercent);
        
        /// <summary>
        /// Both arguments and the result are shorts, so neither a time-block number nor a resource
        /// number above 32767 can be passed or returned.
        /// </summary>
        [DispIdAttribute(112)]
        short FindTimeBlock(short BegTB, short Resource);
        
        /// <summary>
        /// Beg is a ref BSTR, so the control may replace the caller's string on return; keep a copy
        /// if the original start is still needed. FindFreeTimeBlock2 at DispId 271 takes the same
        /// three inputs by value and returns the string instead.
        /// </summary>
        [DispIdAttribute(113)]
        short FindFreeTimeBlock(short Resource, [MarshalAs(UnmanagedType.BStr)] ref string Beg, [MarshalAs(UnmanagedType.BStr)] string Dur);
        
        /// <summary>
        /// Looks up by the name string and returns a short. ResNumFromKey at DispId 244 does the
        /// lookup from a key string instead.
        /// </summary>
        [DispIdAttribute(114)]
        short ResourceNum([MarshalAs(UnmanagedType.BStr)] string Name);
        
        /// <summary>
        /// Takes a 16-bit point and returns a short, with no out parameters.
        /// </summary>
        [DispIdAttribute(115)]
        short PointToResource(short X, short Y);
        
        /// <summary>
        /// Unlike TimeToPoint, this returns a short as well as writing X and Y through ref. Both
        /// ref arguments must be initialised before the call. ResourceToPointLong at DispId 237 has
        /// the same shape with int coordinates.
        /// </summary>
        [DispIdAttribute(116)]
        short ResourceToPoint(short Resource, ref short X, ref short Y);
        
        /// <summary>
        /// Follows the same point-to-number shape as PointToResource, under its own DispId.
        /// </summary>
        [DispIdAttribute(117)]
        short PointToLegend(short X, short Y);
        
        /// <summary>
        /// Mirrors ResourceToPoint: a short result plus two ref shorts. LegendToPointLong at DispId
        /// 238 widens the coordinates to int.
        /// </summary>
        [DispIdAttribute(118)]
        short LegendToPoint(short Legend, ref short X, ref short Y);
        
        /// <summary>
        /// Returns a short and also writes a time-block number into the ref TimeBlock.
        /// PointToBarLong at DispId 239 widens only that out value to int and keeps X and Y as
        /// short.
        /// </summary>
        [DispIdAttribute(119)]
        short PointToBar(short X, short Y, ref short TimeBlock);
        
        /// <summary>
        /// Takes a font-name string and returns a short, the same type that every get_/set_
        /// *FontName pair below stores. Those pairs therefore hold a number, never a name.
        /// </summary>
        [DispIdAttribute(120)]
        short FontNum([MarshalAs(UnmanagedType.BStr)] string FontName);
        
        /// <summary>
        /// The reverse signature of FontNum: a short goes in and a BSTR comes out.
        /// </summary>
        [DispIdAttribute(121)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string FontName(short FontNum);
        
        /// <summary>
        /// First of the indexed properties. get_ and set_ with the same DispId are the read and
        /// write halves of one member, Index selects the element, and set_'s last parameter, p1, is
        /// the new value. Every TS pair from DispId 123 to 156 follows this shape.
        /// </summary>
        [DispIdAttribute(123)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_TSBackColor(short Index);
        
        /// <summary>
        /// p1 is an OLE_COLOR in 0x00BBGGRR form; for example, 0x0000FF00 is pure green.
        /// </summary>
        [DispIdAttribute(123)]
        void set_TSBackColor(short Index, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint p1);
        
        [DispIdAttribute(124)]
        short get_TSBevel(short Index);
        
        [DispIdAttribute(124)]
        void set_TSBevel(short Index, short p1);
        
        [DispIdAttribute(125)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_TSGridColor(short Index);
        
        [DispIdAttribute(125)]
        void set_TSGridColor(short Index, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint p1);
        
        [DispIdAttribute(126)]
        short get_TSGridThickness(short Index);
        
        [DispIdAttribute(126)]
        void set_TSGridThickness(short Index, short p1);
        
        [DispIdAttribute(127)]
        short get_TSMajorPercent(short Index);
        
        [DispIdAttribute(127)]
        void set_TSMajorPercent(short Index, short p1);
        
        [DispIdAttribute(128)]
        short get_TSNumMinorTicks(short Index);
        
        [DispIdAttribute(128)]
        void set_TSNumMinorTicks(short Index, short p1);
        
        [DispIdAttribute(129)]
        short get_TSSizeToTick(short Index);
        
        [DispIdAttribute(129)]
        void set_TSSizeToTick(short Index, short p1);
        
        [DispIdAttribute(130)]
        short get_TSSize(short Index);
        
        [DispIdAttribute(130)]
        void set_TSSize(short Index, short p1);
        
        [DispIdAttribute(131)]
        short get_TSMajor(short Index);
        
        [DispIdAttribute(131)]
        void set_TSMajor(short Index, short p1);
        
        [DispIdAttribute(132)]
        short get_TSMajorCount(short Index);
        
        [DispIdAttribute(132)]
        void set_TSMajorCount(short Index, short p1);
        
        [DispIdAttribute(133)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_TSMajorFontColor(short Index);
        
        [DispIdAttribute(133)]
        void set_TSMajorFontColor(short Index, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint p1);
        
        /// <summary>
        /// Despite the name, this pair reads and writes a short, not a string, in the same form
        /// that FontNum returns.
        /// </summary>
        [DispIdAttribute(134)]
        short get_TSMajorFontName(short Index);
        
        [DispIdAttribute(134)]
        void set_TSMajorFontName(short Index, short p1);
        
        [DispIdAttribute(135)]
        short get_TSMajorFontSizePercent(short Index);
        
        [DispIdAttribute(135)]
        void set_TSMajorFontSizePercent(short Index, short p1);
        
        /// <summary>
        /// Flag-like settings such as bold and italic are passed as short in these pairs, not bool,
        /// even though AddBar and AddResource take bool for the same-named arguments.
        /// </summary>
        [DispIdAttribute(136)]
        short get_TSMajorFontBold(short Index);
        
        [DispIdAttribute(136)]
        void set_TSMajorFontBold(short Index, short p1);
        
        [DispIdAttribute(137)]
        short get_TSMajorFontItalic(short Index);
        
        [DispIdAttribute(137)]
        void set_TSMajorFontItalic(short Index, short p1);
        
        [DispIdAttribute(138)]
        short get_TSMajorFontOrient(short Index);
        
        [DispIdAttribute(138)]
        void set_TSMajorFontOrient(short Index, short p1);
        
        /// <summary>
        /// The format here is a short, while the TSMajorUserFormat pair at DispId 241 carries a
        /// string.
        /// </summary>
        [DispIdAttribute(139)]
        short get_TSMajorFormat(short Index);
        
        [DispIdAttribute(139)]
        void set_TSMajorFormat(short Index, short p1);
        
        [DispIdAttribute(140)]
        short get_TSMajorGrid(short Index);
        
        [DispIdAttribute(140)]
        void set_TSMajorGrid(short Index, short p1);
        
        [DispIdAttribute(141)]
        short get_TSMinor(short Index);
        
        [DispIdAttribute(141)]
        void set_TSMinor(short Index, short p1);
        
        [DispIdAttribute(142)]
        short get_TSMinorCount(short Index);
        
        [DispIdAttribute(142)]
        void set_TSMinorCount(short Index, short p1);
        
        [DispIdAttribute(143)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_TSMinorFontColor(short Index);
        
        [DispIdAttribute(143)]
        void set_TSMinorFontColor(short Index, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint p1);
        
        [DispIdAttribute(144)]
        short get_TSMinorFontName(short Index);
        
        [DispIdAttribute(144)]
        void set_TSMinorFontName(short Index, short p1);
        
        [DispIdAttribute(145)]
        short get_TSMinorFontSizePercent(short Index);
        
        [DispIdAttribute(145)]
        void set_TSMinorFontSizePercent(short Index, short p1);
        
        [DispIdAttribute(146)]
        short get_TSMinorFontBold(short Index);
        
        [DispIdAttribute(146)]
        void set_TSMinorFontBold(short Index, short p1);
        
        [DispIdAttribute(147)]
        short get_TSMinorFontItalic(short Index);
        
        [DispIdAttribute(147)]
        void set_TSMinorFontItalic(short Index, short p1);
        
        [DispIdAttribute(148)]
        short get_TSMinorFontOrient(short Index);
        
        [DispIdAttribute(148)]
        void set_TSMinorFontOrient(short Index, short p1);
        
        [DispIdAttribute(149)]
        short get_TSMinorFormat(short Index);
        
        [DispIdAttribute(149)]
        void set_TSMinorFormat(short Index, short p1);
        
        [DispIdAttribute(150)]
        short get_TSMinorGrid(short Index);
        
        [DispIdAttribute(150)]
        void set_TSMinorGrid(short Index, short p1);
        
        [DispIdAttribute(151)]
        short get_TSRulerLarge(short Index);
        
        [DispIdAttribute(151)]
        void set_TSRulerLarge(short Index, short p1);
        
        [DispIdAttribute(152)]
        short get_TSRulerSmall(short Index);
        
        [DispIdAttribute(152)]
        void set_TSRulerSmall(short Index, short p1);
        
        [DispIdAttribute(153)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_TSRulerColor(short Index);
        
        [DispIdAttribute(153)]
        void set_TSRulerColor(short Index, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint p1);
        
        /// <summary>
        /// Date-time values in the TS pairs are BSTRs in both directions, so callers format and
        /// parse the text themselves.
        /// </summary>
        [DispIdAttribute(154)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TSDateTimeBeg(short Index);
        
        [DispIdAttribute(154)]
        void set_TSDateTimeBeg(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(155)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TSDateTimeEnd(short Index);
        
        [DispIdAttribute(155)]
        void set_TSDateTimeEnd(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        /// <summary>
        /// get_TSDateTimeViewEnd at DispId 240 is declared without a setter, so from managed code
        /// that value can only be read.
        /// </summary>
        [DispIdAttribute(156)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TSDateTimeView(short Index);
        
        [DispIdAttribute(156)]
        void set_TSDateTimeView(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        /// <summary>
        /// The Bar pairs from DispId 157 to 183 index bars with the same short Index that AddBar's
        /// first argument takes.
        /// </summary>
        [DispIdAttribute(157)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_BarName(short Index);
        
        [DispIdAttribute(157)]
        void set_BarName(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        /// <summary>
        /// Size and offset are plain shorts here, while AddBar names the matching arguments
        /// SizePercent and OffsetPercent.
        /// </summary>
        [DispIdAttribute(158)]
        short get_BarSize(short Index);
        
        [DispIdAttribute(158)]
        void set_BarSize(short Index, short p1);
        
        [DispIdAttribute(159)]
        short get_BarOffset(short Index);
        
        [DispIdAttribute(159)]
        void set_BarOffset(short Index, short p1);
        
        [DispIdAttribute(160)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_BarColor(short Index);
        
        [DispIdAttribute(160)]
        void set_BarColor(short Index, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint p1);
        
        [DispIdAttribute(161)]
        short get_BarPattern(short Index);
        
        [DispIdAttribute(161)]
        void set_BarPattern(short Index, short p1);
        
        [DispIdAttribute(162)]
        short get_BarAdjustable(short Index);
        
        [DispIdAttribute(162)]
        void set_BarAdjustable(short Index, short p1);
        
        [DispIdAttribute(163)]
        short get_BarTextPosition(short Index);
        
        [DispIdAttribute(163)]
        void set_BarTextPosition(short Index, short p1);
        
        [DispIdAttribute(164)]
        short get_BarTextField(short Index);
        
        [DispIdAttribute(164)]
        void set_BarTextField(short Index, short p1);
        
        [DispIdAttribute(165)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_BarTextFormat(short Index);
        
        [DispIdAttribute(165)]
        void set_BarTextFormat(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(166)]
        short get_BarTextClip(short Index);
        
        [DispIdAttribute(166)]
        void set_BarTextClip(short Index, short p1);
        
        [DispIdAttribute(167)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_BarFontColor(short Index);
        
        [DispIdAttribute(167)]
        void set_BarFontColor(short Index, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint p1);
        
        [DispIdAttribute(168)]
        short get_BarFontName(short Index);
        
        [DispIdAttribute(168)]
        void set_BarFontName(short Index, short p1);
        
        [DispIdAttribute(169)]
        short get_BarFontSizePercent(short Index);
        
        [DispIdAttribute(169)]
        void set_BarFontSizePercent(short Index, short p1);
        
        [DispIdAttribute(170)]
        short get_BarFontBold(short Index);
        
        [DispIdAttribute(170)]
        void set_BarFontBold(short Index, short p1);
        
        [DispIdAttribute(171)]
        short get_BarFontItalic(short Index);
        
        [DispIdAttribute(171)]
        void set_BarFontItalic(short Index, short p1);
        
        [DispIdAttribute(172)]
        short get_BarBegSymbol(short Index);
        
        [DispIdAttribute(172)]
        void set_BarBegSymbol(short Index, short p1);
        
        [DispIdAttribute(173)]
        short get_BarBegType(short Index);
        
        [DispIdAttribute(173)]
        void set_BarBegType(short Index, short p1);
        
        [DispIdAttribute(174)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_BarBegColor(short Index);
        
        [DispIdAttribute(174)]
        void set_BarBegColor(short Index, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint p1);
        
        [DispIdAttribute(175)]
        short get_BarBegSize(short Index);
        
        [DispIdAttribute(175)]
        void set_BarBegSize(short Index, short p1);
        
        [DispIdAttribute(176)]
        short get_BarBegOffset(short Index);
        
        [DispIdAttribute(176)]
        void set_BarBegOffset(short Index, short p1);
        
        [DispIdAttribute(177)]
        short get_BarEndSymbol(short Index);
        
        [DispIdAttribute(177)]
        void set_BarEndSymbol(short Index, short p1);
        
        [DispIdAttribute(178)]
        short get_BarEndType(short Index);
        
        [DispIdAttribute(178)]
        void set_BarEndType(short Index, short p1);
        
        [DispIdAttribute(179)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_BarEndColor(short Index);
        
        [DispIdAttribute(179)]
        void set_BarEndColor(short Index, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint p1);
        
        [DispIdAttribute(180)]
        short get_BarEndSize(short Index);
        
        [DispIdAttribute(180)]
        void set_BarEndSize(short Index, short p1);
        
        [DispIdAttribute(181)]
        short get_BarEndOffset(short Index);
        
        [DispIdAttribute(181)]
        void set_BarEndOffset(short Index, short p1);
        
        /// <summary>
        /// Declared as a readable and writable short pair, not as a method, so any effect comes
        /// from writing p1 through set_BarDelete.
        /// </summary>
        [DispIdAttribute(182)]
        short get_BarDelete(short Index);
        
        [DispIdAttribute(182)]
        void set_BarDelete(short Index, short p1);
        
        [DispIdAttribute(183)]
        short get_BarInsert(short Index);
        
        [DispIdAttribute(183)]
        void set_BarInsert(short Index, short p1);
        
        /// <summary>
        /// The column pairs for resources, DispIds 184 to 192, are indexed by column, not by
        /// resource. The ResName pairs from DispId 193 onward are indexed by resource.
        /// </summary>
        [DispIdAttribute(184)]
        short get_ResColField(short Index);
        
        [DispIdAttribute(184)]
        void set_ResColField(short Index, short p1);
        
        [DispIdAttribute(185)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ResColFormat(short Index);
        
        [DispIdAttribute(185)]
        void set_ResColFormat(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(186)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ResColLabel(short Index);
        
        [DispIdAttribute(186)]
        void set_ResColLabel(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(187)]
        short get_ResColWidth(short Index);
        
        [DispIdAttribute(187)]
        void set_ResColWidth(short Index, short p1);
        
        [DispIdAttribute(188)]
        short get_ResColAlignment(short Index);
        
        [DispIdAttribute(188)]
        void set_ResColAlignment(short Index, short p1);
        
        [DispIdAttribute(189)]
        short get_ResColVisible(short Index);
        
        [DispIdAttribute(189)]
        void set_ResColVisible(short Index, short p1);
        
        [DispIdAttribute(190)]
        short get_ResColFrozen(short Index);
        
        [DispIdAttribute(190)]
        void set_ResColFrozen(short Index, short p1);
        
        [DispIdAttribute(191)]
        short get_ResColEditable(short Index);
        
        [DispIdAttribute(191)]
        void set_ResColEditable(short Index, short p1);
        
        [DispIdAttribute(192)]
        short get_ResColResizable(short Index);
        
        [DispIdAttribute(192)]
        void set_ResColResizable(short Index, short p1);
        
        /// <summary>
        /// The resource pairs from DispId 193 to 208 carry the same fields that AddResource takes
        /// positionally, and can be read or written one by one.
        /// </summary>
        [DispIdAttribute(193)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ResName(short Index);
        
        [DispIdAttribute(193)]
        void set_ResName(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(194)]
        short get_ResBarDefault(short Index);
        
        [DispIdAttribute(194)]
        void set_ResBarDefault(short Index, short p1);
        
        /// <summary>
        /// User1 to User4 are free BSTR fields; nothing in this interface puts them in any format.
        /// </summary>
        [DispIdAttribute(195)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ResUser1(short Index);
        
        [DispIdAttribute(195)]
        void set_ResUser1(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(196)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ResUser2(short Index);
        
        [DispIdAttribute(196)]
        void set_ResUser2(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(197)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ResUser3(short Index);
        
        [DispIdAttribute(197)]
        void set_ResUser3(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(198)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ResUser4(short Index);
        
        [DispIdAttribute(198)]
        void set_ResUser4(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(199)]
        short get_ResLineHeight(short Index);
        
        [DispIdAttribute(199)]
        void set_ResLineHeight(short Index, short p1);
        
        [DispIdAttribute(200)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_ResBackColor(short Index);
        
        [DispIdAttribute(200)]
        void set_ResBackColor(short Index, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint p1);
        
        [DispIdAttribute(201)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_ResFontColor(short Index);
        
        [DispIdAttribute(201)]
        void set_ResFontColor(short Index, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint p1);
        
        [DispIdAttribute(202)]
        short get_ResFontName(short Index);
        
        [DispIdAttribute(202)]
        void set_ResFontName(short Index, short p1);
        
        [DispIdAttribute(203)]
        short get_ResFontSizePercent(short Index);
        
        [DispIdAttribute(203)]
        void set_ResFontSizePercent(short Index, short p1);
        
        [DispIdAttribute(204)]
        short get_ResFontBold(short Index);
        
        [DispIdAttribute(204)]
        void set_ResFontBold(short Index, short p1);
        
        [DispIdAttribute(205)]
        short get_ResFontItalic(short Index);
        
        [DispIdAttribute(205)]
        void set_ResFontItalic(short Index, short p1);
        
        [DispIdAttribute(206)]
        short get_ResDelete(short Index);
        
        [DispIdAttribute(206)]
        void set_ResDelete(short Index, short p1);
        
        [DispIdAttribute(207)]
        short get_ResInsert(short Index);
        
        [DispIdAttribute(207)]
        void set_ResInsert(short Index, short p1);
        
        /// <summary>
        /// Another flag stored as a short pair, readable and writable like the rest.
        /// </summary>
        [DispIdAttribute(208)]
        short get_ResIsEmpty(short Index);
        
        [DispIdAttribute(208)]
        void set_ResIsEmpty(short Index, short p1);
        
        /// <summary>
        /// Column pairs for time blocks, DispIds 209 to 217, repeat the resource column set: field,
        /// format, label, width, alignment, visible, frozen, editable and resizable.
        /// </summary>
        [DispIdAttribute(209)]
        short get_TBColField(short Index);
        
        [DispIdAttribute(209)]
        void set_TBColField(short Index, short p1);
        
        [DispIdAttribute(210)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TBColFormat(short Index);
        
        [DispIdAttribute(210)]
        void set_TBColFormat(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(211)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TBColLabel(short Index);
        
        [DispIdAttribute(211)]
        void set_TBColLabel(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(212)]
        short get_TBColWidth(short Index);
        
        [DispIdAttribute(212)]
        void set_TBColWidth(short Index, short p1);
        
        [DispIdAttribute(213)]
        short get_TBColAlignment(short Index);
        
        [DispIdAttribute(213)]
        void set_TBColAlignment(short Index, short p1);
        
        [DispIdAttribute(214)]
        short get_TBColVisible(short Index);
        
        [DispIdAttribute(214)]
        void set_TBColVisible(short Index, short p1);
        
        [DispIdAttribute(215)]
        short get_TBColFrozen(short Index);
        
        [DispIdAttribute(215)]
        void set_TBColFrozen(short Index, short p1);
        
        [DispIdAttribute(216)]
        short get_TBColEditable(short Index);
        
        [DispIdAttribute(216)]
        void set_TBColEditable(short Index, short p1);
        
        [DispIdAttribute(217)]
        short get_TBColResizable(short Index);
        
        [DispIdAttribute(217)]
        void set_TBColResizable(short Index, short p1);
        
        /// <summary>
        /// Stores a short resource number for a time block, the same type that the Resource
        /// argument of AddTimeBlock takes.
        /// </summary>
        [DispIdAttribute(218)]
        short get_TBResource(short Index);
        
        [DispIdAttribute(218)]
        void set_TBResource(short Index, short p1);
        
        /// <summary>
        /// Beg, End and Dur for a time block are strings here, as they are in AddTimeBlock.
        /// </summary>
        [DispIdAttribute(219)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TBBeg(short Index);
        
        [DispIdAttribute(219)]
        void set_TBBeg(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(220)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TBEnd(short Index);
        
        [DispIdAttribute(220)]
        void set_TBEnd(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(221)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TBDur(short Index);
        
        [DispIdAttribute(221)]
        void set_TBDur(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(222)]
        short get_TBBar(short Index);
        
        [DispIdAttribute(222)]
        void set_TBBar(short Index, short p1);
        
        [DispIdAttribute(223)]
        short get_TBGroup(short Index);
        
        [DispIdAttribute(223)]
        void set_TBGroup(short Index, short p1);
        
        [DispIdAttribute(224)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TBUser1(short Index);
        
        [DispIdAttribute(224)]
        void set_TBUser1(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(225)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TBUser2(short Index);
        
        [DispIdAttribute(225)]
        void set_TBUser2(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(226)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TBUser3(short Index);
        
        [DispIdAttribute(226)]
        void set_TBUser3(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(227)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TBUser4(short Index);
        
        [DispIdAttribute(227)]
        void set_TBUser4(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(228)]
        short get_TBDelete(short Index);
        
        [DispIdAttribute(228)]
        void set_TBDelete(short Index, short p1);
        
        [DispIdAttribute(229)]
        short get_TBIsEmpty(short Index);
        
        [DispIdAttribute(229)]
        void set_TBIsEmpty(short Index, short p1);
        
        /// <summary>
        /// Indexed by TimeUnitIndex; the pair holds one replaceable string per index.
        /// </summary>
        [DispIdAttribute(231)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TimeUnitStrings(short TimeUnitIndex);
        
        [DispIdAttribute(231)]
        void set_TimeUnitStrings(short TimeUnitIndex, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        /// <summary>
        /// Two indexes, MonthIndex and StringType, select the entry together, so the setter's value
        /// moves to the third position, p2.
        /// </summary>
        [DispIdAttribute(232)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_MonthNameStrings(short MonthIndex, short StringType);
        
        [DispIdAttribute(232)]
        void set_MonthNameStrings(short MonthIndex, short StringType, [MarshalAs(UnmanagedType.BStr)] string p2);
        
        /// <summary>
        /// Same two-index shape as MonthNameStrings, with WeekIndex in place of MonthIndex.
        /// </summary>
        [DispIdAttribute(233)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_WeekDayStrings(short WeekIndex, short StringType);
        
        [DispIdAttribute(233)]
        void set_WeekDayStrings(short WeekIndex, short StringType, [MarshalAs(UnmanagedType.BStr)] string p2);
        
        /// <summary>
        /// Back to a single index, so the setter's value is again p1.
        /// </summary>
        [DispIdAttribute(234)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_QuarterNameStrings(short QuarterIndex);
        
        [DispIdAttribute(234)]
        void set_QuarterNameStrings(short QuarterIndex, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        /// <summary>
        /// Same as TimeToPoint but with int ref coordinates, so values such as 40000, which
        /// overflow a short, can come back intact.
        /// </summary>
        [DispIdAttribute(236)]
        void TimeToPointLong([MarshalAs(UnmanagedType.BStr)] string DateTime, ref int X, ref int Y);
        
        /// <summary>
        /// Returns a short and writes int coordinates, so only the point is widened; the resource
        /// number stays 16-bit.
        /// </summary>
        [DispIdAttribute(237)]
        short ResourceToPointLong(short Resource, ref int X, ref int Y);
        
        [DispIdAttribute(238)]
        short LegendToPointLong(short Legend, ref int X, ref int Y);
        
        /// <summary>
        /// X and Y stay short; only the time-block out value is an int.
        /// </summary>
        [DispIdAttribute(239)]
        short PointToBarLong(short X, short Y, ref int TimeBlock);
        
        [DispIdAttribute(240)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TSDateTimeViewEnd(short Index);
        
        /// <summary>
        /// String format counterpart to the short TSMajorFormat pair at DispId 139.
        /// </summary>
        [DispIdAttribute(241)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TSMajorUserFormat(short Index);
        
        [DispIdAttribute(241)]
        void set_TSMajorUserFormat(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(242)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TSMinorUserFormat(short Index);
        
        [DispIdAttribute(242)]
        void set_TSMinorUserFormat(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        /// <summary>
        /// Per-resource key string. ResNumFromKey at DispId 244 turns such a key back into a short
        /// number.
        /// </summary>
        [DispIdAttribute(243)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ResKey(short Index);
        
        [DispIdAttribute(243)]
        void set_ResKey(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        /// <summary>
        /// Returns a short; the signature gives no separate success flag, so any not-found value is
        /// whatever the control returns in that short.
        /// </summary>
        [DispIdAttribute(244)]
        short ResNumFromKey([MarshalAs(UnmanagedType.BStr)] string strKey);
        
        /// <summary>
        /// Same key pattern as ResKey, applied to time blocks, with TBNumFromKey at DispId 246 as
        /// the lookup.
        /// </summary>
        [DispIdAttribute(245)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_TBKey(short Index);
        
        [DispIdAttribute(245)]
        void set_TBKey(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(246)]
        short TBNumFromKey([MarshalAs(UnmanagedType.BStr)] string strKey);
        
        /// <summary>
        /// Same key pattern for bars, with BarNumFromKey at DispId 248 as the lookup.
        /// </summary>
        [DispIdAttribute(247)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_BarKey(short Index);
        
        [DispIdAttribute(247)]
        void set_BarKey(short Index, [MarshalAs(UnmanagedType.BStr)] string p1);
        
        [DispIdAttribute(248)]
        short BarNumFromKey([MarshalAs(UnmanagedType.BStr)] string strKey);
        
        /// <summary>
        /// Per-time-block short that matches the IgnoreNonWork argument of AddTimeBlock2 and the
        /// iIgnoreNonWork argument of RepeatTimeBlock.
        /// </summary>
        [DispIdAttribute(249)]
        short get_TBIgnoreNonWork(short Index);
        
        [DispIdAttribute(249)]
        void set_TBIgnoreNonWork(short Index, short p1);
        
        /// <summary>
        /// Eleven positional arguments. Unlike AddTimeBlock it takes no Index and ends with
        /// IgnoreNonWork, so calls written for one signature do not fit the other.
        /// </summary>
        [DispIdAttribute(254)]
        short AddTimeBlock2(short Resource, [MarshalAs(UnmanagedType.BStr)] string Beg, [MarshalAs(UnmanagedType.BStr)] string End, [MarshalAs(UnmanagedType.BStr)] string Dur, short Bar, short Group, [MarshalAs(UnmanagedType.BStr)] string User1, [MarshalAs(UnmanagedType.BStr)] string User2, [MarshalAs(UnmanagedType.BStr)] string User3, [MarshalAs(UnmanagedType.BStr)] string User4, short IgnoreNonWork);
        
        /// <summary>
        /// The first seven arguments, from iFrequencyType through iAtWeekends, match those of
        /// NonWorkPeriodAdd and MarkerLineAdd, so one set of repeat settings can be shared between
        /// those calls. The rest mirror AddTimeBlock2: resource, bar, group, four user strings and
        /// the ignore flag. The call returns a short.
        /// </summary>
        [DispIdAttribute(255)]
        short RepeatTimeBlock(short iFrequencyType, short iTimeUnit, short iFrequency, [MarshalAs(UnmanagedType.BStr)] string sStarting, [MarshalAs(UnmanagedType.BStr)] string sEnding, [MarshalAs(UnmanagedType.BStr)] string sDuration, short iAtWeekends, short iResource, short iBar, short iGroup, [MarshalAs(UnmanagedType.BStr)] string User1, [MarshalAs(UnmanagedType.BStr)] string User2, [MarshalAs(UnmanagedType.BStr)] string User3, [MarshalAs(UnmanagedType.BStr)] string User4, short iIgnoreNonWork);
        
        /// <summary>
        /// Takes the shared seven repeat arguments, then a resource number and an OLE_COLOR, and
        /// returns a short.
        /// </summary>
        [DispIdAttribute(256)]
        short NonWorkPeriodAdd(short iFrequencyType, short iTimeUnit, short iFrequency, [MarshalAs(UnmanagedType.BStr)] string sStarting, [MarshalAs(UnmanagedType.BStr)] string sEnding, [MarshalAs(UnmanagedType.BStr)] string sDuration, short iAtWeekends, short iResource, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint clrColor);
        
        /// <summary>
        /// Takes no arguments and returns nothing, the same shape as ResClear and TBClear.
        /// </summary>
        [DispIdAttribute(257)]
        void NonWorkPeriodClear();
        
        /// <summary>
        /// Takes the shared seven repeat arguments, then an OLE_COLOR and a short iPosition, with
        /// no resource argument.
        /// </summary>
        [DispIdAttribute(258)]
        short MarkerLineAdd(short iFrequencyType, short iTimeUnit, short iFrequency, [MarshalAs(UnmanagedType.BStr)] string sStarting, [MarshalAs(UnmanagedType.BStr)] string sEnding, [MarshalAs(UnmanagedType.BStr)] string sDuration, short iAtWeekends, [System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")] uint clrColor, short iPosition);
        
        [DispIdAttribute(259)]
        void MarkerLineClear();
        
        /// <summary>
        /// Takes one short time-block number and returns nothing, so nothing about the change comes
        /// back to the caller.
        /// </summary>
        [DispIdAttribute(260)]
        void NonWorkPeriodTBAdjust(short iTB);
        
        /// <summary>
        /// The NonWordPeriod members at DispIds 262 to 265 are declared as getters only; from
        /// managed code they can only be read, and they change only through NonWorkPeriodAdd and
        /// NonWorkPeriodClear.
        /// </summary>
        [DispIdAttribute(262)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_NonWordPeriodBeg(short iIndex);
        
        [DispIdAttribute(263)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_NonWordPeriodEnd(short iIndex);
        
        [DispIdAttribute(264)]
        short get_NonWordPeriodResource(short iIndex);
        
        [DispIdAttribute(265)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_NonWordPeriodColor(short iIndex);
        
        /// <summary>
        /// The MarkerLine getters at DispIds 267 to 270 are likewise read-only here, and change
        /// only through MarkerLineAdd and MarkerLineClear.
        /// </summary>
        [DispIdAttribute(267)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_MarkerLineBeg(short iIndex);
        
        [DispIdAttribute(268)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_MarkerLineEnd(short iIndex);
        
        [DispIdAttribute(269)]
        short get_MarkerLinePosition(short iIndex);
        
        [DispIdAttribute(270)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("StdType.OLE_COLOR")]
        uint get_MarkerLineColor(short iIndex);
        
        /// <summary>
        /// Returns its result as a BSTR and leaves Beg untouched, unlike FindFreeTimeBlock, which
        /// returns a short and may rewrite Beg through ref.
        /// </summary>
        [DispIdAttribute(271)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string FindFreeTimeBlock2(short Resource, [MarshalAs(UnmanagedType.BStr)] string Beg, [MarshalAs(UnmanagedType.BStr)] string Dur);
        
        /// <summary>
        /// DispId -552 is the standard DISPID_ABOUTBOX that OLE controls use for their about
        /// dialog.
        /// </summary>
        [DispIdAttribute(-552)]
        void AboutBox();
    }
}
