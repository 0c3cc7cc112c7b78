// Stand-in for the third-party calendar ActiveX control (the control the Access front end hosts and hands
// to GarnoLin.CalendarDriver.SetCalendar) together with its interop assembly XtremeCalendarControl.
// There is no COM or ActiveX here, so this assembly takes the interop assembly's place where the program
// runs: the same names, and only the members GarnoLin calls, declared on the same interfaces. It keeps the
// days shown, the resources with their custom data providers and the events added to them, and it raises
// the control's events: DoCreateEvent when a custom provider stores an event (which gives the event its
// id), and, when the host asks through Click, DblClick, MoveTo, ItemText and Drag, the mouse, selection
// and edit events the user's actions would raise. Nothing is drawn.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

namespace XtremeCalendarControl
{
    public enum CalendarViewType { xtpCalendarDayView = 0, xtpCalendarWorkWeekView = 1, xtpCalendarWeekView = 2, xtpCalendarMonthView = 3, xtpCalendarFullWeekView = 4, xtpCalendarTimeLineView = 5 }
    public enum CalendarEventBusyStatus { xtpCalendarBusyStatusFree = 0, xtpCalendarBusyStatusTentative = 1, xtpCalendarBusyStatusBusy = 2, xtpCalendarBusyStatusOutOfOffice = 3 }
    public enum CalendarDataProviderCacheMode { xtpCalendarDPCacheModeOff = 0, xtpCalendarDPCacheModeOnRepeat = 1, xtpCalendarDPCacheModeOnClear = 2 }
    public enum CalendarSelectionChanged { xtpCalendarSelectionUnknown = 0, xtpCalendarSelectionDays = 1, xtpCalendarSelectionEvents = 2 }
    public enum CalendarEditOperation { xtpCalendarEO_Unknown = 0, xtpCalendarEO_DragCopy = 1, xtpCalendarEO_DragMove = 2, xtpCalendarEO_DragResizeBegin = 3, xtpCalendarEO_DragResizeEnd = 4, xtpCalendarEO_DeleteEvent = 13 }
    public enum CalendarHitTestCode { xtpCalendarHitTestUnknown = 0, xtpCalendarHitTestDayArea = 1, xtpCalendarHitTestEventTextArea = 0x20, xtpCalendarHitTestEvent = 0xff0, xtpCalendarHitTestDayViewCell = 0x2000, xtpCalendarHitTestDayViewAllDayEvent = 0x4000 }

    public delegate void _DCalendarControlEvents_DoCreateEventEventHandler(CalendarEvent pEvent, ref int NewEventID, ref bool bResult);
    public delegate void _DCalendarControlEvents_DoUpdateEventEventHandler(CalendarEvent pEvent, ref bool bResult);
    public delegate void _DCalendarControlEvents_DoDeleteEventEventHandler(CalendarEvent pEvent, ref bool bResult);
    public delegate void _DCalendarControlEvents_BeforeEditOperationEventHandler(CalendarEditOperationParameters OpParams, ref bool bCancelOperation);
    public delegate void _DCalendarControlEvents_IsEditOperationDisabledEventHandler(CalendarEditOperationParameters OpParams, ref bool bDisableOperation);
    public delegate void _DCalendarControlEvents_GetItemTextEventHandler(CalendarGetItemTextParams ItemParams);
    public delegate void _DCalendarControlEvents_MouseDownEventHandler(short Button, short Shift, int x, int y);
    public delegate void _DCalendarControlEvents_MouseUpEventHandler(short Button, short Shift, int x, int y);
    public delegate void _DCalendarControlEvents_MouseMoveEventHandler(short Button, short Shift, int x, int y);
    public delegate void _DCalendarControlEvents_DblClickEventHandler();
    public delegate void _DCalendarControlEvents_SelectionChangedEventHandler(CalendarSelectionChanged SelType);

    public interface _DCalendarControl
    {
        void SetTheme(object Theme);
        void SetMultipleResources(CalendarResources MultipleResources);
        void EnableToolTips(bool Enable);
        bool ShowPrintPageSetup();
        void PrintPreview(bool ShowPrintDialog);
        CalendarViewType ViewType { get; set; }
        CalendarDayView DayView { get; }
        CalendarMonthView MonthView { get; }
        CalendarView ActiveView { get; }
        CalendarDataProvider DataProvider { get; }
        CalendarResources MultipleResources { get; }
        CalendarPrintOptions PrintOptions { get; }
    }

