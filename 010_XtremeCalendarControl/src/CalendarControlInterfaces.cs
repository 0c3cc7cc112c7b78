/*
 * Declares the managed view of the calendar component's type library that CalendarControlClass and
 * its callers bind to. It covers the interfaces for views, drawn days, resource groups, drawn
 * events, stored events, categories, resources, the Office 2007 theme, dialogs, global settings,
 * the resources manager and colours, plus the event interfaces of the calendar, caption bar and
 * date picker. Every interface marked InterfaceIsIDispatch is called through IDispatch.Invoke, so
 * a member is bound by its DispId and not by its position in the declaration. Reading follows one
 * path: a view gives days by index, each day gives its groups, each group gives its drawn events,
 * and each drawn event gives the stored CalendarEvent. Interfaces that carry CoClass let code
 * write new CalendarResource() and the like, which creates the named class.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    // The declarations of the control's type library that the other files and GarnoLin use and that
    // were not there. The coclass interfaces of the three controls carry the Guid of their dispatch
    // interface; the other Guid values are placeholders, not the component's own: replace them with
    // the type library's when it is at hand.

    /// <summary>
    /// Coclass interface of the calendar control: the dispatch members and the events together. new
    /// CalendarControl() creates CalendarControlClass.
    /// </summary>
    [Guid("C0DE1850-AD0A-47AC-95EB-B54A218A7B9C"), ComImport, CoClass(typeof(CalendarControlClass))]
    public interface CalendarControl : _DCalendarControl, _DCalendarControlEvents_Event
    {
    }

    /// <summary>
    /// .NET view of the control's outgoing events: one event per delegate of this namespace, added and
    /// removed on the control object itself.
    /// </summary>
    [ComVisible(false), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface _DCalendarControlEvents_Event
    {
        /// <summary>
        /// CalendarControlClass lists this interface among its bases and declares an extern event
        /// of the same name for each event here. Adding or renaming an event here needs the same
        /// change there, or the class no longer compiles.
        /// </summary>
        event _DCalendarControlEvents_BeforeEditOperationEventHandler BeforeEditOperation;
        event _DCalendarControlEvents_DblClickEventHandler DblClick;
        event _DCalendarControlEvents_DoCreateEventEventHandler DoCreateEvent;
        event _DCalendarControlEvents_DoDeleteEventEventHandler DoDeleteEvent;
        event _DCalendarControlEvents_DoRemoveAllEventsEventHandler DoRemoveAllEvents;
        event _DCalendarControlEvents_DoRetrieveDayEventsEventHandler DoRetrieveDayEvents;
        /// <summary>
        /// Several events come in pairs with separate delegate types, such as DoUpdateEvent and
        /// DoUpdateEventV, or EventAdded and EventAddedEx. They are separate events, so a handler
        /// hooked to one of a pair gets nothing from the other.
        /// </summary>
        event _DCalendarControlEvents_DoUpdateEventEventHandler DoUpdateEvent;
        event _DCalendarControlEvents_DoUpdateEventVEventHandler DoUpdateEventV;
        event _DCalendarControlEvents_DoUpdateRPatternEventHandler DoUpdateRPattern;
        event _DCalendarControlEvents_DoUpdateRPatternVEventHandler DoUpdateRPatternV;
        event _DCalendarControlEvents_EventAddedEventHandler EventAdded;
        event _DCalendarControlEvents_EventAddedExEventHandler EventAddedEx;
        event _DCalendarControlEvents_EventChangedEventHandler EventChanged;
        event _DCalendarControlEvents_EventChangedExEventHandler EventChangedEx;
        event _DCalendarControlEvents_EventDeletedEventHandler EventDeleted;
        event _DCalendarControlEvents_EventDeletedExEventHandler EventDeletedEx;
        event _DCalendarControlEvents_ExpandButtonClickEventHandler ExpandButtonClick;
        event _DCalendarControlEvents_GetItemTextEventHandler GetItemText;
        event _DCalendarControlEvents_IsEditOperationDisabledEventHandler IsEditOperationDisabled;
        event _DCalendarControlEvents_IsEditOperationDisabledVEventHandler IsEditOperationDisabledV;
        event _DCalendarControlEvents_KeyDownEventHandler KeyDown;
        event _DCalendarControlEvents_KeyDownVEventHandler KeyDownV;
        event _DCalendarControlEvents_MouseDownEventHandler MouseDown;
        event _DCalendarControlEvents_MouseMoveEventHandler MouseMove;
        event _DCalendarControlEvents_MouseUpEventHandler MouseUp;
        event _DCalendarControlEvents_OnRemindersEventHandler OnReminders;
        event _DCalendarControlEvents_OnUserActionEventHandler OnUserAction;
        event _DCalendarControlEvents_OptionsChangedEventHandler OptionsChanged;
        event _DCalendarControlEvents_PatternAddedEventHandler PatternAdded;
        event _DCalendarControlEvents_PatternChangedEventHandler PatternChanged;
        event _DCalendarControlEvents_PatternDeletedEventHandler PatternDeleted;
        event _DCalendarControlEvents_PrePopulateEventHandler PrePopulate;
        event _DCalendarControlEvents_PrePopulateDayEventHandler PrePopulateDay;
        event _DCalendarControlEvents_ReCreatedEventHandler ReCreated;
        event _DCalendarControlEvents_SelectionChangedEventHandler SelectionChanged;
        event _DCalendarControlEvents_TimeScaleChangedEventHandler TimeScaleChanged;
        event _DCalendarControlEvents_ViewChangedEventHandler ViewChanged;
    }

    /// <summary>
    /// Kinds of view the control shows; ViewType reads and sets it.
    /// </summary>
    public enum CalendarViewType
    {
        /// <summary>
        /// The initializers are explicit because the value crosses to the component as a plain
        /// number through the control's ViewType. For example, setting ViewType to
        /// xtpCalendarMonthView sends 3, so reordering or inserting members must keep each existing
        /// number.
        /// </summary>
        xtpCalendarDayView = 0,
        xtpCalendarWorkWeekView = 1,
        xtpCalendarWeekView = 2,
        xtpCalendarMonthView = 3,
        xtpCalendarFullWeekView = 4,
        xtpCalendarTimeLineView = 5
    }

    /// <summary>
    /// How an event shows the owner's time: Free for the all-day totals, OutOfOffice for booked work.
    /// </summary>
    public enum CalendarEventBusyStatus
    {
        /// <summary>
        /// As with CalendarViewType, these numbers travel unchanged through
        /// CalendarEvent.BusyStatus. A number the component returns outside 0 to 3 still arrives,
        /// as an enum value that has no name.
        /// </summary>
        xtpCalendarBusyStatusFree = 0,
        xtpCalendarBusyStatusTentative = 1,
        xtpCalendarBusyStatusBusy = 2,
        xtpCalendarBusyStatusOutOfOffice = 3
    }

    /// <summary>
    /// Members common to every view; ActiveView gives the one shown now, whatever its type.
    /// </summary>
    [Guid("8C5E0026-BBFA-420A-A082-BBB78483106E"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarView
    {
        /// <summary>
        /// Hit-tests the current mouse position.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)] CalendarHitTestInfo HitTest();
        /// <summary>
        /// Despite its verb-like name this is a read-only property, read without parentheses. It
        /// returns the same CalendarViewEvents type as an edit operation's EventViews, so one loop
        /// can read either.
        /// </summary>
        [DispId(2)]
        CalendarViewEvents GetSelectedEvents { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// The Select argument chooses between selecting and unselecting the given drawn event.
        /// UnselectAllEvents clears the whole selection in one call.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void SelectViewEvent([MarshalAs(UnmanagedType.Interface), In] CalendarViewEvent ViewEvent, [In] bool Select);
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void UnselectAllEvents();
        /// <summary>
        /// Gives the resource set this view shows, typed as the same collection that the control's
        /// MultipleResources returns and SetMultipleResources takes.
        /// </summary>
        [DispId(5)]
        CalendarResources MultipleResources { [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Gives the selected time span. This differs from GetSelectedEvents, which gives the
        /// selected drawn events.
        /// </summary>
        [DispId(6)]
        CalendarViewSelection Selection { [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Gives the number of days the indexer below reaches; loops over the visible days use it
        /// as their count.
        /// </summary>
        [DispId(7)]
        int DaysCount { [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// DispId 0 makes this indexer the default member. The CalendarViewDay it returns leads on
        /// to ViewGroups and from there to the drawn events.
        /// </summary>
        [DispId(0)]
        CalendarViewDay this[[In] int nIndex] { [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// The month view: its visible days.
    /// </summary>
    [Guid("9742B05D-A363-4603-96A9-638726A93D1B"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarMonthView
    {
        /// <summary>
        /// These members have the same shape as CalendarView's DaysCount and indexer, but the
        /// DispIds differ (1 here against 7 there) and the interface Guid differs. Code written
        /// against one interface can't be switched to the other by changing only the type, because
        /// each call would send a different DispId.
        /// </summary>
        [DispId(1)]
        int DaysCount { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(0)]
        CalendarViewDay this[[In] int nIndex] { [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// Print settings of the control; PrintFrom and PrintTo bound the printed time of day.
    /// </summary>
    [Guid("1BE1A385-AE79-4FBB-92B3-E26C9C03E4C9"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarPrintOptions
    {
        /// <summary>
        /// Each bound crosses IDispatch as an automation DATE value in both directions.
        /// </summary>
        [DispId(1)]
        DateTime PrintFrom { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(2)]
        DateTime PrintTo { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
    }

    /// <summary>
    /// Selected time span of a view; GroupIndex is the resource column it lies in.
    /// </summary>
    [Guid("ABC97EF0-E0D3-451B-99DA-0B31026603C4"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarViewSelection
    {
        /// <summary>
        /// Begin and End have setters, so code can move the selection as well as read it.
        /// GroupIndex counts columns in the order in which CalendarViewGroups holds its groups.
        /// </summary>
        [DispId(1)]
        DateTime Begin { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(2)]
        DateTime End { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(3)]
        bool AllDay { [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(4)]
        int GroupIndex { [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
    }

    /// <summary>
    /// One day shown in a view, split into one group per resource.
    /// </summary>
    [Guid("1502FFCB-C15C-4A0A-A198-7201599D59FF"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarViewDay
    {
        /// <summary>
        /// Read-only; the calendar date this drawn day stands for.
        /// </summary>
        [DispId(1)]
        DateTime Date { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Gives the collection whose Count and indexer reach every group of this day.
        /// </summary>
        [DispId(2)]
        CalendarViewGroups ViewGroups { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// The groups of a view day, in column order.
    /// </summary>
    [Guid("2692BDA9-3856-452C-8615-C0C80777BA88"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarViewGroups : IEnumerable
    {
        /// <summary>
        /// The new modifier hides IEnumerable.GetEnumerator so that foreach reaches this DispId -4
        /// member. The custom marshaler wraps the component's enumerator as an IEnumerator. The
        /// marshaler's assembly-qualified name is resolved when the call is marshalled, so it must
        /// name an assembly the runtime can load.
        /// </summary>
        [DispId(-4), TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        /// <summary>
        /// Gives the number of groups; an index loop over the groups stops here.
        /// </summary>
        [DispId(1)]
        int Count { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// An index loop up to Count and a foreach over this collection reach the same groups. The
        /// foreach yields items typed only as object, which need a cast to CalendarViewGroup.
        /// </summary>
        [DispId(0)]
        CalendarViewGroup this[int Index] { [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// One resource column of a view day, with the events drawn in it.
    /// </summary>
    [Guid("4CFC0FF4-BF84-488D-9682-56C16E7102AF"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarViewGroup
    {
        /// <summary>
        /// Back reference to the day this group belongs to. Code that holds only a group, for
        /// example one reached from a drawn event, can use it to find the group's Date.
        /// </summary>
        [DispId(1)]
        CalendarViewDay ViewDay { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Gives the events drawn in this column on this day; this is the next step on the path
        /// from a view to the stored events.
        /// </summary>
        [DispId(2)]
        CalendarViewEvents ViewEvents { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Typed as a resource collection, so the declaration allows more than one resource per
        /// column.
        /// </summary>
        [DispId(3)]
        CalendarResources MultipleResources { [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// An event as drawn in a view; Selected reads and sets its selection.
    /// </summary>
    [Guid("C836435D-659B-4301-9E03-78DB600264A9"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarViewEvent
    {
        /// <summary>
        /// Reaches the stored event behind this drawn one; the data provider's ChangeEvent takes an
        /// event of this type.
        /// </summary>
        [DispId(1)]
        CalendarEvent Event { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Has a setter, so selection can be changed one drawn event at a time as well as through
        /// CalendarView.SelectViewEvent and UnselectAllEvents.
        /// </summary>
        [DispId(2)]
        bool Selected { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Back reference to the column. From a drawn event, code can climb through ViewGroup to
        /// ViewDay and then to its Date.
        /// </summary>
        [DispId(3)]
        CalendarViewGroup ViewGroup { [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// Drawn events, indexed by position.
    /// </summary>
    [Guid("37C2D9B4-0A07-4996-89BD-0586FE5FB270"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarViewEvents : IEnumerable
    {
        /// <summary>
        /// Follows the same enumerator pattern as CalendarViewGroups: new routes foreach to DispId
        /// -4, and the items come back as object.
        /// </summary>
        [DispId(-4), TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        /// <summary>
        /// This interface declares no C# indexer, so an index loop up to Count calls
        /// get_ViewEvent(i) as a method instead of using brackets.
        /// </summary>
        [DispId(1)]
        int Count { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// ViewEvent is a parameterized property of the component; it is declared by its accessor so
        /// callers keep the get_ViewEvent form.
        /// </summary>
        [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)] CalendarViewEvent get_ViewEvent(int Index);
    }

    /// <summary>
    /// Describes an edit the user starts: its kind and the events it applies to.
    /// </summary>
    [Guid("AFD11197-0667-448C-AB5D-6AE371BAED9E"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarEditOperationParameters
    {
        /// <summary>
        /// Read-only; tells which kind of edit is about to run.
        /// </summary>
        [DispId(1)]
        CalendarEditOperation Operation { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Gives the drawn events the edit applies to, in the same CalendarViewEvents form as a
        /// view's GetSelectedEvents.
        /// </summary>
        [DispId(2)]
        CalendarViewEvents EventViews { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// One calendar event of a data provider; CreateEvent makes it and AddEvent stores it.
    /// </summary>
    [Guid("0E3DE062-B883-4FB6-9B41-2D5E16D07659"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarEvent
    {
        /// <summary>
        /// Read-only, so the id is fixed when the event is created. CreateEvent leaves the choice
        /// to the provider, while CreateEventEx takes it from the caller. The provider's GetEvent
        /// and the control's SelectEventByID both take this value.
        /// </summary>
        [DispId(1)]
        int Id { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Has a setter; ICalendarResource.ExistsScheduleID tests an id like this one against a
        /// resource.
        /// </summary>
        [DispId(2)]
        int ScheduleID { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// An event's span is EndTime minus StartTime; for example, 9:00 to 10:30 gives 90 minutes.
        /// Both times cross as automation dates.
        /// </summary>
        [DispId(3)]
        DateTime StartTime { [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(4)]
        DateTime EndTime { [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Marshalled as a BSTR both ways. TotalEvent.Subject builds text of this kind: three jobs,
        /// 270 booked minutes, money totals hidden and a 480-minute day give "Jobs: 3, 4.5 of 8 h"
        /// in a culture that writes a decimal point.
        /// </summary>
        [DispId(5)]
        string Subject { [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(6)]
        string Body { [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(7)]
        string Location { [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// A flag set together with StartTime and EndTime; the all-day totals are the events this
        /// file's enums describe as using it.
        /// </summary>
        [DispId(8)]
        bool AllDayEvent { [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// A plain int; the data provider's LabelList gives the labels, and TotalEvent keeps a
        /// Label field of the same type.
        /// </summary>
        [DispId(9)]
        int Label { [DispId(9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Typed with CalendarEventBusyStatus, so that enum's explicit numbers are what is written
        /// and read here.
        /// </summary>
        [DispId(10)]
        CalendarEventBusyStatus BusyStatus { [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Read-only property bag. Its indexer reads or writes one value by name, and SaveToString
        /// and LoadFromString move all of them as one string.
        /// </summary>
        [DispId(11)]
        CalendarCustomProperties CustomProperties { [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Icon ids of the event, kept in a collection read-only from here.
        /// </summary>
        [DispId(12)]
        CalendarIconIDs CustomIcons { [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Holds ids, not category objects. Each id is looked up with EventCategories.Find on the
        /// data provider, which yields null for an id that has no category.
        /// </summary>
        [DispId(13)]
        CalendarEventCategoryIDs Categories { [DispId(13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// Category ids of one event, in the same form as CalendarIconIDs.
    /// </summary>
    [Guid("02136017-FD59-473C-9BCE-6ECE030346CB"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarEventCategoryIDs : IEnumerable
    {
        /// <summary>
        /// Follows the same enumerator pattern as the other collections; foreach yields each id
        /// boxed as object.
        /// </summary>
        [DispId(-4), TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        [DispId(1)]
        int Count { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// The indexer has a setter, so writing this[i] changes the id stored at position i.
        /// </summary>
        [DispId(0)]
        int this[int Index] { [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Add takes a category id, while Remove below takes a position. To drop a known id,
        /// compare this[i] for each i below Count and pass the matching position to Remove.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Add(int CategoryID);
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Remove(int Index);
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RemoveAll();
    }

    /// <summary>
    /// A colour category: its id and the gradient drawn behind events that carry it.
    /// </summary>
    [Guid("D80D6405-F7A7-4ACB-BF15-40732C973DBA"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ICalendarEventCategory
    {
        /// <summary>
        /// Has a setter; both the ids in an event's Categories and the argument of
        /// CalendarEventCategories.Find refer to this value.
        /// </summary>
        [DispId(1)]
        int Id { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(2)]
        string Name { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Has no setter, so colours are changed through the returned gradient object rather than
        /// by assigning a new one.
        /// </summary>
        [DispId(3)]
        CalendarThemeColorGradient Background { [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// Coclass interface of a category; new CalendarEventCategory() creates CalendarEventCategoryClass.
    /// </summary>
    [Guid("2C5F9FD8-6E50-43D1-855B-DC51866277EE"), ComImport, CoClass(typeof(CalendarEventCategoryClass))]
    public interface CalendarEventCategory : ICalendarEventCategory
    {
    }

    /// <summary>
    /// Creatable category object; its members are those of ICalendarEventCategory.
    /// </summary>
    [Guid("B7C9F570-AF31-4952-ABEB-AB912E617E67"), ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FCanCreate), ComImport]
    public class CalendarEventCategoryClass : ICalendarEventCategory, CalendarEventCategory
    {
        /// <summary>
        /// These extern members repeat ICalendarEventCategory's members under the same DispIds. A
        /// DispId changed in the interface has to change here too, or the class and the interface
        /// describe different members.
        /// </summary>
        [DispId(1)]
        public virtual extern int Id { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(2)]
        public virtual extern string Name { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        [DispId(3)]
        public virtual extern CalendarThemeColorGradient Background { [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// The categories a data provider knows.
    /// </summary>
    [Guid("FA627D6A-6176-418F-93C3-11DF1C9123D4"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarEventCategories : IEnumerable
    {
        /// <summary>
        /// Follows the same enumerator pattern; each item comes back as object and needs a cast to
        /// CalendarEventCategory.
        /// </summary>
        [DispId(-4), TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        [DispId(1)]
        int Count { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(0)]
        CalendarEventCategory this[int Index] { [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Takes a category object. new CalendarEventCategory() builds one, and the CoClass
        /// attribute turns that call into creation of CalendarEventCategoryClass.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Add([MarshalAs(UnmanagedType.Interface)] CalendarEventCategory Category);
        /// <summary>
        /// Takes a position, not a category id. Find returns an object rather than its position, so
        /// removing by id needs a loop that compares this[i].Id for each i below Count.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Remove(int Index);
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RemoveAll();
        /// <summary>
        /// Finds a category by its id; null when there is none.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)] CalendarEventCategory Find(int CategoryID);
    }

    /// <summary>
    /// A resource: a named column of the calendar with its own data provider and schedule ids.
    /// </summary>
    [Guid("87D4B87F-909B-4D77-9721-9293B194FB5D"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ICalendarResource
    {
        /// <summary>
        /// SetDataProvider takes a provider object and SetDataProvider2 takes a connection string.
        /// Both carry the same flag about closing the provider when the resource is destroyed.
        /// </summary>
        [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void SetDataProvider([MarshalAs(UnmanagedType.Interface)] CalendarDataProvider DataProvider, bool bCloseDataProviderWhenDestroy);
        [DispId(16), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void SetDataProvider2([MarshalAs(UnmanagedType.BStr)] string ConnectionString, bool bCloseDataProviderWhenDestroy);
        /// <summary>
        /// The second argument is named for the case IsSchedulesSetEmpty reports: a resource that
        /// has no schedule ids.
        /// </summary>
        [DispId(13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool ExistsScheduleID(int ScheduleID, bool bReturnTrueIfSchedulesSetEmpty);
        [DispId(14), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool IsSchedulesSetEmpty();
        /// <summary>
        /// Gives one day's events as this resource sees them;
        /// CalendarDataProvider.RetrieveDayEvents answers the same question for a whole provider.
        /// </summary>
        [DispId(15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)] CalendarEvents RetrieveDayEvents(DateTime Day);
        [DispId(1)]
        string Name { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] set; }
        /// <summary>
        /// Read-only; a provider reaches a resource only through the two SetDataProvider methods
        /// above.
        /// </summary>
        [DispId(2)]
        CalendarDataProvider DataProvider { [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(3)]
        CalendarScheduleIDs ScheduleIDs { [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// Coclass interface; new CalendarResource() creates CalendarResourceClass.
    /// </summary>
    [Guid("4BF5DB36-963F-4512-8CCC-986BFA0B4AF7"), ComImport, CoClass(typeof(CalendarResourceClass))]
    public interface CalendarResource : ICalendarResource
    {
    }

    /// <summary>
    /// The resources shown side by side.
    /// </summary>
    [Guid("D9A96725-876B-4B64-884C-FA4738D370F4"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ICalendarResources : IEnumerable
    {
        /// <summary>
        /// Follows the same enumerator pattern; the items need a cast to CalendarResource.
        /// </summary>
        [DispId(-4), TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        [DispId(1)]
        int Count { [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
        [DispId(0)]
        CalendarResource this[int Index] { [DispId(0), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Resources are gathered here first. The whole collection, itself made with new
        /// CalendarResources(), then goes to the control's SetMultipleResources or
        /// SetMultipleResourcesEx.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Add([MarshalAs(UnmanagedType.Interface)] CalendarResource pResource);
        /// <summary>
        /// Takes a position in this collection, as the other collections' Remove methods do.
        /// </summary>
        [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void Remove(int Index);
        [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RemoveAll();
    }

    /// <summary>
    /// Coclass interface; new CalendarResources() creates CalendarResourcesClass.
    /// </summary>
    [Guid("021EA5EE-B748-4C81-AB6B-C88818D3CD43"), ComImport, CoClass(typeof(CalendarResourcesClass))]
    public interface CalendarResources : ICalendarResources
    {
    }

    /// <summary>
    /// The Office 2007 theme; CustomIcons holds the icons events show by id.
    /// </summary>
    [Guid("505E12D2-3395-42BC-AF49-190CD77509D8"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ICalendarThemeOffice2007
    {
        [DispId(100), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RefreshMetrics();
        /// <summary>
        /// Takes the image list as a plain IDispatch object, unlike the CustomIcons property, which
        /// returns the typed CalendarThemeImageList. An object from that property or from new
        /// CalendarThemeImageList() can be passed.
        /// </summary>
        [DispId(102), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void SetCustomIcons([MarshalAs(UnmanagedType.IDispatch)][In] object ImageList);
        /// <summary>
        /// Takes a PropExchange of the kind ICalendarGlobalSettings.CreatePropExchange returns, the
        /// same type ICalendarResourcesManager.DoExchangeCfg takes.
        /// </summary>
        [DispId(103), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void DoPropExchange([MarshalAs(UnmanagedType.Interface)][In] PropExchange pPX);
        [DispId(101)]
        CalendarThemeImageList CustomIcons { [DispId(101), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }

    /// <summary>
    /// Coclass interface; new CalendarThemeOffice2007() creates CalendarThemeOffice2007Class.
    /// </summary>
    [Guid("8CE39FC6-36D6-45DF-9223-F9A748735369"), ComImport, CoClass(typeof(CalendarThemeOffice2007Class))]
    public interface CalendarThemeOffice2007 : ICalendarThemeOffice2007
    {
    }

    /// <summary>
    /// Images by id, for a theme's custom icons.
    /// </summary>
    [Guid("AF57FA5D-0763-4320-8375-D2DDB572A8BE"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ICalendarThemeImageList
    {
        /// <summary>
        /// Handles are declared as 32-bit ints, so a managed IntPtr handle goes through ToInt32. In
        /// a 64-bit process that call throws OverflowException when the value does not fit. The
        /// bool result reports whether the image was added.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool AddBitmap([MarshalAs(UnmanagedType.I4)][In][ComAliasName("stdole.OLE_HANDLE")] int Handle, [In][MarshalAs(UnmanagedType.I4)] int nID);
        /// <summary>
        /// Loads the bitmap from a file path instead of a handle and stores it under nID; the bool
        /// reports the outcome.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool LoadBitmap([MarshalAs(UnmanagedType.BStr)][In] string Path, [MarshalAs(UnmanagedType.I4)][In] int nID);
        /// <summary>
        /// Takes the image id given when the image was added, not a position as in the collection
        /// interfaces.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool Remove([MarshalAs(UnmanagedType.I4)][In] int nID);
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RemoveAll();
        /// <summary>
        /// Adds an icon by its handle under the given id.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool AddIcon([ComAliasName("stdole.OLE_HANDLE")] int hIcon, int nID);
        /// <summary>
        /// Gives the number of images currently held, counting those added by bitmap, file or icon.
        /// </summary>
        [DispId(6)]
        int Count { [DispId(6), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)] get; }
    }

    /// <summary>
    /// Coclass interface; creates CalendarThemeImageListClass.
    /// </summary>
    [Guid("E77CC66D-BA88-4F1A-BBBB-590DADC2E6F9"), ComImport, CoClass(typeof(CalendarThemeImageListClass))]
    public interface CalendarThemeImageList : ICalendarThemeImageList
    {
    }

    /// <summary>
    /// The control's standard dialogs, as CalendarDialogsClass holds them.
    /// </summary>
    [Guid("0F537985-5E11-42B5-8A50-2C056C400BBE"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ICalendarDialogs
    {
        /// <summary>
        /// ShowEditEvent works on an existing event, ShowNewEvent2 on an event the caller has
        /// already made (for example with CreateEvent), and ShowNewEvent on neither. Each returns a
        /// bool.
        /// </summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool ShowEditEvent([MarshalAs(UnmanagedType.Interface)] CalendarEvent Event);
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool ShowNewEvent();
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool ShowNewEvent2([MarshalAs(UnmanagedType.Interface)] CalendarEvent NewEvent);
        /// <summary>
        /// Takes the master event of a recurring series rather than one of its occurrences.
        /// </summary>
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool ShowEditRecurrence([MarshalAs(UnmanagedType.Interface)] CalendarEvent MasterEvent);
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool ShowTimeScaleProperties();
        /// <summary>
        /// Only this call of the three reminder-window calls returns a result; ShowRemindersWindow
        /// and CloseRemindersWindow return nothing.
        /// </summary>
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool CreateRemindersWindow();
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ShowRemindersWindow();
        [DispId(17)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void CloseRemindersWindow();
    }

    /// <summary>
    /// Coclass interface; creates CalendarDialogsClass.
    /// </summary>
    [Guid("B5D50243-4322-4EA6-AE2E-87AA73683CF2"), ComImport, CoClass(typeof(CalendarDialogsClass))]
    public interface CalendarDialogs : ICalendarDialogs
    {
    }

    /// <summary>
    /// Settings shared by all controls, as CalendarGlobalSettingsClass holds them.
    /// </summary>
    [Guid("65F03447-D5D4-4EAD-9AD3-795FDD4D99A9"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ICalendarGlobalSettings
    {
        /// <summary>
        /// Returns a PropExchange, the argument type of both the theme's DoPropExchange and the
        /// manager's DoExchangeCfg.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x6b)]
        PropExchange CreatePropExchange();
    }

    /// <summary>
    /// Coclass interface; creates CalendarGlobalSettingsClass.
    /// </summary>
    [Guid("EF5EFAED-F58E-4A0D-8BAF-2A9A298A0CAB"), ComImport, CoClass(typeof(CalendarGlobalSettingsClass))]
    public interface CalendarGlobalSettings : ICalendarGlobalSettings
    {
    }

    /// <summary>
    /// Keeps data providers and resources and applies them to a control, as
    /// CalendarResourcesManagerClass holds them.
    /// </summary>
    [Guid("CEF79BCD-27EB-46F6-BE84-37370687E3E1"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ICalendarResourcesManager
    {
        /// <summary>
        /// Providers are kept in a list addressed by position. SetDataProvider and
        /// RemoveDataProvider take that Index, GetDataProviderIndex maps a connection string to it,
        /// and GetDataProviderConnStr maps back.
        /// </summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool AddDataProvider([MarshalAs(UnmanagedType.BStr)] string ConnectionString, int eDPFlags);
        [DispId(11)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool SetDataProvider(int Index, [MarshalAs(UnmanagedType.BStr)] string ConnectionString, int eDPFlags);
        [DispId(14)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RemoveDataProvider(int Index);
        /// <summary>
        /// Looks a provider up by its connection string rather than by its position.
        /// </summary>
        [DispId(15)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        CalendarDataProvider GetDataProvider([MarshalAs(UnmanagedType.BStr)] string ConnectionString);
        [DispId(16)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        int GetDataProviderIndex([MarshalAs(UnmanagedType.BStr)] string ConnectionString);
        [DispId(17)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDataProviderConnStr(int Index);
        /// <summary>
        /// Resources are added by name with an enabled flag, read back with get_Resource and
        /// reordered with MoveResource.
        /// </summary>
        [DispId(20)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool AddResource([MarshalAs(UnmanagedType.BStr)] string Name, bool Enabled);
        /// <summary>
        /// SpecialName marks this method as an indexed property accessor for COM; C# code still
        /// calls it as the method get_Resource(i).
        /// </summary>
        [DispId(22)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.Interface)]
        CalendarResourceDescription get_Resource(int Index);
        [DispId(23)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RemoveResource(int Index);
        /// <summary>
        /// Moves one resource from Index to NewIndex in the list that get_Resource reads.
        /// </summary>
        [DispId(24)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void MoveResource(int Index, int NewIndex);
        [DispId(30)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void DoExchangeCfg([MarshalAs(UnmanagedType.Interface)] PropExchange PX);
        /// <summary>
        /// SaveCfg and LoadCfg are the file-based counterparts of DoExchangeCfg and report success
        /// as a bool.
        /// </summary>
        [DispId(31)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool SaveCfg([MarshalAs(UnmanagedType.BStr)] string strFileName);
        [DispId(32)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        bool LoadCfg([MarshalAs(UnmanagedType.BStr)] string strFileName);
        /// <summary>
        /// Takes the CalendarControl interface, which CalendarControlClass implements, so the
        /// control object itself is passed.
        /// </summary>
        [DispId(33)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void ApplyToCalendar([MarshalAs(UnmanagedType.Interface)] CalendarControl pCalendar);
        [DispId(34)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RemoveAll();
    }

    /// <summary>
    /// Coclass interface; creates CalendarResourcesManagerClass.
    /// </summary>
    [Guid("F46E4132-2C36-4CE2-B84C-8B1C0F385C16"), ComImport, CoClass(typeof(CalendarResourcesManagerClass))]
    public interface CalendarResourcesManager : ICalendarResourcesManager
    {
    }

    /// <summary>
    /// System colours the controls draw with, as ColorManagerClass holds them.
    /// </summary>
    [Guid("D0DA5441-B472-41A6-86F4-2274F3234644"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IColorManager
    {
        /// <summary>
        /// Color is an OLE_COLOR held in a uint. For a plain RGB colour the low byte is red, then
        /// green, then blue, so pure red is 0x000000FF and pure blue is 0x00FF0000.
        /// ColorTranslator.ToOle gives this layout from a System.Drawing.Color as an int, to be
        /// cast to uint.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        void SetColor(XTPColorManagerColor Index, [ComAliasName("stdole.OLE_COLOR")] uint Color);
        /// <summary>
        /// Returns the XTPCurrentSystemTheme value the component reports.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        XTPCurrentSystemTheme GetCurrentSystemTheme();
    }

    /// <summary>
    /// Coclass interface; creates ColorManagerClass.
    /// </summary>
    [Guid("52ACA251-E02E-4C31-8139-2C23C77BBF4D"), ComImport, CoClass(typeof(ColorManagerClass))]
    public interface ColorManager : IColorManager
    {
    }

    /// <summary>
    /// Coclass interface of the caption bar control.
    /// </summary>
    [Guid("C0DE1850-0C5A-4DEC-8140-3F8E7F3B1944"), ComImport, CoClass(typeof(CalendarCaptionBarClass))]
    public interface CalendarCaptionBar : _DCalendarCaptionBar, _DCalendarCaptionBarEvents_Event
    {
    }

    /// <summary>
    /// Coclass interface of the date picker control.
    /// </summary>
    [Guid("C0DE1850-23F2-4A5C-ACB7-FF7058B52F63"), ComImport, CoClass(typeof(DatePickerClass))]
    public interface DatePicker : _DDatePicker, _DDatePickerEvents_Event
    {
    }

    /// <summary>
    /// .NET view of the caption bar's outgoing events. The add and remove pairs are the ones
    /// _DCalendarCaptionBarEvents_EventProvider implements over the connection point.
    /// </summary>
    [ComVisible(false), TypeLibType(TypeLibTypeFlags.FHidden), ComEventInterface(typeof(_DCalendarCaptionBarEvents), typeof(_DCalendarCaptionBarEvents_EventProvider))]
    public interface _DCalendarCaptionBarEvents_Event
    {
        /// <summary>
        /// These are plain methods, not C# events, so += does not work on them; callers pass a
        /// handler to add_ExpandButtonClick and its siblings directly. The ComEventInterface
        /// attribute tells the runtime which provider class to use when the control is cast to this
        /// interface.
        /// </summary>
        void add_ExpandButtonClick(_DCalendarCaptionBarEvents_ExpandButtonClickEventHandler handler);
        void remove_ExpandButtonClick(_DCalendarCaptionBarEvents_ExpandButtonClickEventHandler handler);
        void add_BeforeItemClick(_DCalendarCaptionBarEvents_BeforeItemClickEventHandler handler);
        void remove_BeforeItemClick(_DCalendarCaptionBarEvents_BeforeItemClickEventHandler handler);
        void add_BeforeItemClickV(_DCalendarCaptionBarEvents_BeforeItemClickVEventHandler handler);
        void remove_BeforeItemClickV(_DCalendarCaptionBarEvents_BeforeItemClickVEventHandler handler);
        /// <summary>
        /// ReCreated is declared for the caption bar, the date picker and the calendar, each with
        /// its own delegate type, so one handler method needs a separate delegate for each control.
        /// </summary>
        void add_ReCreated(_DCalendarCaptionBarEvents_ReCreatedEventHandler handler);
        void remove_ReCreated(_DCalendarCaptionBarEvents_ReCreatedEventHandler handler);
    }

    /// <summary>
    /// .NET view of the date picker's outgoing events. The add and remove pairs are the ones
    /// _DDatePickerEvents_EventProvider implements over the connection point.
    /// </summary>
    [ComVisible(false), TypeLibType(TypeLibTypeFlags.FHidden), ComEventInterface(typeof(_DDatePickerEvents), typeof(_DDatePickerEvents_EventProvider))]
    public interface _DDatePickerEvents_Event
    {
        /// <summary>
        /// Uses the same add_ and remove_ pattern as the caption bar. SelectionChanged, MouseMove
        /// and KeyDown here use date picker delegate types, distinct from the calendar's events of
        /// the same names.
        /// </summary>
        void add_SelectionChanged(_DDatePickerEvents_SelectionChangedEventHandler handler);
        void remove_SelectionChanged(_DDatePickerEvents_SelectionChangedEventHandler handler);
        void add_DayMetrics(_DDatePickerEvents_DayMetricsEventHandler handler);
        void remove_DayMetrics(_DDatePickerEvents_DayMetricsEventHandler handler);
        void add_MonthChanged(_DDatePickerEvents_MonthChangedEventHandler handler);
        void remove_MonthChanged(_DDatePickerEvents_MonthChangedEventHandler handler);
        void add_MouseMove(_DDatePickerEvents_MouseMoveEventHandler handler);
        void remove_MouseMove(_DDatePickerEvents_MouseMoveEventHandler handler);
        void add_KeyDown(_DDatePickerEvents_KeyDownEventHandler handler);
        void remove_KeyDown(_DDatePickerEvents_KeyDownEventHandler handler);
        void add_ReCreated(_DDatePickerEvents_ReCreatedEventHandler handler);
        void remove_ReCreated(_DDatePickerEvents_ReCreatedEventHandler handler);
    }

    /// <summary>
    /// Recurrence pattern of a recurring event; its members are not used by these parts.
    /// </summary>
    [Guid("323D5462-03D3-4B9E-A1F4-358615F910EA"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarRecurrencePattern
    {
    }

    /// <summary>
    /// One reminder the control raises; its members are not used by these parts.
    /// </summary>
    [Guid("6F61FD2D-E207-4442-A7AD-12BCB816BB00"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarReminder
    {
    }

    /// <summary>
    /// Drawing metrics of one date picker day, handed to DayMetrics; its members are not used by these
    /// parts.
    /// </summary>
    [Guid("4CEEB67F-5759-452E-A4EC-F392E63B9DE3"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface DatePickerDayMetrics
    {
    }

    /// <summary>
    /// A rectangle of theme metrics; its members are not used by these parts.
    /// </summary>
    [Guid("21079868-6086-425F-AA28-80927B71E0FB"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarThemeRect
    {
    }

    /// <summary>
    /// Week view day part of the Office 2007 theme; its members are not used by these parts.
    /// </summary>
    [Guid("EC673AC1-68EA-4385-A176-14D8BAD1F01D"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarThemeOffice2007WeekViewDay
    {
    }

    /// <summary>
    /// Week view event part of the Office 2007 theme; its members are not used by these parts.
    /// </summary>
    [Guid("7CDE6A82-13A6-40D3-84A1-6DCD873CCDF8"), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport, InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface CalendarThemeOffice2007WeekViewEvent
    {
    }
}
