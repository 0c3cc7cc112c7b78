/*
 * Declares the COM dispatch interfaces through which managed code reads and changes the month
 * view, week view and previous/next event button settings of a calendar theme. Each interface is
 * ComImport with a fixed Guid and InterfaceIsIDispatch, so the runtime provides no managed body,
 * and every member access becomes an IDispatch::Invoke call keyed by that member's DispId. The
 * types form a tree of read-only getters: the month view returns header, event, week-header and
 * day objects, and the day returns its own header plus multi-day and single-day event objects.
 * Leaf settings such as colors, formulas, text and backgrounds are changed on the object a getter
 * returns. All state lives in the COM object behind the wrapper, not in these declarations.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Header settings. The month view returns objects of this type from two getters, Header and
    /// WeekDayHeader, and the month view's day returns one from its own Header getter, so this one
    /// shape describes all three headers. Casting a COM object to this interface makes the runtime
    /// query it for the Guid above; if the object does not answer that Guid, the cast fails with
    /// InvalidCastException. Because the interface is dispatch-only, the order in which members are
    /// declared does not decide which call is made; only the DispIds do.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("C0DE1850-9DAB-4DE2-8377-8D98921C302B"), System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface CalendarThemeOffice2007Header
    {
        /// <summary>
        /// Read/write color on DispId 9, typed as uint. ComAliasName marks it as stdole.OLE_COLOR,
        /// so tools that read the type library show it as a color rather than a bare number. The
        /// value passes through unchanged in both directions; this declaration adds no range check
        /// or conversion.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint BaseColor
        {
            // The getter and the setter both carry DispId 9, so a read goes out as a property-get
            // and a write as a property-put on the same dispatch member. If only one accessor's id
            // were changed, reads and writes would reach different members.
            [System.Runtime.InteropServices.DispIdAttribute(9)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(9)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Second color on the header, DispId 8, declared the same way as BaseColor; going by its
        /// name, it is the counterpart of BaseColor for the current day. Setting one of the two
        /// colors does not change the other at this level, so a caller restyling a header sets each
        /// color separately.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint TodayBaseColor
        {
            [System.Runtime.InteropServices.DispIdAttribute(8)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(8)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Text settings object on DispId 1. The property has only a getter, so the text object
        /// cannot be swapped for another one; it is changed by setting that object's members. Each
        /// read is a fresh Invoke on the COM object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        CalendarThemeHeaderText TextLeftRight
        {
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Second text settings object, DispId 2, of the same type as TextLeftRight.
        /// CalendarThemeOffice2007MonthViewWeekHeader also exposes a TextCenter on DispId 2, so
        /// code written against one of the two interfaces keeps the same dispatch id when used with
        /// the other.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        CalendarThemeHeaderText TextCenter
        {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Height formula object on DispId 3, of type CalendarThemeFormulaMulDivC. As with the
        /// other sub-objects, it is read-only here and its own members are what a caller adjusts.
        /// The week-header interface below has a WidthFormula of the same type in its place.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        CalendarThemeFormulaMulDivC HeightFormula
        {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// The first of four header background objects, on consecutive DispIds 4 through 7, all of
        /// type CalendarThemeHeaderBackground. Their names pair normal or selected with today:
        /// Normal, Selected, Today and TodaySelected. Restyling one slot leaves the other three as
        /// they were.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        CalendarThemeHeaderBackground BackgroundNormal
        {
            [System.Runtime.InteropServices.DispIdAttribute(4)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Background object for the Selected slot, DispId 5, read-only like the other three.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        CalendarThemeHeaderBackground BackgroundSelected
        {
            [System.Runtime.InteropServices.DispIdAttribute(5)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Background object for the Today slot, DispId 6.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        CalendarThemeHeaderBackground BackgroundToday
        {
            [System.Runtime.InteropServices.DispIdAttribute(6)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Background object for the TodaySelected slot, DispId 7, the last of the four background
        /// getters on this interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        CalendarThemeHeaderBackground BackgroundTodaySelected
        {
            [System.Runtime.InteropServices.DispIdAttribute(7)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
    }

    /// <summary>
    /// Root of the month-view settings. It holds no values of its own, only five read-only getters
    /// on DispIds 10 to 14 that return the objects carrying the actual settings. A caller walks
    /// down from here, for example MonthView.Day.SingleDayEvent.Normal, and each step in that chain
    /// is a separate dispatch call.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("C0DE1850-08BB-409E-8E09-23536B4F3AAE"), System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface CalendarThemeOffice2007MonthView
    {
        /// <summary>
        /// Header object on DispId 10. Its type is the same header interface that WeekDayHeader
        /// returns, but the two getters are different dispatch members, so they can return two
        /// objects whose settings are changed independently.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        CalendarThemeOffice2007Header Header
        {
            [System.Runtime.InteropServices.DispIdAttribute(10)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Event settings object on DispId 11. The returned interface carries gripper colors and
        /// the normal and selected font and color objects for events.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        CalendarThemeOffice2007MonthViewEvent Event
        {
            [System.Runtime.InteropServices.DispIdAttribute(11)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Second header of the same interface type, on DispId 12 rather than 10.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        CalendarThemeOffice2007Header WeekDayHeader
        {
            [System.Runtime.InteropServices.DispIdAttribute(12)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Week header object on DispId 13. It uses its own interface, which shares some DispIds
        /// with the header interface but adds a free-space color and a width formula.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        CalendarThemeOffice2007MonthViewWeekHeader WeekHeader
        {
            [System.Runtime.InteropServices.DispIdAttribute(13)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Day settings object on DispId 14, which also leads to the day's own header and to its
        /// multi-day and single-day event settings.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        CalendarThemeOffice2007MonthViewDay Day
        {
            [System.Runtime.InteropServices.DispIdAttribute(14)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
    }

    /// <summary>
    /// Per-day settings. The interface holds five read/write colors on DispIds 1 to 5, plus three
    /// read-only sub-objects on DispIds 10 to 12. The gap between 5 and 10 is how the ids are laid
    /// out; the dispatch call uses each number exactly as written.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("C0DE1850-4A01-462F-9212-923F25CBCD94"), System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface CalendarThemeOffice2007MonthViewDay
    {
        /// <summary>
        /// Border color, DispId 1, passed as an OLE_COLOR-tagged uint. Like every color setter in
        /// this file, it takes any uint value with no checking on the managed side.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint BorderColor
        {
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Border color on DispId 2, which by its name is meant for the current day. It is set
        /// separately from BorderColor.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint TodayBorderColor
        {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// The first of two background colors, on DispIds 3 and 4, named light and dark. Each one
        /// is read and written on its own; setting one does not adjust the other here.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint BackgroundLightColor
        {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Dark background color, DispId 4.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint BackgroundDarkColor
        {
            [System.Runtime.InteropServices.DispIdAttribute(4)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(4)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Background color for a selected day, DispId 5.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint BackgroundSelectedColor
        {
            [System.Runtime.InteropServices.DispIdAttribute(5)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(5)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Header object for the day, on DispId 10 of this interface. DispIds are scoped to each
        /// interface, so this id and the month view's Header id 10 reach members on different
        /// objects.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        CalendarThemeOffice2007Header Header
        {
            [System.Runtime.InteropServices.DispIdAttribute(10)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Settings object for multi-day events, DispId 11. Its interface has the same members and
        /// ids as the month view's Event interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        CalendarThemeOffice2007MonthViewEventMultiDay MultiDayEvent
        {
            [System.Runtime.InteropServices.DispIdAttribute(11)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Settings object for single-day events, DispId 12. Its interface has no gripper colors.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        CalendarThemeOffice2007MonthViewEventSingleDay SingleDayEvent
        {
            [System.Runtime.InteropServices.DispIdAttribute(12)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
    }

    /// <summary>
    /// Month-view event settings: two gripper colors on DispIds 100 and 101, and four read-only
    /// sub-objects on DispIds 110 to 113. The multi-day interface below repeats exactly this set of
    /// names, types and ids, so a helper that sets these values has to be written once for each
    /// interface, because the two are separate types with different Guids.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("C0DE1850-EB47-480A-B8EA-73D28E8DC944"), System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface CalendarThemeOffice2007MonthViewEvent
    {
        /// <summary>
        /// Gripper border color, DispId 100, an OLE_COLOR-tagged uint with a getter and a setter.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(100)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint GripperBorderColor
        {
            // The getter repeats DispId 100. For a property on a dispatch interface, the id on
            // each accessor is the one the runtime passes to Invoke.
            [System.Runtime.InteropServices.DispIdAttribute(100)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(100)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Gripper background color, DispId 101. It is set independently of the gripper border
        /// color.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(101)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint GripperBackgroundColor
        {
            [System.Runtime.InteropServices.DispIdAttribute(101)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(101)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Font and color settings object for the Normal state, DispId 110, of type
        /// CalendarThemeOffice2007EventFontsColors. Normal and Selected return the same type, so
        /// one routine written against that type can configure both states.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(110)]
        CalendarThemeOffice2007EventFontsColors Normal
        {
            [System.Runtime.InteropServices.DispIdAttribute(110)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Font and color settings object for the Selected state, DispId 111.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(111)]
        CalendarThemeOffice2007EventFontsColors Selected
        {
            [System.Runtime.InteropServices.DispIdAttribute(111)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Height formula object for events, DispId 112, of the same formula type as the header's
        /// HeightFormula but on a different id.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(112)]
        CalendarThemeFormulaMulDivC HeightFormula
        {
            [System.Runtime.InteropServices.DispIdAttribute(112)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Object choosing which event icons are drawn, DispId 113. It is read-only here and is
        /// adjusted through its own members.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(113)]
        CalendarThemeEventIconsToDraw EventIconsToDraw
        {
            [System.Runtime.InteropServices.DispIdAttribute(113)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
    }

    /// <summary>
    /// Multi-day event settings, returned by the day's MultiDayEvent getter. Its members match the
    /// month view's Event interface id for id, from 100 and 101 to 110 through 113; only the Guid
    /// differs, so a COM object may answer one of the two Guids without the other.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("C0DE1850-7E94-4D71-8BD9-1B384BF4A08B"), System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface CalendarThemeOffice2007MonthViewEventMultiDay
    {
        /// <summary>
        /// Gripper border color on DispId 100, the same id that the month view's Event interface
        /// uses.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(100)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint GripperBorderColor
        {
            [System.Runtime.InteropServices.DispIdAttribute(100)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(100)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Gripper background color, DispId 101.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(101)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint GripperBackgroundColor
        {
            [System.Runtime.InteropServices.DispIdAttribute(101)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(101)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Normal-state font and color object, DispId 110. The Selected, HeightFormula and
        /// EventIconsToDraw getters follow on 111, 112 and 113.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(110)]
        CalendarThemeOffice2007EventFontsColors Normal
        {
            [System.Runtime.InteropServices.DispIdAttribute(110)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(111)]
        CalendarThemeOffice2007EventFontsColors Selected
        {
            [System.Runtime.InteropServices.DispIdAttribute(111)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(112)]
        CalendarThemeFormulaMulDivC HeightFormula
        {
            [System.Runtime.InteropServices.DispIdAttribute(112)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(113)]
        CalendarThemeEventIconsToDraw EventIconsToDraw
        {
            [System.Runtime.InteropServices.DispIdAttribute(113)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
    }

    /// <summary>
    /// Single-day event settings. This interface has only the four read-only sub-objects on DispIds
    /// 110 to 113, with no gripper colors, so code that sets gripper colors on the multi-day object
    /// has no counterpart here.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("C0DE1850-9BDB-433C-957E-A0E3B589F084"), System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface CalendarThemeOffice2007MonthViewEventSingleDay
    {
        /// <summary>
        /// Normal-state font and color object, DispId 110, the same id and type used by the other
        /// two event interfaces.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(110)]
        CalendarThemeOffice2007EventFontsColors Normal
        {
            [System.Runtime.InteropServices.DispIdAttribute(110)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        [System.Runtime.InteropServices.DispIdAttribute(111)]
        CalendarThemeOffice2007EventFontsColors Selected
        {
            [System.Runtime.InteropServices.DispIdAttribute(111)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Height formula object on DispId 112, separate from the multi-day event's formula because
        /// it belongs to a different object.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(112)]
        CalendarThemeFormulaMulDivC HeightFormula
        {
            [System.Runtime.InteropServices.DispIdAttribute(112)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Event icon selection object, DispId 113.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(113)]
        CalendarThemeEventIconsToDraw EventIconsToDraw
        {
            [System.Runtime.InteropServices.DispIdAttribute(113)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
    }

    /// <summary>
    /// Week header settings in the month view. This interface reuses the header interface's ids 9,
    /// 2 and 4 for BaseColor, TextCenter and BackgroundNormal. It adds FreeSpaceBackgroundColor on
    /// 10 and WidthFormula on 20, and it has no TodayBaseColor, left/right text, height formula or
    /// the other three background slots.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("C0DE1850-85B8-4846-A2CB-A2329BE9593C"), System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface CalendarThemeOffice2007MonthViewWeekHeader
    {
        /// <summary>
        /// Base color, DispId 9, on the same id as the header interface's BaseColor.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint BaseColor
        {
            [System.Runtime.InteropServices.DispIdAttribute(9)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(9)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Color named for the free space of the week header, DispId 10. It is an OLE_COLOR-tagged
        /// uint with get and set.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.InteropServices.ComAliasNameAttribute("stdole.OLE_COLOR")]
        uint FreeSpaceBackgroundColor
        {
            [System.Runtime.InteropServices.DispIdAttribute(10)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(10)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Text settings object on DispId 2. This is the only text object on the week header.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        CalendarThemeHeaderText TextCenter
        {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Background object on DispId 4. It is the only background slot here, so the week header
        /// has no separate selected or today background.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        CalendarThemeHeaderBackground BackgroundNormal
        {
            [System.Runtime.InteropServices.DispIdAttribute(4)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Width formula object on DispId 20, of the same formula type used for heights elsewhere.
        /// It takes the place that HeightFormula fills on the header interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(20)]
        CalendarThemeFormulaMulDivC WidthFormula
        {
            [System.Runtime.InteropServices.DispIdAttribute(20)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
    }

    /// <summary>
    /// Settings for the previous/next event buttons. The interface has two bool switches, two int
    /// tuning values and one method, all dispatched on ids 1 to 4 and 10. It is not reached from
    /// the month-view or week-view trees in this file.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("C0DE1850-3AEC-48C6-902A-6FE3BE41EBF8"), System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface CalendarThemeOffice2007PrevNextEventButtons
    {
        /// <summary>
        /// Bool switch on DispId 1, named Hide. Over IDispatch a System.Boolean travels as a
        /// VARIANT_BOOL, so true and false map to that type's two values.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        System.Boolean Hide
        {
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(1)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Bool switch on DispId 2, named UseActiveViewResources. It is set independently of Hide.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        System.Boolean UseActiveViewResources
        {
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(2)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Int property on DispId 3, named IdleStepTime_ms. Any int, including zero or a negative
        /// number, is passed to the COM object unchanged, because this declaration checks nothing.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        int IdleStepTime_ms
        {
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(3)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Int property on DispId 4, named RefreshDaysPerIdleStep. As with IdleStepTime_ms, any
        /// value crosses to the COM object as it is.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        int RefreshDaysPerIdleStep
        {
            [System.Runtime.InteropServices.DispIdAttribute(4)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
            [System.Runtime.InteropServices.DispIdAttribute(4)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            set;
        }

        /// <summary>
        /// Method on DispId 10 that takes one int, nDays, and returns nothing. Unlike the
        /// properties it is a method call, so it goes out as a method invoke rather than a
        /// property-put; the setting it changes cannot be read back through this interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetCacheSize(int nDays);
    }

    /// <summary>
    /// Root of the week-view settings, with two read-only getters on DispIds 10 and 11. It mirrors
    /// the month view's Event and Day entry points but returns week-view types, so month-view and
    /// week-view settings are reached through separate objects.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute(), System.Runtime.InteropServices.GuidAttribute("C0DE1850-71FA-4524-906C-1A1E5A0497D4"), System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch), System.Runtime.InteropServices.TypeLibTypeAttribute(System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)]
    public interface CalendarThemeOffice2007WeekView
    {
        /// <summary>
        /// Week-view event settings object, DispId 10, of type
        /// CalendarThemeOffice2007WeekViewEvent. The id differs from the month view's Event getter,
        /// which is on 11.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        CalendarThemeOffice2007WeekViewEvent Event
        {
            [System.Runtime.InteropServices.DispIdAttribute(10)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }

        /// <summary>
        /// Week-view day settings object, DispId 11, of type CalendarThemeOffice2007WeekViewDay.
        /// Each read is a separate Invoke, so keeping the returned wrapper avoids repeating the
        /// call.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        CalendarThemeOffice2007WeekViewDay Day
        {
            [System.Runtime.InteropServices.DispIdAttribute(11)]
            [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
            [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
            get;
        }
    }
}