    public interface _DCalendarControlEvents_Event
    {
        event _DCalendarControlEvents_DoCreateEventEventHandler DoCreateEvent;
        event _DCalendarControlEvents_DoUpdateEventEventHandler DoUpdateEvent;
        event _DCalendarControlEvents_DoDeleteEventEventHandler DoDeleteEvent;
        event _DCalendarControlEvents_BeforeEditOperationEventHandler BeforeEditOperation;
        event _DCalendarControlEvents_IsEditOperationDisabledEventHandler IsEditOperationDisabled;
        event _DCalendarControlEvents_GetItemTextEventHandler GetItemText;
        event _DCalendarControlEvents_MouseDownEventHandler MouseDown;
        event _DCalendarControlEvents_MouseUpEventHandler MouseUp;
        event _DCalendarControlEvents_MouseMoveEventHandler MouseMove;
        event _DCalendarControlEvents_DblClickEventHandler DblClick;
        event _DCalendarControlEvents_SelectionChangedEventHandler SelectionChanged;
    }

    public interface CalendarControl : _DCalendarControl, _DCalendarControlEvents_Event { }

    public interface CalendarCustomProperties : IEnumerable
    {
        [IndexerName("Property")]
        object this[string strName] { get; set; }
        int Count { get; }
    }

    public interface CalendarIconIDs { void Add(int iconID); }
    public interface CalendarEventCategoryIDs { void Add(int CategoryID); }
    public interface CalendarScheduleIDs { int Count { get; } int this[int Index] { get; } void Add(int ScheduleID); }

    public interface CalendarEvent
    {
        int Id { get; }
        int ScheduleID { get; set; }
        DateTime StartTime { get; set; }
        DateTime EndTime { get; set; }
        string Subject { get; set; }
        string Body { get; set; }
        string Location { get; set; }
        bool AllDayEvent { get; set; }
        int Label { get; set; }
        CalendarEventBusyStatus BusyStatus { get; set; }
        CalendarCustomProperties CustomProperties { get; }
        CalendarIconIDs CustomIcons { get; }
        CalendarEventCategoryIDs Categories { get; }
    }

    public interface CalendarThemeColorGradient { float GradientFactor { get; set; } void SetSolidColor(uint Color); }
    public interface ICalendarEventCategory { int Id { get; set; } CalendarThemeColorGradient Background { get; } }
    public interface CalendarEventCategory : ICalendarEventCategory { }
    public interface CalendarEventCategories { void Add(CalendarEventCategory Category); CalendarEventCategory Find(int CategoryID); }

    public interface CalendarSchedule { int Id { get; } string Name { get; } CalendarCustomProperties CustomProperties { get; } }
    public interface CalendarSchedules : IEnumerable
    {
        new IEnumerator GetEnumerator();
        int Count { get; }
        CalendarSchedule this[int Index] { get; }
        bool AddNewSchedule(string ScheduleName);
        bool RemoveSchedule(int ScheduleID);
    }

    public interface CalendarDataProvider
    {
        CalendarDataProviderCacheMode CacheMode { get; set; }
        bool Create();
        CalendarEvent CreateEvent();
        void AddEvent(CalendarEvent Event);
        void RemoveAllEvents();
        void ClearCache();
        CalendarSchedules Schedules { get; }
        CalendarEventCategories EventCategories { get; }
    }

    public interface ICalendarResource
    {
        void SetDataProvider2(string ConnectionString, bool bCloseDataProviderWhenDestroy);
        CalendarDataProvider DataProvider { get; }
        string Name { get; set; }
        CalendarScheduleIDs ScheduleIDs { get; }
    }
    public interface CalendarResource : ICalendarResource { }
    public interface ICalendarResources : IEnumerable { int Count { get; } CalendarResource this[int Index] { get; } void Add(CalendarResource pResource); void RemoveAll(); }
    public interface CalendarResources : ICalendarResources { }

    public interface ICalendarThemeImageList { bool AddIcon(int hIcon, int nID); int Count { get; } }
    public interface CalendarThemeImageList : ICalendarThemeImageList { }
    public interface ICalendarThemeOffice2007 { CalendarThemeImageList CustomIcons { get; } }
    public interface CalendarThemeOffice2007 : ICalendarThemeOffice2007 { }

