/*
 * Declares the managed form of a COM dispatch interface for a calendar day view. Through it .NET
 * code can read and set display options, choose which days are shown, scroll, manage selection,
 * and run clipboard and undo commands. No member has a managed body. The runtime turns each call
 * into an IDispatch invoke keyed by the member's DispId, so those numbers, not the names or the
 * order of declaration, bind to the native object. Values cross as Automation types: DateTime as
 * DATE, bool as VARIANT_BOOL, string as BSTR, and interface results as wrapped COM objects, with
 * nothing cached on the managed side.
 */
namespace XtremeCalendarControl {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;

    /// <summary>
    /// ComImport with InterfaceIsIDispatch means the CLR never calls through a vtable here. Casting
    /// an object to this interface queries it for the Guid below, and every member call is
    /// late-bound through IDispatch. The Guid must therefore match the one the native object
    /// reports, or the cast throws InvalidCastException.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("C0DE1850-3914-44B0-AE00-7210611DEAE2")]
    public interface CalendarDayView {
        /// <summary>
        /// A property's getter and setter share one DispId, and IDispatch tells them apart by its
        /// property-get or property-put flag. Both accessors must keep the property's number;
        /// giving one a different DispId would send it to a different native member.
        /// </summary>
        [DispId(1)]
        int TimeScale {
            [DispId(1)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(1)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(14)]
        int MinColumnWidth {
            [DispId(14)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(14)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        /// <summary>
        /// DateTime crosses as an OLE Automation DATE, a double counting days, which holds less
        /// precision than DateTime ticks. A time set here and read back can differ below the
        /// millisecond, so compare such values with a tolerance rather than exact equality.
        /// </summary>
        [DispId(21)]
        DateTime TimeScaleMinTime {
            [DispId(21)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(21)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(22)]
        DateTime TimeScaleMaxTime {
            [DispId(22)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(22)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(24)]
        int DayHeaderPeriod {
            [DispId(24)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(24)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(25)]
        bool DraftMode {
            [DispId(25)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(25)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(26)]
        bool RepeatHeaderMode {
            [DispId(26)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(26)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(27)]
        bool DF_Mode {
            [DispId(27)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(27)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(28)]
        bool EcoAllDayMode {
            [DispId(28)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(28)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(29)]
        bool PreventAutoDropAllDayMode {
            [DispId(29)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(29)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(30)]
        int DayViewPrintInterval {
            [DispId(30)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(30)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(31)]
        bool PrintFullScale {
            [DispId(31)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(31)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(32)]
        bool PreventDragAllDayEventInDayView {
            [DispId(32)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(32)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(33)]
        bool ShowLinks {
            [DispId(33)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(33)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(34)]
        bool HideLinkContainer {
            [DispId(34)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(34)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(35)]
        bool ShowAllDayEventsOnly {
            [DispId(35)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(35)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        /// <summary>
        /// The four day-header format strings travel as BSTR values, and nothing on the managed
        /// side checks their content. Which patterns are accepted, and what happens with a bad one,
        /// is decided by the native object.
        /// </summary>
        [DispId(50)]
        string DayHeaderFormatLong {
            [DispId(50)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(50)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(55)]
        string DayHeaderFormatMiddle {
            [DispId(55)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(55)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(60)]
        string DayHeaderFormatShort {
            [DispId(60)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(60)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(65)]
        string DayHeaderFormatShortest {
            [DispId(65)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
            [DispId(65)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            set;
        }
        
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ShowDays([In] DateTime DayBegin, [In] DateTime DayEnd);
        
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void AddDay([In] DateTime Day);
        
        /// <summary>
        /// GetCellNumber returns an int and ScrollV takes an int named CellIndex, so one can be
        /// passed to the other as far as types go. No range check on the index happens in managed
        /// code.
        /// </summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int GetCellNumber([In] DateTime DayTime);
        
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ScrollV([In] int CellIndex);
        
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ScrollToWorkDayBegin();
        
        /// <summary>
        /// MarshalAs(UnmanagedType.Interface) passes the view event as a COM interface pointer, and
        /// a null argument reaches the native side as a null pointer. EnsureVisibleGroup below
        /// marshals its group argument the same way.
        /// </summary>
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool EnsureVisible([MarshalAs(UnmanagedType.Interface), In] CalendarViewEvent ViewEvent);
        
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool EnsureVisibleGroup([MarshalAs(UnmanagedType.Interface), In] CalendarViewGroup ViewGroup);
        
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ScrollToColumn([In] int ColumnIndex);
        
        [DispId(98)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ResetSelection();
        
        /// <summary>
        /// FHidden hides SetSelection, GetSelection and GetSelectionV from type-library browsers
        /// but does not block them. Calls still dispatch normally through DispIds 99, 100 and 150.
        /// </summary>
        [DispId(99)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetSelection([In] DateTime Begin, [In] DateTime End, [In] bool AllDay);
        
        /// <summary>
        /// All three arguments are by reference: the caller's current values go in and are replaced
        /// by whatever the native side writes back. The bool result is returned separately from
        /// them.
        /// </summary>
        [DispId(100)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GetSelection(ref DateTime Begin, ref DateTime End, ref bool AllDay);

        /// <summary>
        /// UnmanagedType.Struct makes each out object a VARIANT, so the caller receives boxed
        /// values and must cast them, for example (DateTime)Begin and (bool)AllDay. If the native
        /// side leaves a slot empty, it arrives as null, and a direct cast to DateTime or bool
        /// would then throw.
        /// </summary>
        [DispId(150)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GetSelectionV([MarshalAs(UnmanagedType.Struct)] out object Begin,
               [MarshalAs(UnmanagedType.Struct)] out object End,
               [MarshalAs(UnmanagedType.Struct)] out object AllDay);

        /// <summary>
        /// HitTest takes no coordinates, while HitTestEx takes pixel x and y. The stdole
        /// ComAliasName tags only label those ints in the type library and do not change how they
        /// are marshaled.
        /// </summary>
        [DispId(101)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CalendarHitTestInfo HitTest();
        
        [DispId(151)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CalendarHitTestInfo HitTestEx([ComAliasName("stdole.OLE_XPOS_PIXELS"), In] int x, [ComAliasName("stdole.OLE_YPOS_PIXELS"), In] int y);
 
        /// <summary>
        /// Optional with DefaultParameterValue(true) lets C# callers write ShowDay(day), in which
        /// case Select is sent as true. Passing false must be done explicitly.
        /// </summary>
        [DispId(102)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ShowDay([In] DateTime Day, [In, Optional, DefaultParameterValue(true)] bool Select);
        
        /// <summary>
        /// DispId 0 is DISPID_VALUE, the default member, so Automation clients can write view(i).
        /// IndexerName makes C# emit this read-only indexer as a property named Days instead of the
        /// default Item.
        /// </summary>
        [IndexerName("Days")]
        [DispId(0)]
        CalendarViewDay this[[In] int nIndex] {
            [DispId(0)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        /// <summary>
        /// Days and DaysCount are separate dispatch calls. A loop such as for (i = 0; i &lt;
        /// view.DaysCount; i++) view[i] crosses the COM boundary twice per step, so reading
        /// DaysCount once before the loop halves the count check calls.
        /// </summary>
        [DispId(103)]
        int DaysCount {
            [DispId(103)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        /// <summary>
        /// GetSelectedEvents is a read-only property despite its name, so it is read without
        /// parentheses. Each read is a fresh dispatch call returning a wrapped CalendarViewEvents
        /// object.
        /// </summary>
        [DispId(110)]
        CalendarViewEvents GetSelectedEvents {
            [DispId(110)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        [DispId(111)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SelectViewEvent([MarshalAs(UnmanagedType.Interface), In] CalendarViewEvent ViewEvent, [In] bool Select);
        
        [DispId(112)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void UnselectAllEvents();
        
        [DispId(113)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void EnableVScroll([In] bool bEnable);
        
        [DispId(114)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void EnableHScroll([In] bool bEnable);
        
        /// <summary>
        /// The five Can properties declare only getters, so assigning them from C# will not
        /// compile. Cut, Copy, Paste, Undo and Redo follow as separate void methods with the
        /// adjacent DispIds 125 to 129.
        /// </summary>
        [DispId(120)]
        bool CanCut {
            [DispId(120)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        [DispId(121)]
        bool CanCopy {
            [DispId(121)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        [DispId(122)]
        bool CanPaste {
            [DispId(122)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        [DispId(123)]
        bool CanUndo {
            [DispId(123)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        [DispId(124)]
        bool CanRedo {
            [DispId(124)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
        
        [DispId(125)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Cut();
        
        [DispId(126)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Copy();
        
        [DispId(127)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Paste();
        
        [DispId(128)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Undo();
        
        [DispId(129)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Redo();
        
        /// <summary>
        /// MultipleResources declares only a getter. The separate method SetMultipleResources,
        /// DispId 131, takes the same CalendarResources type as its argument.
        /// </summary>
        [DispId(130)]
        CalendarResources MultipleResources {
            [DispId(130)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }

        [DispId(131)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetMultipleResources([MarshalAs(UnmanagedType.Interface), In] CalendarResources MultipleResources);

        [DispId(132)]
        CalendarViewSelection Selection {
            [DispId(132)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        [DispId(133)]
        bool CanStartEdit {
            [DispId(133)]
            [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            get;
        }
    }
}
