/*
 * Exposes a native COM calendar view object to .NET as a set of properties (colors, day-header
 * formats, pixel limits, time-scale bounds) and calls for selection, clipboard, undo and hit
 * testing. ComImport with InterfaceType 2 (dispatch only) means every member call is routed
 * through IDispatch::Invoke using the number in its DispId attribute. The DispIds, not the member
 * names or the order of declaration, decide which native member runs. InternalCall means there is
 * no managed body: the runtime forwards each call to the COM object behind the reference.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Casting a runtime callable wrapper to this interface queries the native object for this
    /// GUID, so changing the GUID makes the cast fail with InvalidCastException; TypeLibType 0x1000
    /// is TypeLibTypeFlags.FDispatchable.
    /// </summary>
    [ComImport, Guid("C0DE1850-4CFE-4F7A-8EBC-13135C0FAF4F"), InterfaceType((short) 2), TypeLibType(0x1000)]
    public interface CalendarTimeLineView
    {
        /// <summary>
        /// A getter and setter share one DispId because IDispatch tells them apart by the
        /// property-get or property-put flag, not by the number.
        /// </summary>
        [DispId(50)]
        string DayHeaderFormatLong { [MethodImpl(MethodImplOptions.InternalCall), DispId(50)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(50)] set; }

        [DispId(1)]
        int MaxPixelsForEvent { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] set; }

        [DispId(3)]
        int MaxPixelsForEvent_ScaleWeek { [MethodImpl(MethodImplOptions.InternalCall), DispId(3)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(3)] set; }

        /// <summary>
        /// Colors are OLE_COLOR values carried as uint; in plain RGB form the low byte is red, then
        /// green, then blue, so pure red is 0x000000FF and pure blue is 0x00FF0000, the form that
        /// System.Drawing.ColorTranslator.ToOle returns as an int.
        /// </summary>
        [ComAliasName("stdole.OLE_COLOR"), DispId(0xd)]
        uint BackgroundColor { [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(0xd)] set; }

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(111)]
        void SelectViewEvent([MarshalAs(UnmanagedType.Interface)] CalendarViewEvent ViewEvent, bool Select);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(112)]
        void UnselectAllEvents();
        [ComAliasName("stdole.OLE_COLOR"), DispId(5)]
        uint EventBarColor { [MethodImpl(MethodImplOptions.InternalCall), DispId(5)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(5)] set; }

        [DispId(6), ComAliasName("stdole.OLE_COLOR")]
        uint EventBarLineColor { [MethodImpl(MethodImplOptions.InternalCall), DispId(6)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(6)] set; }

        [DispId(65)]
        string DayHeaderFormatShortest { [MethodImpl(MethodImplOptions.InternalCall), DispId(65)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(65)] set; }

        /// <summary>
        /// Read-only here, so replacing the resource set goes through the separate
        /// SetMultipleResources call under DispId 131, not through an assignment.
        /// </summary>
        [DispId(130)]
        CalendarResources MultipleResources { [DispId(130), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(55)]
        string DayHeaderFormatMiddle { [MethodImpl(MethodImplOptions.InternalCall), DispId(55)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(55)] set; }

        [DispId(9), ComAliasName("stdole.OLE_COLOR")]
        uint ScaleHighlightColor { [MethodImpl(MethodImplOptions.InternalCall), DispId(9)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(9)] set; }

        /// <summary>
        /// DateTime travels as an OLE Automation date, a double counting days with the time of day
        /// as a fraction, so 08:30 becomes 0.3541666 of a day and sub-millisecond ticks do not
        /// survive the round trip.
        /// </summary>
        [DispId(15)]
        DateTime TimeScaleMinTime { [MethodImpl(MethodImplOptions.InternalCall), DispId(15)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(15)] set; }

        [DispId(17)]
        int TimeScaleID { [MethodImpl(MethodImplOptions.InternalCall), DispId(17)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(17)] set; }

        [DispId(2)]
        int MaxPixelsForEvent_ScaleDay { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] set; }

        [ComAliasName("stdole.OLE_COLOR"), DispId(11)]
        uint SelectedBackgroundColor { [MethodImpl(MethodImplOptions.InternalCall), DispId(11)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(11)] set; }

        [DispId(14), ComAliasName("stdole.OLE_COLOR")]
        uint TextColor { [MethodImpl(MethodImplOptions.InternalCall), DispId(14)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(14)] set; }

        [DispId(60)]
        string DayHeaderFormatShort { [MethodImpl(MethodImplOptions.InternalCall), DispId(60)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(60)] set; }

        [ComAliasName("stdole.OLE_COLOR"), DispId(12)]
        uint SelectedTextColor { [MethodImpl(MethodImplOptions.InternalCall), DispId(12)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(12)] set; }

        [ComAliasName("stdole.OLE_COLOR"), DispId(7)]
        uint ScaleBackgroundColor { [MethodImpl(MethodImplOptions.InternalCall), DispId(7)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(7)] set; }

        [DispId(8), ComAliasName("stdole.OLE_COLOR")]
        uint ScaleBorderColor { [MethodImpl(MethodImplOptions.InternalCall), DispId(8)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(8)] set; }

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(98)]
        void ResetSelection();
        /// <summary>
        /// The Can* properties have getters only, so only the native object decides their values
        /// and callers can just read them.
        /// </summary>
        [DispId(133)]
        bool CanStartEdit { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(133)] get; }

        [DispId(4)]
        bool SeparateGroup { [MethodImpl(MethodImplOptions.InternalCall), DispId(4)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(4)] set; }

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(129)]
        void Redo();
        [DispId(120)]
        bool CanCut { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(120)] get; }

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(128)]
        void Undo();
        [DispId(16)]
        DateTime TimeScaleMaxTime { [MethodImpl(MethodImplOptions.InternalCall), DispId(16)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(16)] set; }

        /// <summary>
        /// Despite its verb-like name this is a property getter, so C# reads it without
        /// parentheses, and each read is a separate dispatch call that returns a collection
        /// interface.
        /// </summary>
        [DispId(110)]
        CalendarViewEvents GetSelectedEvents { [DispId(110), MethodImpl(MethodImplOptions.InternalCall | MethodImplOptions.PreserveSig)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(132)]
        CalendarViewSelection Selection { [DispId(132), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(10), ComAliasName("stdole.OLE_COLOR")]
        uint ScaleTextColor { [MethodImpl(MethodImplOptions.InternalCall), DispId(10)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(10)] set; }

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(113)]
        void EnableVScroll(bool bEnable);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(125)]
        void Cut();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(126)]
        void Copy();
        /// <summary>
        /// TypeLibFunc 0x40 is TypeLibFuncFlags.FHidden, which hides the member from type-library
        /// browsers but still leaves it callable through its DispId.
        /// </summary>
        [DispId(99), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), TypeLibFunc(0x40)]
        void SetSelection(DateTime Begin, DateTime End, bool AllDay);
        [DispId(131), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void SetMultipleResources([MarshalAs(UnmanagedType.Interface)] CalendarResources MultipleResources);
        [DispId(121)]
        bool CanCopy { [DispId(121), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }

        [DispId(122)]
        bool CanPaste { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(122)] get; }

        [DispId(123)]
        bool CanUndo { [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(123)] get; }

        [DispId(124)]
        bool CanRedo { [DispId(124), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }

        /// <summary>
        /// The three out values arrive as VARIANTs boxed into object, and the signature does not
        /// fix their types, so callers must test or cast them, for example (DateTime)Begin, before
        /// use.
        /// </summary>
        [DispId(150), TypeLibFunc(0x40), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool GetSelectionV([MarshalAs(UnmanagedType.Struct)] out object Begin, [MarshalAs(UnmanagedType.Struct)] out object End, [MarshalAs(UnmanagedType.Struct)] out object AllDay);
        /// <summary>
        /// Because the parameters are ref, the caller must initialise all three variables before
        /// the call; they are passed by reference so the native side can write back into them.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), TypeLibFunc(0x40), DispId(100)]
        bool GetSelection(ref DateTime Begin, ref DateTime End, ref bool AllDay);
        /// <summary>
        /// The default for Select is compiled into each calling site, so ShowDay(day) sends true
        /// without the caller naming it.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(102)]
        void ShowDay(DateTime Day, [In] bool Select = true);
        /// <summary>
        /// IndexerName("Days") names the compiled accessor get_Days for other .NET languages;
        /// DispId 0 is DISPID_VALUE, the default member, so late-bound clients can index the view
        /// object directly.
        /// </summary>
        [IndexerName("Days"), DispId(0)]
        CalendarViewDay this[int nIndex] { [return: MarshalAs(UnmanagedType.Interface)] [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0)] get; }

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(114)]
        void EnableHScroll(bool bEnable);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(127)]
        void Paste();
        [DispId(101), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CalendarHitTestInfo HitTest();
        /// <summary>
        /// The x and y values are marked as OLE pixel coordinates; HitTest above takes no position
        /// at all.
        /// </summary>
        [DispId(151), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CalendarHitTestInfo HitTestEx([ComAliasName("stdole.OLE_XPOS_PIXELS")] int x, [ComAliasName("stdole.OLE_YPOS_PIXELS")] int y);
        [DispId(103)]
        int DaysCount { [DispId(103), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
    }
}