    public interface CalendarViewSelection { DateTime Begin { get; set; } DateTime End { get; set; } int GroupIndex { get; set; } }
    public interface CalendarDayView
    {
        void ShowDays(DateTime DayBegin, DateTime DayEnd);
        void AddDay(DateTime Day);
        int DaysCount { get; }
        CalendarViewSelection Selection { get; }
        int TimeScale { get; }
        DateTime TimeScaleMinTime { get; }
        DateTime TimeScaleMaxTime { get; }
    }
    public interface CalendarMonthView { int DaysCount { get; } }
    public interface CalendarView
    {
        CalendarHitTestInfo HitTest();
        CalendarViewEvents GetSelectedEvents { get; }
        void SelectViewEvent(CalendarViewEvent ViewEvent, bool Select);
        CalendarResources MultipleResources { get; }
        CalendarViewSelection Selection { get; }
    }
    public interface CalendarViewEvent { CalendarEvent Event { get; } bool Selected { get; set; } }
    public interface CalendarViewEvents : IEnumerable { new IEnumerator GetEnumerator(); int Count { get; } CalendarViewEvent get_ViewEvent(int Index); }
    public interface CalendarViewGroup { CalendarViewEvents ViewEvents { get; } CalendarResources MultipleResources { get; } }
    public interface CalendarViewGroups : IEnumerable { new IEnumerator GetEnumerator(); }
    public interface CalendarViewDay { DateTime Date { get; } CalendarViewGroups ViewGroups { get; } }
    public interface CalendarHitTestInfo { CalendarViewEvent ViewEvent { get; } CalendarViewGroup ViewGroup { get; } CalendarViewDay ViewDay { get; } CalendarHitTestCode HitCode { get; } }
    public interface CalendarGetItemTextParams { string Text { get; set; } int Item { get; } CalendarViewEvent ViewEvent { get; } }
    public interface CalendarEditOperationParameters { CalendarEditOperation Operation { get; } }
    public interface CalendarPrintOptions { DateTime PrintFrom { get; set; } DateTime PrintTo { get; set; } }

    // ---- the working parts ----

    public class CustomPropertiesClass : CalendarCustomProperties
    {
        private readonly Dictionary<string, object> items = new Dictionary<string, object>();
        [IndexerName("Property")]
        public object this[string strName]
        {
            get { object v; return items.TryGetValue(strName, out v) ? v : null; }
            set { items[strName] = value; }
        }
        public int Count { get { return items.Count; } }
        public IEnumerator GetEnumerator() { return items.Keys.GetEnumerator(); }
    }

    public class IdListClass : CalendarIconIDs, CalendarEventCategoryIDs, CalendarScheduleIDs
    {
        public readonly List<int> Items = new List<int>();
        public int Count { get { return Items.Count; } }
        public int this[int Index] { get { return Items[Index]; } }
        public void Add(int id) { Items.Add(id); }
        public override string ToString() { return string.Join(",", Items); }
    }

    public class CalendarEventClass : CalendarEvent
    {
        internal CalendarDataProviderClass Provider;
        public int Id { get; internal set; }
        public int ScheduleID { get; set; }
        public DateTime StartTime { get; set; }
        public DateTime EndTime { get; set; }
        public string Subject { get; set; }
        public string Body { get; set; }
        public string Location { get; set; }
        public bool AllDayEvent { get; set; }
        public int Label { get; set; }
        public CalendarEventBusyStatus BusyStatus { get; set; }
        public CalendarCustomProperties CustomProperties { get; } = new CustomPropertiesClass();
        public CalendarIconIDs CustomIcons { get; } = new IdListClass();
        public CalendarEventCategoryIDs Categories { get; } = new IdListClass();
        public override string ToString()
        {
            return string.Format("#{0} {1:yyyy-MM-dd HH:mm}-{2:HH:mm}{3} \"{4}\"", Id, StartTime, EndTime, AllDayEvent ? " all-day" : "", Subject);
        }
    }

    public class CalendarThemeColorGradientClass : CalendarThemeColorGradient
    {
        public float GradientFactor { get; set; }
        public uint Color { get; private set; }
        public void SetSolidColor(uint Color) { this.Color = Color; }
    }

