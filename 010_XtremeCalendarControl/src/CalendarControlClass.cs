/*
 * Declares managed COM bindings for a calendar control. They are a creatable coclass wrapper, two
 * dispatch-only interfaces (named custom properties and a data provider), and two enums. Every
 * method, accessor and event is extern with a runtime-supplied body, so the CLR forwards each call
 * to the registered COM object and there is no managed logic to step through. Members are matched
 * by DISPID and interfaces by GUID, so changing either breaks late binding against the registered
 * component even though the C# still compiles. Objects such as the data provider, views and
 * collections come back as runtime-callable wrappers around further COM interfaces.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    /// <summary>
    /// ComImport plus this Guid makes `new CalendarControlClass()` ask COM to create the object
    /// registered under that CLSID rather than allocating a managed object. ClassInterfaceType.None
    /// exposes only the listed interfaces. ComSourceInterfaces names the outgoing event interface
    /// as a null-separated, double-null-terminated list, which is how the runtime finds the source
    /// interface when handlers are attached. The TypeLibType flags only record type-library
    /// metadata; here they mark the class as a control that is licensed and creatable.
    /// </summary>
    [Guid("C0DE1850-0EF8-4AB4-AF68-4E7C7D4E53F9")]
    [ComSourceInterfaces("XtremeCalendarControl._DCalendarControlEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    [TypeLibType(TypeLibTypeFlags.FControl | TypeLibTypeFlags.FLicensed | TypeLibTypeFlags.FCanCreate)]
    [ComImport]
    public class CalendarControlClass : _DCalendarControl, CalendarControl, _DCalendarControlEvents_Event
    {
        /// <summary>
        /// DISPID -552 is the standard OLE DISPID_ABOUTBOX, so containers that look up the about
        /// box by that well-known id reach this method without knowing the name.
        /// </summary>
        [DispId(-552)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void AboutBox();
        /// <summary>
        /// Every extern method here follows the same pattern. InternalCall with
        /// MethodCodeType.Runtime means there is no IL body and the runtime supplies the call into
        /// COM. PreserveSig asks that the declared signature be used as written instead of being
        /// rewritten around an HRESULT out-parameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(7)]
        public virtual extern void Populate();
        /// <summary>
        /// The managed string is converted to a COM BSTR for the duration of the call; what the
        /// connection string must contain is defined entirely by the COM object, not checked here.
        /// </summary>
        [DispId(8)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetDataProvider([MarshalAs(UnmanagedType.BStr)] string ConnectionString);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(9)]
        public virtual extern void RedrawControl();
        /// <summary>
        /// Boolean results and arguments on these COM methods use the runtime's default COM boolean
        /// conversion, so callers see an ordinary bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(11)]
        public virtual extern bool IsToolTipVisible();
        [DispId(12)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void HideToolTip();
        [DispId(13)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void EnableToolTips(bool Enable);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(14)]
        public virtual extern bool IsRemindersEnabled();
        [DispId(15)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void EnableReminders(bool Enable);
        /// <summary>
        /// OLE_HANDLE is carried as a plain 32-bit int, so callers must pass the device-context
        /// handle value directly, for example from a Graphics object's HDC, cast to int.
        /// </summary>
        [DispId(17)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void PrintCalendar([ComAliasName("stdole.OLE_HANDLE")] int lHDC);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(27)]
        public virtual extern void PrintCalendar2(bool ShowPrintDialog);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(28)]
        public virtual extern void PrintPreview(bool ShowPrintDialog);
        [DispId(18)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool ShowPrintPageSetup();
        /// <summary>
        /// DISPIDs are written in hex in places: 0x15 is 21, 0x16 is 22 and 0x18 is 24. Ids need
        /// not be contiguous, and each must keep matching the type library exactly.
        /// </summary>
        [DispId(0x15)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetMultipleResources([MarshalAs(UnmanagedType.Interface)] CalendarResources MultipleResources);
        /// <summary>
        /// Both arguments are passed as COM interface pointers, so any object supplied must be a
        /// COM object, or a managed object exposed to COM, that implements those interfaces.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x16)]
        public virtual extern void SetMultipleResourcesEx([MarshalAs(UnmanagedType.Interface)] CalendarResources MultipleResources, [MarshalAs(UnmanagedType.Interface)] CalendarDataProvider OptionsDataProvider);
        /// <summary>
        /// The theme is passed as a bare IDispatch pointer; a managed object given here is handed
        /// over through a COM-callable wrapper, and no type check happens on the managed side.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x18)]
        public virtual extern void SetTheme([MarshalAs(UnmanagedType.IDispatch)] object Theme);
        /// <summary>
        /// Like PrintCalendar, the scroll-bar window handles travel as 32-bit ints because the type
        /// library declares OLE_HANDLE.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(140)]
        public virtual extern void SetScrollBars([ComAliasName("stdole.OLE_HANDLE")] int hScrollBar, [ComAliasName("stdole.OLE_HANDLE")] int vScrollBar);
        /// <summary>
        /// The return is marshaled as IUnknown and typed object, so the caller must cast it to a
        /// concrete COM interface; the cast performs a QueryInterface and throws
        /// InvalidCastException if the object does not support it.
        /// </summary>
        [DispId(150)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IUnknown)]
        public virtual extern object CreatePrintView();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(170)]
        public virtual extern void SetLongDayHeaderFormat([MarshalAs(UnmanagedType.BStr)] string s);
        [DispId(180)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SelectEventByID(int dw);
        /// <summary>
        /// Returns the object's IDispatch as a plain object, useful for late-bound calls through
        /// dynamic or reflection rather than the typed interfaces.
        /// </summary>
        [DispId(200)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object GetDispatch();
        /// <summary>
        /// The four ints are forwarded unchanged; the managed side does not check that left is
        /// below right or top below bottom.
        /// </summary>
        [DispId(210)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void PrintPreviewExt(bool ShowPrintDialog, int xLeft, int yTop, int xRight, int yBottom);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(250)]
        public virtual extern void CaptionButtonTitle(int iNumber, [MarshalAs(UnmanagedType.BStr)] string sTitle);
        /// <summary>
        /// 0xfb is 251 and 0xfc is 252, following CaptionButtonTitle at 250.
        /// </summary>
        [DispId(0xfb)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void RefreshCaptionBar();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0xfc)]
        public virtual extern void SelectViewEventByIdAndGroup(int Group, int dw);
        /// <summary>
        /// Year, month and day are passed as separate ints rather than a DateTime, so no managed
        /// validation occurs. A value such as month 13 reaches the COM object as-is.
        /// ResetTodayDateOverride below is the counterpart call that takes no arguments.
        /// </summary>
        [DispId(0x131)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetTodayDateOverride(int Year, int Month, int Day);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x132)]
        public virtual extern void ResetTodayDateOverride();
        /// <summary>
        /// For properties the same DISPID sits on the property and on both accessors; COM tells get
        /// from set by the invoke kind, not by a different id. The enum value crosses the boundary
        /// as its underlying integer.
        /// </summary>
        [DispId(1)]
        public virtual extern CalendarViewType ViewType { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Read-only properties like this one return a runtime-callable wrapper for a COM
        /// interface. Repeated gets may hand back wrappers for the same underlying COM object, and
        /// each stays alive until the wrapper is collected or released.
        /// </summary>
        [DispId(2)]
        public virtual extern CalendarDayView DayView { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(3)]
        public virtual extern CalendarMonthView MonthView { [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(4)]
        public virtual extern CalendarView ActiveView { [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// This is the provider object whose interface, CalendarDataProvider, is declared later in
        /// this namespace, so its members can be called directly on the returned wrapper.
        /// </summary>
        [DispId(5)]
        public virtual extern CalendarDataProvider DataProvider { [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(6)]
        public virtual extern CalendarResources MultipleResources { [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(10)]
        public virtual extern CalendarPrintOptions PrintOptions { [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Events are extern too. Attaching a handler makes the runtime connect a sink to the
        /// control's COM event source named in ComSourceInterfaces, and the handler runs when the
        /// control fires the matching source method. Until some handler is attached, firings have
        /// no managed receiver.
        /// </summary>
        public virtual extern event _DCalendarControlEvents_BeforeEditOperationEventHandler BeforeEditOperation;
        public virtual extern event _DCalendarControlEvents_DblClickEventHandler DblClick;
        public virtual extern event _DCalendarControlEvents_DoCreateEventEventHandler DoCreateEvent;
        public virtual extern event _DCalendarControlEvents_DoDeleteEventEventHandler DoDeleteEvent;
        public virtual extern event _DCalendarControlEvents_DoRemoveAllEventsEventHandler DoRemoveAllEvents;
        public virtual extern event _DCalendarControlEvents_DoRetrieveDayEventsEventHandler DoRetrieveDayEvents;
        public virtual extern event _DCalendarControlEvents_DoUpdateEventEventHandler DoUpdateEvent;
        public virtual extern event _DCalendarControlEvents_DoUpdateEventVEventHandler DoUpdateEventV;
        public virtual extern event _DCalendarControlEvents_DoUpdateRPatternEventHandler DoUpdateRPattern;
        public virtual extern event _DCalendarControlEvents_DoUpdateRPatternVEventHandler DoUpdateRPatternV;
        public virtual extern event _DCalendarControlEvents_EventAddedEventHandler EventAdded;
        public virtual extern event _DCalendarControlEvents_EventAddedExEventHandler EventAddedEx;
        public virtual extern event _DCalendarControlEvents_EventChangedEventHandler EventChanged;
        public virtual extern event _DCalendarControlEvents_EventChangedExEventHandler EventChangedEx;
        public virtual extern event _DCalendarControlEvents_EventDeletedEventHandler EventDeleted;
        public virtual extern event _DCalendarControlEvents_EventDeletedExEventHandler EventDeletedEx;
        public virtual extern event _DCalendarControlEvents_ExpandButtonClickEventHandler ExpandButtonClick;
        public virtual extern event _DCalendarControlEvents_GetItemTextEventHandler GetItemText;
        public virtual extern event _DCalendarControlEvents_IsEditOperationDisabledEventHandler IsEditOperationDisabled;
        public virtual extern event _DCalendarControlEvents_IsEditOperationDisabledVEventHandler IsEditOperationDisabledV;
        public virtual extern event _DCalendarControlEvents_KeyDownEventHandler KeyDown;
        public virtual extern event _DCalendarControlEvents_KeyDownVEventHandler KeyDownV;
        public virtual extern event _DCalendarControlEvents_MouseDownEventHandler MouseDown;
        public virtual extern event _DCalendarControlEvents_MouseMoveEventHandler MouseMove;
        public virtual extern event _DCalendarControlEvents_MouseUpEventHandler MouseUp;
        public virtual extern event _DCalendarControlEvents_OnRemindersEventHandler OnReminders;
        public virtual extern event _DCalendarControlEvents_OnUserActionEventHandler OnUserAction;
        public virtual extern event _DCalendarControlEvents_OptionsChangedEventHandler OptionsChanged;
        public virtual extern event _DCalendarControlEvents_PatternAddedEventHandler PatternAdded;
        public virtual extern event _DCalendarControlEvents_PatternChangedEventHandler PatternChanged;
        public virtual extern event _DCalendarControlEvents_PatternDeletedEventHandler PatternDeleted;
        public virtual extern event _DCalendarControlEvents_PrePopulateEventHandler PrePopulate;
        public virtual extern event _DCalendarControlEvents_PrePopulateDayEventHandler PrePopulateDay;
        public virtual extern event _DCalendarControlEvents_ReCreatedEventHandler ReCreated;
        public virtual extern event _DCalendarControlEvents_SelectionChangedEventHandler SelectionChanged;
        public virtual extern event _DCalendarControlEvents_TimeScaleChangedEventHandler TimeScaleChanged;
        public virtual extern event _DCalendarControlEvents_ViewChangedEventHandler ViewChanged;
    }
    /// <summary>
    /// Apart from None (0), the values are distinct powers of two, so they can be OR-ed:
    /// VisibleForToday | Printed gives 1 | 4 = 5. The enum has no [Flags] attribute, so ToString()
    /// on 5 prints "5" rather than the two names.
    /// </summary>
    [Guid("C0DE1850-B2B5-4F62-BEC5-E4CC8055807B")]
    public enum CalendarCurrentTimeMarkFlags
    {
        xtpCalendarCurrentTimeMarkNone = 0,
        xtpCalendarCurrentTimeMarkVisibleForToday = 1,
        xtpCalendarCurrentTimeMarkVisibleAlways = 2,
        xtpCalendarCurrentTimeMarkPrinted = 4
    }

    /// <summary>
    /// This interface is dispatch-only, so every call goes through IDispatch::Invoke using the
    /// DISPID rather than through a vtable slot. Inheriting IEnumerable lets foreach walk the
    /// collection via GetEnumerator below.
    /// </summary>
    [Guid("C0DE1850-11DA-4A0C-BB5F-DA2832FC2272")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComImport]
    public interface CalendarCustomProperties : IEnumerable
    {
        /// <summary>
        /// IndexerName gives the indexer the member name Property for languages without indexer
        /// syntax. DISPID 0 is DISPID_VALUE, the default member, so late-bound callers can index
        /// the object directly by name.
        /// </summary>
        [IndexerName("Property")]
        [DispId(0)]
        object this[[MarshalAs(UnmanagedType.BStr)] string strName]
        {
            // UnmanagedType.Struct here means VARIANT. The getter's value arrives as a boxed
            // managed type chosen from the VARIANT type, such as int for VT_I4 or string for
            // VT_BSTR.
            [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [return: MarshalAs(UnmanagedType.Struct)]
            get;
            // On set, the boxed value is converted to a VARIANT. For example, an int becomes VT_I4
            // and a string VT_BSTR, so only types COM can hold in a VARIANT are accepted.
            [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
            [param: MarshalAs(UnmanagedType.Struct)]
            set;
        }

        [DispId(1)]
        int Count { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }

        [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Remove([MarshalAs(UnmanagedType.BStr)] string strName);
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void RemoveAll();
        /// <summary>
        /// LoadFromString and SaveToString exchange the whole property set as one BSTR; the text
        /// format is owned by the COM object and is not parsed on the managed side.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void LoadFromString([MarshalAs(UnmanagedType.BStr)] string strData);
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string SaveToString();
        /// <summary>
        /// DISPID -4 is DISPID_NEWENUM. EnumeratorToEnumVariantMarshaler wraps the returned
        /// IEnumVARIANT as a managed IEnumerator, and `new` makes this declaration the one that
        /// satisfies IEnumerable.GetEnumerator.
        /// </summary>
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef=typeof(EnumeratorToEnumVariantMarshaler))]
        [DispId(-4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        new IEnumerator GetEnumerator();
    }

    /// <summary>
    /// A dispatch-only interface like the one above: every member is reached by DISPID through
    /// IDispatch, and its objects come from the control's DataProvider property.
    /// </summary>
    [Guid("C0DE1850-A643-4376-B11D-2B3631764CD5")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComImport]
    public interface CalendarDataProvider
    {
        [DispId(15)]
        CalendarDataProviderCacheMode CacheMode { [DispId(15), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [DispId(15), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }
        /// <summary>
        /// With no MarshalAs, a string member of a COM interface still defaults to BSTR, so this
        /// behaves like the explicitly marked string members elsewhere.
        /// </summary>
        [DispId(0x11)]
        string ConnectionString { [DispId(0x11), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [DispId(0x11), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }
        [DispId(0x17)]
        bool OwnershipMode { [DispId(0x17), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; [DispId(0x17), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] set; }
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Open();
        /// <summary>
        /// FHidden only hides OpenEx in type-library browsers; it remains callable. The argument is
        /// passed as a raw IDispatch, so any COM-visible connection object can be supplied without
        /// a compile-time type check.
        /// </summary>
        [DispId(0x15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), TypeLibFunc(TypeLibFuncFlags.FHidden)]
        bool OpenEx([MarshalAs(UnmanagedType.IDispatch)] object ADOConnection);
        [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Create();
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Close();
        [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Save();
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        CalendarEvent CreateEvent();
        /// <summary>
        /// CreateEventEx and CreateRecurrencePattern take the id as a plain int, and no uniqueness
        /// check is done on the managed side.
        /// </summary>
        [DispId(0x33), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CalendarEvent CreateEventEx(int EventID);
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x34), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        CalendarRecurrencePattern CreateRecurrencePattern(int PatternID);
        [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ChangeEvent([MarshalAs(UnmanagedType.Interface)] CalendarEvent Event);
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void AddEvent([MarshalAs(UnmanagedType.Interface)] CalendarEvent Event);
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void DeleteEvent([MarshalAs(UnmanagedType.Interface)] CalendarEvent Event);
        [DispId(9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void RemoveAllEvents();
        /// <summary>
        /// The DateTime is converted to an OLE Automation DATE (a double counting days), so it
        /// keeps only what that format can represent; the time-of-day part is passed along too.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CalendarEvents RetrieveDayEvents(DateTime dt);
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        CalendarEvent GetEvent(int EventID);
        [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CalendarRecurrencePattern GetRecurrencePattern(int PatternID);
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        CalendarEventLabels LabelList();
        [DispId(14), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ClearCache();
        /// <summary>
        /// Like RetrieveDayEvents, this returns a CalendarEvents collection wrapper; the two differ
        /// only in what the COM object chooses to put in it.
        /// </summary>
        [DispId(0x10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CalendarEvents GetAllEventsRaw();
        [DispId(0x12)]
        string DataSource { [DispId(0x12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(0x13)]
        CalendarSchedules Schedules { [DispId(0x13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(20)]
        bool IsOpen { [DispId(20), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(0x16)]
        CalendarEventCategories EventCategories { [DispId(0x16), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// Unlike CalendarCurrentTimeMarkFlags, these values run 0, 1, 2, so they are mutually
    /// exclusive modes assigned to CacheMode one at a time; OR-ing 1 and 2 gives 3, which matches
    /// no member.
    /// </summary>
    [Guid("C0DE1850-94DC-4369-A180-2DD5E8811E91")]
    public enum CalendarDataProviderCacheMode
    {
        xtpCalendarDPCacheModeOff = 0,
        xtpCalendarDPCacheModeOnRepeat = 1,
        xtpCalendarDPCacheModeOnClear = 2
    }
}