    public class CalendarEventCategoryClass : CalendarEventCategory
    {
        public int Id { get; set; }
        public CalendarThemeColorGradient Background { get; } = new CalendarThemeColorGradientClass();
    }

    public class CalendarEventCategoriesClass : CalendarEventCategories
    {
        public readonly List<CalendarEventCategory> Items = new List<CalendarEventCategory>();
        public void Add(CalendarEventCategory Category) { Items.Add(Category); }
        public CalendarEventCategory Find(int CategoryID) { return Items.FirstOrDefault(c => c.Id == CategoryID); }
    }

    public class CalendarScheduleClass : CalendarSchedule
    {
        public int Id { get; internal set; }
        public string Name { get; internal set; }
        public CalendarCustomProperties CustomProperties { get; } = new CustomPropertiesClass();
    }

    public class CalendarSchedulesClass : CalendarSchedules
    {
        private readonly List<CalendarSchedule> items = new List<CalendarSchedule>();
        private int nextId;
        public int Count { get { return items.Count; } }
        public CalendarSchedule this[int Index] { get { return items[Index]; } }
        public bool AddNewSchedule(string ScheduleName)
        {
            items.Add(new CalendarScheduleClass { Id = nextId++, Name = ScheduleName });
            return true;
        }
        /// <summary>Removes the schedule with that id; false when there is none.</summary>
        public bool RemoveSchedule(int ScheduleID) { return items.RemoveAll(s => s.Id == ScheduleID) > 0; }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
    }

    public class CalendarDataProviderClass : CalendarDataProvider
    {
        internal CalendarControlClass Control;
        internal bool Custom;
        public readonly List<CalendarEventClass> Events = new List<CalendarEventClass>();
        public CalendarDataProviderCacheMode CacheMode { get; set; }
        /// <summary>
        /// Create reports success without creating anything, where the ActiveX control creates the
        /// data source that the connection string names.
        /// </summary>
        public bool Create() { return true; }
        public CalendarEvent CreateEvent() { return new CalendarEventClass(); }

        /// <summary>
        /// Stores the event. A custom provider ("Provider=Custom;") asks the control's host to store
        /// it through DoCreateEvent, which gives the event its id; without a host the provider
        /// numbers events itself.
        /// </summary>
        public void AddEvent(CalendarEvent Event)
        {
            CalendarEventClass ev = (CalendarEventClass)Event;
            int newId = CalendarControlClass.NextEventId();
            bool result = true;
            if (Custom && Control != null) Control.RaiseDoCreateEvent(ev, ref newId, ref result);
            if (!result) return;
            ev.Id = newId;
            ev.Provider = this;
            Events.Add(ev);
        }
        public void RemoveAllEvents() { Events.Clear(); }
        /// <summary>
        /// ClearCache does nothing and CacheMode is only stored: events live in the Events list and
        /// no cache exists, whereas the ActiveX control caches events by that mode.
        /// </summary>
        public void ClearCache() { }
        public CalendarSchedules Schedules { get; } = new CalendarSchedulesClass();
        public CalendarEventCategories EventCategories { get; } = new CalendarEventCategoriesClass();
    }

    public class CalendarResourceClass : CalendarResource
    {
        private CalendarDataProviderClass provider;
        public void SetDataProvider2(string ConnectionString, bool bCloseDataProviderWhenDestroy)
        {
            // Only the prefix is checked, case-insensitively; the rest of the string and
            // bCloseDataProviderWhenDestroy are ignored, and the new provider starts empty in
            // memory, whereas the ActiveX control opens the data source the string names. Each
            // call replaces the provider and drops its events, and the new provider is tied to no
            // control until SetMultipleResources runs.
            provider = new CalendarDataProviderClass { Custom = ConnectionString.StartsWith("Provider=Custom", StringComparison.OrdinalIgnoreCase) };
        }
        public CalendarDataProvider DataProvider { get { return provider; } }
        public string Name { get; set; }
        public CalendarScheduleIDs ScheduleIDs { get; } = new IdListClass();
    }

    public class CalendarResourcesClass : CalendarResources
    {
        internal readonly List<CalendarResource> Items = new List<CalendarResource>();
        public int Count { get { return Items.Count; } }
        public CalendarResource this[int Index] { get { return Items[Index]; } }
        public void Add(CalendarResource pResource) { Items.Add(pResource); }
        public void RemoveAll() { Items.Clear(); }
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class CalendarThemeImageListClass : CalendarThemeImageList
    {
        private readonly Dictionary<int, int> icons = new Dictionary<int, int>();
        /// <summary>
        /// The handle is only recorded under its id, replacing any earlier handle with that id; no
        /// icon is loaded and the result is always true, whereas the ActiveX control adds the icon
        /// to its image list.
        /// </summary>
        public bool AddIcon(int hIcon, int nID) { icons[nID] = hIcon; return true; }
        public int Count { get { return icons.Count; } }
    }

    public class CalendarThemeOffice2007Class : CalendarThemeOffice2007
    {
        public CalendarThemeImageList CustomIcons { get; } = new CalendarThemeImageListClass();
    }

    public class CalendarViewSelectionClass : CalendarViewSelection
    {
        public DateTime Begin { get; set; }
        public DateTime End { get; set; }
        public int GroupIndex { get; set; }
    }

    public class CalendarViewEventClass : CalendarViewEvent
    {
        public CalendarEvent Event { get; internal set; }
        public bool Selected { get; set; }
        public override string ToString() { return Event.ToString(); }
    }

    public class CalendarViewEventsClass : CalendarViewEvents
    {
        internal readonly List<CalendarViewEvent> Items = new List<CalendarViewEvent>();
        public int Count { get { return Items.Count; } }
        public CalendarViewEvent get_ViewEvent(int Index) { return Items[Index]; }
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class CalendarViewGroupClass : CalendarViewGroup
    {
        public CalendarViewEvents ViewEvents { get; internal set; }
        public CalendarResources MultipleResources { get; internal set; }
    }

    public class CalendarViewGroupsClass : CalendarViewGroups
    {
        internal readonly List<CalendarViewGroup> Items = new List<CalendarViewGroup>();
        public IEnumerator GetEnumerator() { return Items.GetEnumerator(); }
    }

    public class CalendarViewDayClass : CalendarViewDay
    {
        public DateTime Date { get; internal set; }
        public CalendarViewGroups ViewGroups { get; internal set; }
    }

    public class CalendarHitTestInfoClass : CalendarHitTestInfo
    {
        public CalendarViewEvent ViewEvent { get; internal set; }
        public CalendarViewGroup ViewGroup { get; internal set; }
        public CalendarViewDay ViewDay { get; internal set; }
        public CalendarHitTestCode HitCode { get; internal set; }
    }

    public class CalendarGetItemTextParamsClass : CalendarGetItemTextParams
    {
        public string Text { get; set; }
        public int Item { get; internal set; }
        public CalendarViewEvent ViewEvent { get; internal set; }
    }

    public class CalendarEditOperationParametersClass : CalendarEditOperationParameters
    {
        public CalendarEditOperation Operation { get; internal set; }
    }

    public class CalendarPrintOptionsClass : CalendarPrintOptions
    {
        public DateTime PrintFrom { get; set; }
        public DateTime PrintTo { get; set; }
    }

    /// <summary>
    /// The day view: the days shown, the selected slot and the time scale (15 minutes, 00:00-23:59).
    /// It is also the active view unless ViewType is the month view.
    /// </summary>
    public class CalendarDayViewClass : CalendarDayView, CalendarMonthView, CalendarView
    {
        internal CalendarControlClass Control;
        public readonly List<DateTime> Days = new List<DateTime>();
        public void ShowDays(DateTime DayBegin, DateTime DayEnd)
        {
            Days.Clear();
            for (DateTime d = DayBegin.Date; d <= DayEnd.Date; d = d.AddDays(1)) Days.Add(d);
        }
        public void AddDay(DateTime Day) { if (!Days.Contains(Day.Date)) Days.Add(Day.Date); }
        public int DaysCount { get { return Days.Count; } }
        public CalendarViewSelection Selection { get; } = new CalendarViewSelectionClass();
        public int TimeScale { get { return 15; } }
        public DateTime TimeScaleMinTime { get { return DateTime.MinValue.Date; } }
        public DateTime TimeScaleMaxTime { get { return DateTime.MinValue.Date.AddMinutes(24 * 60 - 1); } }
        /// <summary>
        /// The ActiveX control hit-tests the current mouse cursor position; here the point is the
        /// last one set by Click, DoubleClick, MoveTo or Drag. Before any of those it is column 0
        /// at DateTime.MinValue, which gives an empty hit unless 0001-01-01 is a shown day.
        /// </summary>
        public CalendarHitTestInfo HitTest() { return Control.HitTestAtPointer(); }
        public CalendarViewEvents GetSelectedEvents
        {
            get
            {
                CalendarViewEventsClass list = new CalendarViewEventsClass();
                list.Items.AddRange(Control.ViewEventsOf(null).Where(v => v.Selected));
                return list;
            }
        }
        public void SelectViewEvent(CalendarViewEvent ViewEvent, bool Select) { ViewEvent.Selected = Select; }
        public CalendarResources MultipleResources { get { return Control.Resources; } }
    }

    /// <summary>
    /// The control. The public methods after the interface members are what the user's mouse would
    /// do: each points at a resource column (group) and a time (midnight = the day's all-day area).
    /// </summary>
    public class CalendarControlClass : CalendarControl
    {
        private static int lastEventId;
        internal static int NextEventId() { return System.Threading.Interlocked.Increment(ref lastEventId); }

        private readonly CalendarDayViewClass dayView = new CalendarDayViewClass();
        private readonly CalendarDataProviderClass dataProvider = new CalendarDataProviderClass();
        private readonly Dictionary<CalendarEvent, CalendarViewEventClass> viewEvents = new Dictionary<CalendarEvent, CalendarViewEventClass>();
        internal CalendarResourcesClass Resources = new CalendarResourcesClass();
        private int pointerGroup;
        private DateTime pointerTime;

        public CalendarControlClass() { dayView.Control = this; }

        public object Theme { get; private set; }
        public bool ToolTipsEnabled { get; private set; }
        public void SetTheme(object Theme) { this.Theme = Theme; }
        public void SetMultipleResources(CalendarResources MultipleResources)
        {
            // Only the providers already in the collection at this call are tied to this control.
            // A resource added later, or a provider set later by SetDataProvider2, stores events
            // without raising DoCreateEvent, unlike the ActiveX control, whose custom providers
            // raise it. A collection of another class throws InvalidCastException.
            Resources = (CalendarResourcesClass)MultipleResources;
            foreach (CalendarResource r in Resources.Items)
            {
                CalendarDataProviderClass p = r.DataProvider as CalendarDataProviderClass;
                if (p != null) p.Control = this;
            }
        }
        public void EnableToolTips(bool Enable) { ToolTipsEnabled = Enable; }
        /// <summary>No printer here: the page setup dialog is never confirmed.</summary>
        public bool ShowPrintPageSetup() { return false; }
        /// <summary>
        /// PrintPreview shows nothing and ignores ShowPrintDialog, where the ActiveX control opens
        /// a print preview.
        /// </summary>
        public void PrintPreview(bool ShowPrintDialog) { }
        public CalendarViewType ViewType { get; set; }
        public CalendarDayView DayView { get { return dayView; } }
        /// <summary>
        /// MonthView and ActiveView both return the day view object, whatever ViewType holds, so
        /// MonthView.DaysCount counts the days the day view shows; the ActiveX control keeps a
        /// separate month view and switches the active view with ViewType.
        /// </summary>
        public CalendarMonthView MonthView { get { return dayView; } }
        public CalendarView ActiveView { get { return dayView; } }
        public CalendarDataProvider DataProvider { get { return dataProvider; } }
        public CalendarResources MultipleResources { get { return Resources; } }
        public CalendarPrintOptions PrintOptions { get; } = new CalendarPrintOptionsClass();

        public event _DCalendarControlEvents_DoCreateEventEventHandler DoCreateEvent;
        public event _DCalendarControlEvents_DoUpdateEventEventHandler DoUpdateEvent;
        public event _DCalendarControlEvents_DoDeleteEventEventHandler DoDeleteEvent;
        public event _DCalendarControlEvents_BeforeEditOperationEventHandler BeforeEditOperation;
        public event _DCalendarControlEvents_IsEditOperationDisabledEventHandler IsEditOperationDisabled;
        public event _DCalendarControlEvents_GetItemTextEventHandler GetItemText;
        public event _DCalendarControlEvents_MouseDownEventHandler MouseDown;
        public event _DCalendarControlEvents_MouseUpEventHandler MouseUp;
        public event _DCalendarControlEvents_MouseMoveEventHandler MouseMove;
        public event _DCalendarControlEvents_DblClickEventHandler DblClick;
        public event _DCalendarControlEvents_SelectionChangedEventHandler SelectionChanged;

        internal void RaiseDoCreateEvent(CalendarEvent ev, ref int newId, ref bool result)
        {
            if (DoCreateEvent != null) DoCreateEvent(ev, ref newId, ref result);
        }

        /// <summary>The drawn events of one resource column, or of all columns.</summary>
        internal IEnumerable<CalendarViewEventClass> ViewEventsOf(int? group)
        {
            for (int g = 0; g < Resources.Count; g++)
            {
                if (group.HasValue && group.Value != g) continue;
                CalendarDataProviderClass p = Resources[g].DataProvider as CalendarDataProviderClass;
                if (p == null) continue;
                // Only events that start on a shown day are listed. An event that starts before
                // the first shown day is left out even if it runs into them, while the ActiveX
                // control also shows events that span into the shown days.
                foreach (CalendarEventClass ev in p.Events.Where(e => dayView.Days.Contains(e.StartTime.Date)))
                {
                    CalendarViewEventClass ve;
                    if (!viewEvents.TryGetValue(ev, out ve)) viewEvents[ev] = ve = new CalendarViewEventClass { Event = ev };
                    yield return ve;
                }
            }
        }

        private CalendarViewEventClass EventAt(int group, DateTime at)
        {
            return ViewEventsOf(group).FirstOrDefault(v => at.TimeOfDay == TimeSpan.Zero
                ? v.Event.AllDayEvent && v.Event.StartTime.Date == at.Date
                : !v.Event.AllDayEvent && v.Event.StartTime <= at && at < v.Event.EndTime);
        }

        internal CalendarHitTestInfo HitTestAtPointer()
        {
            CalendarHitTestInfoClass hit = new CalendarHitTestInfoClass();
            if (pointerGroup < 0 || pointerGroup >= Resources.Count || !dayView.Days.Contains(pointerTime.Date)) return hit;
            CalendarResourcesClass groupResources = new CalendarResourcesClass();
            groupResources.Add(Resources[pointerGroup]);
            CalendarViewDayClass day = new CalendarViewDayClass { Date = pointerTime.Date, ViewGroups = new CalendarViewGroupsClass() };
            for (int g = 0; g < Resources.Count; g++)
            {
                CalendarViewEventsClass events = new CalendarViewEventsClass();
                events.Items.AddRange(ViewEventsOf(g).Where(v => v.Event.StartTime.Date == pointerTime.Date));
                CalendarResourcesClass rs = new CalendarResourcesClass();
                rs.Add(Resources[g]);
                CalendarViewGroupClass vg = new CalendarViewGroupClass { ViewEvents = events, MultipleResources = rs };
                ((CalendarViewGroupsClass)day.ViewGroups).Items.Add(vg);
                if (g == pointerGroup) hit.ViewGroup = vg;
            }
            hit.ViewDay = day;
            hit.ViewEvent = EventAt(pointerGroup, pointerTime);
            hit.HitCode = hit.ViewEvent != null ? CalendarHitTestCode.xtpCalendarHitTestEventTextArea
                : pointerTime.TimeOfDay == TimeSpan.Zero ? CalendarHitTestCode.xtpCalendarHitTestDayViewAllDayEvent : CalendarHitTestCode.xtpCalendarHitTestDayViewCell;
            return hit;
        }

        private void Point(int group, DateTime at, short button)
        {
            pointerGroup = group;
            pointerTime = at;
            // Here x carries the column index and y the minutes since midnight, not pixels, and
            // Button and Shift are always 0 because the button argument is ignored. The ActiveX
            // control reports pixel coordinates and the buttons held. For 14:30 in column 2 the
            // handler gets x 2, y 870.
            if (MouseMove != null) MouseMove(0, 0, group, (int)at.TimeOfDay.TotalMinutes);
        }

        /// <summary>
        /// Selects what is at the point, as a press does: the event there, or else the time slot.
        /// </summary>
        private void Select(int group, DateTime at)
        {
            CalendarViewEventClass ve = EventAt(group, at);
            foreach (CalendarViewEventClass v in ViewEventsOf(null)) v.Selected = v == ve;
            if (ve == null)
            {
                dayView.Selection.Begin = at;
                dayView.Selection.End = at.AddMinutes(dayView.TimeScale);
                dayView.Selection.GroupIndex = group;
            }
            if (SelectionChanged != null) SelectionChanged(ve != null ? CalendarSelectionChanged.xtpCalendarSelectionEvents : CalendarSelectionChanged.xtpCalendarSelectionDays);
        }

        /// <summary>A click with the button (1 left, 2 right) on the resource column at the time.</summary>
        public void Click(short button, int group, DateTime at)
        {
            Point(group, at, button);
            if (MouseDown != null) MouseDown(button, 0, group, (int)at.TimeOfDay.TotalMinutes);
            Select(group, at);
            if (MouseUp != null) MouseUp(button, 0, group, (int)at.TimeOfDay.TotalMinutes);
        }

        /// <summary>A double click with the left button.</summary>
        public void DoubleClick(int group, DateTime at)
        {
            Click(1, group, at);
            if (DblClick != null) DblClick();
        }

        /// <summary>The mouse moved over the column at the time.</summary>
        public void MoveTo(int group, DateTime at) { Point(group, at, 0); }

        /// <summary>The text the control would draw for the item of the event at the point.</summary>
        public string ItemText(int item, int group, DateTime at)
        {
            CalendarViewEventClass ve = EventAt(group, at);
            CalendarGetItemTextParamsClass p = new CalendarGetItemTextParamsClass { Item = item, ViewEvent = ve, Text = ve == null ? "" : ve.Event.Subject };
            if (GetItemText != null) GetItemText(p);
            return p.Text;
        }

        /// <summary>
        /// Drags the event at (group, from) so that the point lands at (toGroup, to); toGroup -1
        /// keeps the column. Asks BeforeEditOperation and IsEditOperationDisabled first; a move
        /// within the column is saved through DoUpdateEvent, a move to another column through
        /// DoDeleteEvent and DoCreateEvent. True when the event moved.
        /// </summary>
        public bool Drag(int group, DateTime from, DateTime to, int toGroup = -1)
        {
            Point(group, from, 1);
            if (MouseDown != null) MouseDown(1, 0, group, (int)from.TimeOfDay.TotalMinutes);
            Select(group, from);
            CalendarViewEventClass ve = EventAt(group, from);
            if (ve == null) return false;
            CalendarEditOperationParametersClass op = new CalendarEditOperationParametersClass { Operation = CalendarEditOperation.xtpCalendarEO_DragMove };
            bool cancel = false, disabled = false;
            if (BeforeEditOperation != null) BeforeEditOperation(op, ref cancel);
            if (!cancel && IsEditOperationDisabled != null) IsEditOperationDisabled(op, ref disabled);
            bool moved = false;
            if (!cancel && !disabled)
            {
                CalendarEventClass ev = (CalendarEventClass)ve.Event;
                TimeSpan by = to - from;
                ev.StartTime += by;
                ev.EndTime += by;
                bool result = true;
                if (toGroup < 0 || toGroup == group)
                {
                    if (DoUpdateEvent != null) DoUpdateEvent(ev, ref result);
                }
                else
                {
                    if (DoDeleteEvent != null) DoDeleteEvent(ev, ref result);
                    ev.Provider.Events.Remove(ev);
                    CalendarDataProviderClass target = (CalendarDataProviderClass)Resources[toGroup].DataProvider;
                    ev.ScheduleID = Resources[toGroup].ScheduleIDs.Count > 0 ? Resources[toGroup].ScheduleIDs[0] : 0;
                    target.AddEvent(ev);
                    group = toGroup;
                }
                moved = true;
            }
            Point(toGroup < 0 ? group : toGroup, to, 1);
            if (MouseUp != null) MouseUp(1, 0, pointerGroup, (int)to.TimeOfDay.TotalMinutes);
            return moved;
        }

        /// <summary>What the control shows: the days, then each resource column with its events.</summary>
        public string Contents()
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            sb.Append("days " + string.Join(" ", dayView.Days.Select(d => d.ToString("yyyy-MM-dd"))));
            for (int g = 0; g < Resources.Count; g++)
            {
                sb.Append(" | " + g + " " + Resources[g].Name + ": ");
                sb.Append(string.Join("; ", ViewEventsOf(g).Select(v => v.Event.ToString())));
            }
            return sb.ToString();
        }
    }
}
