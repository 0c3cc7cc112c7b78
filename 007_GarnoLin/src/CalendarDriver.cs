/*
 * Drives a third-party calendar ActiveX control as a COM-visible data provider. It builds one
 * calendar resource per employee or asset, loads scheduled rows from the data-access layer into
 * those resources as timed events, and adds one all-day "Total" summary event per resource and
 * day. The host must set OdbcConnectionString before SetCalendar, then pick employees or assets
 * through the IDataProvider setters, which build _ScheduleMap and _Schedules. After that the host
 * calls ChangeDate, which rebuilds _eventTotals, fills the day columns and adds the totals. The
 * control's create, update and delete callbacks write changes back through CalendarDAO and ask the
 * host to reload through NeedsRefreshed, and a one-second timer does the same whenever the
 * configured refresh interval has passed.
 */
using System;
using System.Collections.Generic;
using GarnoLin.Data;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Linq;


using XtremeCalendarControl;

namespace GarnoLin
{
    /// <summary>
    /// COM-registered class with no generated class interface: clients reach it through
    /// IDataProvider and receive its events through the IDataProviderEvents source interface.
    /// </summary>
    [ProgId("GarnoLin.CalendarDriver")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComSourceInterfaces("GarnoLin.IDataProviderEvents")]
    [Guid("F8F5C9F6-9F09-4210-B7B9-6D70A0DC2771")]
    public class CalendarDriver : IDataProvider
    {
        /// <summary>
        /// Static, so it is shared by every CalendarDriver in the process; ChangeDate sets it while
        /// it clears and reloads the calendar, reloads only when it is false, and clears it again
        /// in its inner finally block.
        /// </summary>
        private static bool _setDate = false;
        /// <summary>
        /// Static lock shared across instances; ChangeDate, DoCreateEvent and DoUpdateEvent all
        /// take it, so a reload and a write-back from different threads cannot interleave.
        /// </summary>
        private static object _lock = new object();

        /// <summary>
        /// Re-entrancy guard for DoRefresh: while a NeedsRefreshed handler started from DoRefresh
        /// is running, a nested DoRefresh call does nothing. Being static, it is shared by all
        /// instances.
        /// </summary>
        private static bool _refresh = false;

        private CalendarControl _Calendar;
        private SetupDTO _setup;
        private SchedularSetupDTO _sched;
        /// <summary>
        /// Color setup for the current color scheme, reloaded at the start of every GetSchedule
        /// call and passed to ColorScheme.SchedColor and CreateColor.
        /// </summary>
        private SortedDictionary<string, int> _setupColor;
        private EmployeeDAO _employees;
        private AssetsDAO _assets;
        /// <summary>
        /// Keyed by "emp" followed by the employee UserId or the asset GUID text, for asset
        /// schedules as well; rebuilt by EmployeeSchedule and AssetSchedule and read by
        /// GetSchedule, ChangeDate, AddColor and the id lookups.
        /// </summary>
        private Dictionary<string, CalendarScheduleMap> _ScheduleMap;
        /// <summary>
        /// Date ranges last passed to ChangeDate; initialTotals builds nothing while this is null.
        /// </summary>
        private IDateBlock _dateBlock;
        /// <summary>
        /// Set for the duration of ChangeDate so that a nested call on the same thread returns at
        /// once.
        /// </summary>
        private bool _Filling;
        /// <summary>
        /// Rows from the most recent GetSchedule call; with several date blocks only the last
        /// block's rows remain here.
        /// </summary>
        private List<EventData> _list;
        /// <summary>
        /// Ticks every second; _Timer_Elapsed compares the clock with _Refresh to decide whether
        /// the host should reload.
        /// </summary>
        private System.Timers.Timer _Timer;
        /// <summary>
        /// Set by BeforeEditOperation when the pending operation is a drag-move; DoDeleteEvent,
        /// DoCreateEvent and DoUpdateEvent read it, and the last two clear it once they have used
        /// it.
        /// </summary>
        private bool isDraggingEvent;
        /// <summary>
        /// Set by DoDeleteEvent when a saved (nonzero ID) CustomDate event is removed during a
        /// drag; DoCreateEvent checks it together with isDraggingEvent to decide whether the new
        /// additional date must be validated.
        /// </summary>
        private bool eventChangedUser;

        // Events
        public event EventDblClickHandler EventDblClick;
        public event DurationUpdatedHandler DurationUpdated;
        public event RightClickTotalHandler RightClickTotal;
        public event RightClickEventHandler RightClickEvent;
        public event ShowPrintClickHandler ShowPrintClick;
        public event ShowJobClickHandler ShowJobClick;
        public event ShowNewMenuHandler ShowNewMenu;
        public event NeedsRefreshedHandler NeedsRefreshed;
        public event CorrespondenceDblClickHandler CorrespondenceDblClick;
        public event ShowHistoryClickHandler ShowHistoryClick;
        public event ShowCorrespondenceClickHandler ShowCorrespondenceClick;
        public event OnViewChangeHandler ViewChange;
        public event ThrowErrorHandler ThrowError;
        public event MousePointerHandler MousePointer;
        public event RightClickHandler RightClick;
        public event CalenderDateHandler CalenderDate;
        public event LeftClickHandler LeftClick;
        public event ColorChangeHandler ColorChange;
        public event HistoryDblClickHandler HistoryDblClick;
        public event ShowMessageHandler ShowMessage;
        public event DebugOutputHandler DebugOutput;

        // Raise Events
        private void RaiseColorChange(Enums.ColorSchemeEnum ColorScheme)
        {
            // Events fire only while _isRunning is true and at least one handler is attached;
            // every Raise helper below keeps this same pair of checks.
            if (_isRunning)
            {
                if (ColorChange != null)
                {
                    ColorChange(ColorScheme);
                }
            }
        }

        /// <summary>
        /// Raised at the end of a ChangeDate call that got through its loading so the host learns
        /// which date block is now shown.
        /// </summary>
        private void RaiseCalenderDate(IDateBlock dates)
        {
            if (_isRunning)
            {
                if (CalenderDate != null)
                {
                    CalenderDate(dates);
                }
            }
        }

        private void RaiseOnRightClick()
        {
            if (_isRunning)
            {
                if (RightClick != null)
                {
                    RightClick();
                }
            }
        }

        private void RaiseOnLeftClick()
        {
            if (_isRunning)
            {
                if (LeftClick != null)
                {
                    LeftClick();
                }
            }
        }

        /// <summary>
        /// True asks the host for an hourglass cursor and false restores it; EmployeeSchedule,
        /// AssetSchedule and ChangeDate bracket their work with this pair.
        /// </summary>
        private void RaiseOnMousePointer(bool HourGlass)
        {
            if (_isRunning)
            {
                if (MousePointer != null)
                {
                    MousePointer(HourGlass);
                }
            }
        }

        /// <summary>
        /// Notifies the host only when the view type differs from the last one recorded; _ViewType
        /// starts at -1, so the first call always fires and a repeated call with the same view does
        /// not.
        /// </summary>
        private void RaiseOnViewChange(CalendarViewType ViewType)
        {
            if (_isRunning)
            {
                if (ViewChange != null)
                {
                    if (_ViewType != Convert.ToInt16(ViewType))
                    {
                        ViewChange(ViewType);
                    }
                    // The view type is recorded as a short, and only inside the handler check, so
                    // nothing is recorded while no ViewChange handler is attached.
                    _ViewType = Convert.ToInt16(ViewType);
                }
            }
        }

        /// <summary>
        /// Most catch blocks in this class hand exception.ToString() to this method instead of
        /// rethrowing, so failures surface only as a ThrowError event.
        /// </summary>
        private void RaiseError(string Message)
        {
            if (_isRunning)
            {
                if (ThrowError != null)
                {
                    ThrowError(Message);
                }
            }
        }

        #region Debug Message

        /// <summary>
        /// Calls are compiled out unless DEBUG or SSXTRACE is defined; the body is empty in any
        /// build.
        /// </summary>
        [Conditional("DEBUG"), Conditional("SSXTRACE")]
        private void MyTraceWrite(string msg)
        {
        }

        /// <summary>
        /// Compiled only in DEBUG builds. Walks the visible days, then each loaded row with its
        /// schedule map entry and its total entry; either dictionary lookup throws
        /// KeyNotFoundException if a row's SchedId or date has no entry.
        /// </summary>
        [Conditional("DEBUG")]
        private void DebugDumpData()
        {
            string msg = string.Empty;

            // dump calendar contents
            if (_Calendar.ViewType == CalendarViewType.xtpCalendarMonthView)
            {
                for (int z = 0; z < _Calendar.MonthView.DaysCount; z++)
                {
                }
            }
            else
            {
                for (int z = 0; z < _Calendar.DayView.DaysCount; z++)
                {
                }
            }

            // dump events
            if ((_list != null) && (_list.Count > 0))
            {
                foreach (var e in _list)
                {
                    // dump schMap
                    if ((_ScheduleMap != null) && (_ScheduleMap.Count > 0))
                    {
                        // Same key form as EmployeeSchedule and AssetSchedule build: "emp"
                        // followed directly by the id.
                        var sm = _ScheduleMap["emp" + e.SchedId];
                    }

                    // dump total events
                    if ((_eventTotals != null) && (_eventTotals.Count > 0) && (_sched != null))
                    {
                        var te = new TotalEvent(_sched.DayLength, _sched.ShowSummaryJobTotal);

                        // Key is the schedule id followed by the culture-dependent
                        // ToShortDateString text with no separator, exactly as initialTotals
                        // builds it; for employee 12 it is "12" plus the date text.
                        te = _eventTotals[e.SchedId.ToString() + e.SchDate.ToShortDateString()];

                        if (te != null)
                        {
                        }
                    }
                }
            }
        }

        [Conditional("DEBUG")]
        private void FormatDumpData(ref string msg, string label, string value)
        {
            // Appends "\r\n" then the label, a colon only when the value is non-empty, a space and
            // the value; e.g. label "Id" with value "5" adds "Id: 5", and with an empty value adds
            // "Id ".
            msg += string.Format("\r\n{0}{2} {1}", label, value, (value.Length > 0) ? ":" : "");
        }
        #endregion

        // Raise client events
        private void RaiseEventDblClick(string CListID)
        {
            // Receives the job's CListID when a timed event that is neither correspondence nor
            // history is double-clicked.
            if (_isRunning)
            {
                if (EventDblClick != null)
                {
                    EventDblClick(CListID);
                }
            }
        }

        private void RaiseDurationUpdated(int UsedMinutes, int TotalMinutes)
        {
            if (_isRunning)
            {
                if (DurationUpdated != null)
                {
                    DurationUpdated(UsedMinutes, TotalMinutes);
                }
            }
        }

        /// <summary>
        /// Used for right-clicks on all-day events, which are the Total summary events added by
        /// ChangeDate.
        /// </summary>
        private void RaiseRightClickTotal(CalendarViewEvent ViewEvent, int Shift, int X, int Y)
        {
            if (_isRunning)
            {
                if (RightClickTotal != null)
                {
                    RightClickTotal(ViewEvent, Shift, X, Y);
                }
            }
        }

        private void RaiseRightClickEvent(CalendarViewEvent ViewEvent, int Shift, int X, int Y)
        {
            if (_isRunning)
            {
                if (RightClickEvent != null)
                {
                    RightClickEvent(ViewEvent, Shift, X, Y);
                }
            }
        }

        private void RaiseShowPrintClick(CalendarViewEvents ViewEvents)
        {
            if (_isRunning)
            {
                if (ShowPrintClick != null)
                {
                    try
                    {
                        // Only the first view event decides whether the host is told; when it is a
                        // Total, the whole collection is passed on.
                        if (ViewEvents.get_ViewEvent(0).Event.CustomProperties["EventType"].ToString() == "Total")
                        {
                            ShowPrintClick(ViewEvents);
                        }
                    }
                    catch
                    {
                        // nothing bad should happen if event is null, or no custom property exists
                    }
                }
            }
        }

        /// <summary>
        /// Called with an empty string when the selection becomes empty, so the host can clear its
        /// job display.
        /// </summary>
        private void RaiseShowJobClick(string CListID)
        {
            if (_isRunning)
            {
                if (ShowJobClick != null)
                {
                    ShowJobClick(CListID);
                }
            }
        }

        /// <summary>
        /// Carries the slot built by Get_Selected_TimeSlot when the user right-clicks empty
        /// calendar space.
        /// </summary>
        private void RaiseShowNewMenu(CalendarReturn Results)
        {
            if (_isRunning)
            {
                if (ShowNewMenu != null)
                {
                    ShowNewMenu(Results);
                }
            }
        }

        /// <summary>
        /// Calls are compiled away unless DEBUG or SSXTRACE is defined.
        /// </summary>
        [Conditional("DEBUG")]
        [Conditional("SSXTRACE")]
        private void RaiseDebugOutput(string msg)
        {
            if (_isRunning)
            {
                if (DebugOutput != null)
                {
                    DebugOutput(msg);
                }
            }
        }

        /// <summary>
        /// Unlike DoRefresh this has no re-entrancy guard; the timer, the write-back handlers and
        /// Remove_Event_by_CListID call it directly.
        /// </summary>
        private void RaiseNeedsRefreshed()
        {
            if (_isRunning)
            {
                if (NeedsRefreshed != null)
                {
                    NeedsRefreshed();
                }
            }
        }

        /// <summary>
        /// Raise a refresh unless one is already in progress
        /// </summary>
        private void DoRefresh()
        {
            if (_isRunning)
            {
                if (!_refresh)
                {
                    // The flag is reset only after the handler returns; if the handler throws,
                    // _refresh stays true and later DoRefresh calls do nothing.
                    _refresh = true;

                    if (NeedsRefreshed != null)
                    {
                        NeedsRefreshed();
                    }
                    _refresh = false;
                }
            }
        }

        /// <summary>
        /// Used for phone call and reminder events; the event id and customer id are passed as
        /// strings.
        /// </summary>
        private void RaiseCorrespondenceDblClick(string CorrespondenceId, string CustomerId)
        {
            if (_isRunning)
            {
                if (CorrespondenceDblClick != null)
                {
                    CorrespondenceDblClick(CorrespondenceId, CustomerId);
                }
            }
        }

        private void RaiseShowHistoryClick(string HistoryId)
        {
            if (_isRunning)
            {
                if (ShowHistoryClick != null)
                {
                    ShowHistoryClick(HistoryId);
                }
            }
        }

        /// <summary>
        /// Raised on double-click of a History event with its EventID.
        /// </summary>
        private void RaiseHistoryDblClick(string HistoryId)
        {
            if (_isRunning)
            {
                if (HistoryDblClick != null)
                {
                    HistoryDblClick(HistoryId);
                }
            }
        }

        private void RaiseShowCorrespondenceClick(string CorrespondenceId, string CustomerId)
        {
            if (_isRunning)
            {
                if (ShowCorrespondenceClick != null)
                {
                    ShowCorrespondenceClick(CorrespondenceId, CustomerId);
                }
            }
        }

        /// <summary>
        /// The message type lets the host show validation failures as exclamations and caught
        /// exceptions as errors.
        /// </summary>
        private void RaiseShowMessage(Enums.MessageTypes msgType, string msg)
        {
            if (_isRunning)
            {
                if (ShowMessage != null)
                {
                    ShowMessage(msgType, msg);
                }
            }
        }


        private short Time_To_Minutes(DateTime Date)
        {
            // Result is minutes after midnight, e.g. 14:30 gives 14 * 60 + 30 = 870; the latest
            // minute, 23:59, gives 1439, well inside the short range. If conversion fails, 0 is
            // returned and the error is reported.
            short ret = 0;

            try
            {
                ret = Convert.ToInt16((Date.Hour * 60) + Date.Minute);
            }
            catch (Exception e)
            {
                RaiseError(String.Format("Converison Error; Time to Minutes {0}, Defaulting to Midnite: {1}", Date.ToLongTimeString(), e.Message));
            }

            return ret;
        }

        /// <summary>
        /// Empties every resource's data provider and its cache, then rebuilds zeroed per-day
        /// totals for the current _dateBlock; any error goes to RaiseError instead of propagating.
        /// </summary>
        public void ClearCalendar()
        {
            try
            {
                for (int i = 0; i < _Calendar.MultipleResources.Count; i++)
                {
                    // Each resource owns the custom provider created for it in EmployeeSchedule or
                    // AssetSchedule, so every one has to be emptied separately.
                    _Calendar.MultipleResources[i].DataProvider.RemoveAllEvents();
                    _Calendar.MultipleResources[i].DataProvider.ClearCache();
                }

                // Totals are zeroed here, so GetSchedule has to run after ClearCalendar for the
                // counts to match the loaded events.
                initialTotals();
            }
            catch (Exception e)
            {
                RaiseError(e.ToString());
            }
        }

        /// <summary>
        /// Load Images
        /// </summary>
        private void LoadIcons()
        {
            // Applies a new Office 2007 theme to the control and registers the icon images under
            // the Enums.IconType ids that GetSchedule later adds to each event's CustomIcons.
            CalendarThemeOffice2007 theme = new CalendarThemeOffice2007();
            _Calendar.SetTheme(theme);

            // Icons are added only while the theme's icon list is still empty.
            if (theme.CustomIcons.Count == 0)
            {
                // Each image handle is narrowed to int for the COM call, paired with the icon id
                // events refer to.
                theme.CustomIcons.AddIcon((int)Resource1.CallAhead.Handle, (int)Enums.IconType.CallAhead);
                theme.CustomIcons.AddIcon((int)Resource1.Confirmed.Handle, (int)Enums.IconType.Confirmed);
                theme.CustomIcons.AddIcon((int)Resource1.Link.Handle, (int)Enums.IconType.Linked);
                theme.CustomIcons.AddIcon((int)Resource1.RedFlag.Handle, (int)Enums.IconType.Prospect);
                theme.CustomIcons.AddIcon((int)Resource1.Call.Handle, (int)Enums.IconType.PhoneCall);
                theme.CustomIcons.AddIcon((int)Resource1.Reminder.Handle, (int)Enums.IconType.Reminder);
                theme.CustomIcons.AddIcon((int)Resource1.History.Handle, (int)Enums.IconType.History);
            }
        }


        private void initialTotals()
        {
            // Creates one zeroed TotalEvent for every id in _Schedules and every day of every
            // block in _dateBlock, keyed by id plus short date text; e.g. schedules "4,7" and one
            // three-day block give six entries. GetSchedule adds to these entries and ChangeDate
            // turns each into a Total event.
            if (_dateBlock != null)
            {
                // A fresh dictionary on each call; a day covered by two blocks would produce the
                // same key twice, and Dictionary.Add throws ArgumentException on the second one.
                _eventTotals = new Dictionary<string, TotalEvent>();

                // If _Schedules is empty, the split yields one empty id, IsGuid rejects it and
                // Int32.Parse throws FormatException, which reaches the caller's catch.
                for (int s = 0; s < _Schedules.Split(',').Length; s++)
                {
                    for (int i = 0; i < _dateBlock.BlockCount; i++)
                    {
                        // Days + 1 makes the span inclusive: a block from the 1st to the 3rd of a
                        // month gives 2 + 1 = 3 days.
                        int TotalSpan = _dateBlock.EndDate(i).Subtract(_dateBlock.StartDate(i)).Days + 1;
                        for (int c = 0; c < TotalSpan; c++)
                        {
                            {
                                var total = new TotalEvent();
                                total.SchDate = _dateBlock.StartDate(i).AddDays(c).Date;
                                total.ID = _Schedules.Split(',')[s];

                                // Asset schedules carry GUID ids and employee schedules integer
                                // ids, so the shape of the id decides which field is filled; asset
                                // totals get EmpID -1.
                                if (IsGuid(total.ID))
                                {
                                    total.AssetID = new Guid(total.ID);
                                    total.EmpID = -1;
                                }
                                else
                                {
                                    total.EmpID = Int32.Parse(total.ID);
                                }
                                _eventTotals.Add(total.ID + total.SchDate.ToShortDateString(), total);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns true when the Guid constructor accepts the string; null, empty or malformed text
        /// throws inside the try and yields false.
        /// </summary>
        private bool IsGuid(string guid)
        {
            bool ret = false;

            try
            {
                new Guid(guid);
                ret = true;
            }
            catch
            {

            }

            return ret;
        }

        /// <summary>
        /// Load the schedule events for the date range
        /// </summary>
        private void GetSchedule(DateTime BeginDate, DateTime EndDate)
        {
            // Loads one date range. It reads the color setup for the current scheme, fetches rows
            // for every schedule in _Schedules and adds each row to its day's total. It then
            // creates a calendar event for the row in the matching resource's provider, with icons
            // and a color category. A missing key in _eventTotals or _ScheduleMap stops the load
            // at that row; the catch reports it and the events already added stay.
            try
            {
                // The color setup depends on the current scheme, so it is read again on every
                // load.
                SchedularColorSetupDAO schcolorsetupDao = new SchedularColorSetupDAO(_ConnectionString);

                _setupColor = schcolorsetupDao.GetSetupColor(_color.ColorSchema);

                CalendarDAO calDao = new CalendarDAO(_ConnectionString);

                var ShowDeleted = 0;
                // The time-stamp scheme also asks the DAO for deleted rows by passing 1.
                if (this._color.ColorSchema == Enums.ColorSchemeEnum.By_TimeStamp)
                {
                    ShowDeleted = 1;
                }
                _list = calDao.GetAllData(BeginDate, EndDate, _Schedules, ShowDeleted);

                int EventColor = 0;
                // te is replaced by the dictionary entry for every row, so this instance only
                // serves as an initial value.
                var te = new TotalEvent(_sched.DayLength, _sched.ShowSummaryJobTotal);

                // skip firing events in the calendar
                _Loaded = false;

                // Collects the History ids seen in this load so a history record returned in
                // several rows is counted once; each duplicate row still gets its own calendar
                // event.
                var HistoryIds = new HashSet<Guid>();
                foreach (EventData data in _list)
                {
                    {
                        // Each row is stamped with the current login user before it is stored in
                        // the event's Data property.
                        data.LoginUser = _LoginUser;

                        te = _eventTotals[data.SchedId.ToString() + data.SchDate.ToShortDateString()];
                        // A non-duplicate row raises Count and then exactly one of the prospect,
                        // phone, reminder or job tallies. Example: a job worth 100 and a phone
                        // call on the same day give Count 2, JobCount 1, JobTotal 100 and
                        // PhoneCount 1.
                        bool dupe = IsDuplicateHistoryId(data, HistoryIds);
                        if (!dupe)
                            te.Count++;
                        if (dupe) // do not count as job
                        {
                        }
                        else if (data.EventType == Enums.Event_Type.ProspectJob)
                        {
                            te.ProspectJobCount++;
                            te.ProspectJobTotal += data.Total;
                        }
                        else if (data.EventType == Enums.Event_Type.PhoneCall)
                        {
                            te.PhoneCount++;
                        }
                        else if (data.EventType == Enums.Event_Type.Reminder)
                        {
                            te.ReminderCount++;
                        }
                        else
                        {
                            te.JobCount++;
                            te.JobTotal += data.Total;
                        }

                        // Duration is added for duplicate rows too, and AssetID and EmpID end up
                        // holding the last row's values for that day.
                        te.Duration += data.Duration;
                        te.AssetID = data.AssetID;
                        te.EmpID = data.SchedUserId;

                        // The resource is looked up by "emp" plus SchedId for assets as well; a
                        // row whose schedule has no map entry throws and ends the loop.
                        CalendarScheduleMap CSM = _ScheduleMap["emp" + data.SchedId];

                        // The control's numeric schedule id is written back into the row, so the
                        // event and its data agree on the resource.
                        data.ScheduleID = CSM.ScheduleID;
                        CalendarEvent CalEvent = CSM.DataProvider.CreateEvent();
                        CalEvent.ScheduleID = CSM.ScheduleID;
                        CalEvent.StartTime = data.SchedStart;
                        CalEvent.EndTime = data.SchedEnd;
                        CalEvent.Body = data.Body;
                        CalEvent.Subject = data.Subject;
                        CalEvent.Location = data.Location;
                        // Marks a timed event; ChangeDate marks summaries "Total", and GetItemText
                        // and RaiseShowPrintClick use this property to tell the two apart.
                        CalEvent.CustomProperties["EventType"] = "Day";

                        // Icons follow JobType, while the totals above follow EventType. History,
                        // phone call and reminder rows get a single icon; other rows may get a
                        // linked or prospect icon plus call-ahead and confirmed icons.
                        if (data.JobType == Enums.Event_Type.History)
                        {
                            CalEvent.CustomIcons.Add(Convert.ToInt32(Enums.IconType.History));
                        }
                        else if (data.JobType == Enums.Event_Type.PhoneCall)
                        {
                            CalEvent.CustomIcons.Add(Convert.ToInt32(Enums.IconType.PhoneCall));
                        }
                        else if (data.JobType == Enums.Event_Type.Reminder)
                        {
                            CalEvent.CustomIcons.Add(Convert.ToInt32(Enums.IconType.Reminder));
                        }
                        else
                        {
                            if (data.JobType == Enums.Event_Type.AdditionalEmpoyee)
                            {
                                CalEvent.CustomIcons.Add(Convert.ToInt32(Enums.IconType.Linked));
                            }
                            else if (data.JobType == Enums.Event_Type.AdditionalCustomDate)
                            {
                                CalEvent.CustomIcons.Add(Convert.ToInt32(Enums.IconType.Linked));
                            }
                            else if (data.JobType == Enums.Event_Type.ProspectJob)
                            {
                                // always show a prospect icon
                                CalEvent.CustomIcons.Add(Convert.ToInt32(Enums.IconType.Prospect));
                            }

                            if (data.SchedCallAhead)
                            {
                                CalEvent.CustomIcons.Add(Convert.ToInt32(Enums.IconType.CallAhead));
                            }

                            if (data.SchedConfirmed)
                            {
                                CalEvent.CustomIcons.Add(Convert.ToInt32(Enums.IconType.Confirmed));
                            }
                        }

                        // Timed events use out-of-office status, while Total events use free
                        // status.
                        CalEvent.BusyStatus = CalendarEventBusyStatus.xtpCalendarBusyStatusOutOfOffice;
                        // The EventData object travels with the event; the create, update, delete,
                        // double-click, selection and edit-permission handlers read it back from
                        // this property.
                        CalEvent.CustomProperties["Data"] = data;

                        // The scheme computes an RGB integer per row; AddColor makes sure every
                        // resource has a category with that id before the event refers to it.
                        EventColor = _color.SchedColor(data, _setupColor);

                        AddColor(EventColor);
                        CalEvent.Categories.Add(EventColor);
                        CSM.DataProvider.AddEvent(CalEvent);
                    }
                }

                // _Loaded is false during the loop; the finally block below also sets it back to
                // true when a row throws.
                _Loaded = true;

                return;
            }
            catch (Exception exp)
            {
                RaiseError(exp.ToString());
            }
            finally
            {
                _Loaded = true;
            }
        }

        /// <summary>
        /// Only History events can be duplicates. The first occurrence of an EventID is recorded
        /// and returns false, and later ones return true; other event types return false without
        /// touching the set.
        /// </summary>
        private bool IsDuplicateHistoryId(EventData data, HashSet<Guid> histids)
        {
            if (data.EventType == Enums.Event_Type.History)
            {
                if (histids.Contains(data.EventID))
                {
                    return true;
                }

                histids.Add(data.EventID);
            }
            return false;
        }

        /// <summary>
        /// Registers the color as a category in every resource's provider, not only the event's
        /// own, skipping providers that already have it; the category id is the color value itself,
        /// so color 255 gives a solid category with Id 255.
        /// </summary>
        private void AddColor(int eventColor)
        {
            foreach (CalendarScheduleMap csm in _ScheduleMap.Values)
            {
                CalendarEventCategory cat;
                cat = csm.DataProvider.EventCategories.Find(eventColor);

                if (cat == null)
                {
                    cat = new CalendarEventCategory();
                    cat.Background.GradientFactor = 4f;
                    cat.Background.SetSolidColor((uint)eventColor);
                    cat.Id = eventColor;
                    csm.DataProvider.EventCategories.Add(cat);
                }
            }
        }


        private void EmployeeSchedule(string Techs, string EmployeeName)
        {
            // With Techs empty, employees are looked up by name, otherwise by Techs. Each employee
            // gets a schedule, its UserId joins _Schedules, and each schedule then gets a resource
            // with its own custom provider, mapped under "emp" + UserId. Errors go to RaiseError,
            // and the finally block always restores the cursor.
            try
            {
                RaiseOnMousePointer(true);

                string Delimiter = "";

                _ScheduleMap = new Dictionary<string, CalendarScheduleMap>();

                List<EmployeeDTO> list = null;
                if (string.IsNullOrEmpty(Techs))
                {
                    list = _employees.GetDataByName(EmployeeName);
                }
                else
                {
                    list = _employees.GetDataById(Techs);
                }

                CalendarSchedules schedules = _Calendar.DataProvider.Schedules;
                _Schedules = "";
                schedules.RemoveSchedule(0);

                foreach (EmployeeDTO emp in list)
                {
                    // The schedule is named by the employee's initials, and the user id kept in
                    // its Id custom property becomes the map key below.
                    schedules.AddNewSchedule(emp.UInitial);
                    schedules[schedules.Count - 1].CustomProperties["Id"] = emp.UserId.ToString();
                    // Example: UserIds 4 and 7 build "4,7"; Delimiter is empty only before the
                    // first id.
                    _Schedules = _Schedules + Delimiter + emp.UserId.ToString();
                    Delimiter = ",";
                }

                CalendarResources Resources = new CalendarResources();
                foreach (CalendarSchedule schedule in schedules)
                {
                    CalendarResource Resource = new CalendarResource();

                    // Each resource gets its own custom provider, so one employee's events live
                    // only in that provider.
                    Resource.SetDataProvider2("Provider=Custom;", true);

                    Resource.DataProvider.CacheMode = CalendarDataProviderCacheMode.xtpCalendarDPCacheModeOnRepeat;
                    Resource.DataProvider.Create();
                    Resource.Name = schedule.Name;
                    Resource.ScheduleIDs.Add(schedule.Id);
                    CalendarScheduleMap CSM = new CalendarScheduleMap();
                    CSM.ScheduleID = schedule.Id;
                    CSM.ItemGuid = schedule.CustomProperties["Id"].ToString();
                    CSM.DisplayName = schedule.Name;
                    CSM.DataProvider = Resource.DataProvider;
                    // Dictionary.Add throws on a duplicate key, so two schedules carrying the same
                    // Id end the build through RaiseError.
                    _ScheduleMap.Add("emp" + schedule.CustomProperties["Id"].ToString(), CSM);
                    Resources.Add((Resource));
                }

                // Existing resources are removed before the new set is attached.
                _Calendar.MultipleResources.RemoveAll();
                _Calendar.SetMultipleResources(Resources);
            }
            catch (Exception exp)
            {
                RaiseError(exp.ToString());
            }
            finally
            {
                RaiseOnMousePointer(false);
            }
        }

        private void AssetSchedule(String Assets)
        {
            // Same construction for assets looked up by name: asset GUIDs go into _Schedules and
            // keys are also prefixed "emp", which is the form GetSchedule and ChangeDate look up.
            // The cursor is restored after the catch block rather than in a finally.
            try
            {
                RaiseOnMousePointer(true);

                string Delimiter = "";

                _ScheduleMap = new Dictionary<string, CalendarScheduleMap>();

                List<AssetsDTO> list = _assets.GetDataByName(Assets);

                CalendarSchedules schedules = _Calendar.DataProvider.Schedules;
                _Schedules = "";

                foreach (AssetsDTO asset in list)
                {
                    schedules.AddNewSchedule(asset.AName);
                    // The asset GUID text stored here is what GetAssetID later turns back into a
                    // Guid.
                    schedules[schedules.Count - 1].CustomProperties["Id"] = asset.AssetID.ToString();
                    _Schedules = _Schedules + Delimiter + asset.AssetID.ToString();
                    Delimiter = ",";
                }

                CalendarResources Resources = new CalendarResources();
                foreach (CalendarSchedule schedule in schedules)
                {
                    CalendarResource Resource = new CalendarResource();
                    Resource.SetDataProvider2("Provider=Custom;", true);

                    Resource.DataProvider.CacheMode = CalendarDataProviderCacheMode.xtpCalendarDPCacheModeOnRepeat;
                    Resource.DataProvider.Create();
                    Resource.Name = schedule.Name;
                    Resource.ScheduleIDs.Add(schedule.Id);

                    CalendarScheduleMap CSM = new CalendarScheduleMap();
                    CSM.ScheduleID = schedule.Id;
                    CSM.ItemGuid = schedule.CustomProperties["Id"].ToString();
                    CSM.DisplayName = schedule.Name;
                    CSM.DataProvider = Resource.DataProvider;
                    _ScheduleMap.Add("emp" + schedule.CustomProperties["Id"].ToString(), CSM);
                    Resources.Add((Resource));
                }

                _Calendar.SetMultipleResources(Resources);
            }
            catch (Exception exp)
            {
                RaiseError(exp.ToString());
            }
            RaiseOnMousePointer(false);
        }

        private void ShowAdditionalDateIsInvalidMsg(EventData data)
        {
            // Shown when IsAdditionalDateValid rejects a dragged custom date; the message names
            // the row's SchDate, and if building it fails the exception text is shown as an error
            // instead.
            try
            {
                string msg = String.Format("'{0}' is either past the end date or is in an excluded period for additional dates.", data.SchDate.ToShortDateString());

                this.RaiseShowMessage(Enums.MessageTypes.Exclamation, msg);
            }
            catch (Exception exp)
            {
                RaiseShowMessage(Enums.MessageTypes.Error, exp.ToString());
            }
        }

        #region variables

        /// <summary>
        /// Comma-separated employee UserIds or asset GUIDs of the current resources, in schedule
        /// order; passed to CalendarDAO.GetAllData and split by initialTotals.
        /// </summary>
        private string _Schedules = string.Empty;

        private Dictionary<int, CalendarEvent> _events = new Dictionary<int, CalendarEvent>();

        /// <summary>
        /// Active color scheme: the ColorScheme setter changes it, and GetSchedule and GetColor
        /// read it.
        /// </summary>
        private ColorScheme _color = new ColorScheme();

        /// <summary>
        /// Set through OdbcConnectionString; SetCalendar builds its DAOs from it, and GetSchedule
        /// and the write-back handlers create a new CalendarDAO from it on each call.
        /// </summary>
        private String _ConnectionString = string.Empty;

        /// <summary>
        /// Login name until the host sets LoginUser; it is written into each loaded row and passed
        /// to CalendarDAO.Update.
        /// </summary>
        private string _LoginUser = "user01";
        /// <summary>
        /// Per-schedule, per-day totals keyed by id plus short date text; initialTotals replaces
        /// the dictionary on each rebuild.
        /// </summary>
        private Dictionary<string, TotalEvent> _eventTotals = new Dictionary<string, TotalEvent>();

        /// <summary>
        /// When false, IsEditOperationDisabled blocks every edit operation.
        /// </summary>
        private bool _AllowEdit = true;
        #endregion

        /// <summary>
        /// Last view type recorded by RaiseOnViewChange, stored as a short; -1 means none yet.
        /// </summary>
        private int _ViewType = -1;

        /// <summary>
        /// Time after which the timer asks for a refresh; moved forward by DSchedRefreshRate
        /// seconds each time it is reached or a reload finishes.
        /// </summary>
        private DateTime _Refresh = System.DateTime.Now;

        /// <summary>
        /// Gate checked by every Raise helper and by DoRefresh.
        /// </summary>
        private bool _isRunning = true;

        /// <summary>
        /// Nothing happens here; the driver needs OdbcConnectionString and then SetCalendar before
        /// the calendar methods work.
        /// </summary>
        public CalendarDriver()
        {

        }

        /// <summary>
        /// Disposes the timer when the object is finalized; Unload does the same explicitly.
        /// </summary>
        ~CalendarDriver()
        {
            if (_Timer != null) { _Timer.Dispose(); }
        }

        private nint pDll1 = IntPtr.Zero;
        private nint pDll2 = IntPtr.Zero;

        /// <summary>
        /// Attaches the front end's calendar control: handles its events, makes the DAOs, reads the
        /// scheduler setup, loads the icons and starts the refresh timer. OdbcConnectionString must
        /// be set first.
        /// </summary>
        public void SetCalendar(CalendarControl Calendar)
        {
            try
            {
                _Calendar = Calendar;
                // Handlers are attached on every call, so calling SetCalendar twice with the same
                // control subscribes each handler twice.
                _Calendar.DoCreateEvent += _Calendar_DoCreateEvent;
                _Calendar.DoUpdateEvent += _Calendar_DoUpdateEvent;
                _Calendar.DoDeleteEvent += _Calendar_DoDeleteEvent;
                _Calendar.BeforeEditOperation += _Calendar_BeforeEditOperation;
                _Calendar.IsEditOperationDisabled += _Calendar_IsEditOperationDisabled;
                _Calendar.GetItemText += _Calendar_GetItemText;
                _Calendar.MouseDown += _Calendar_MouseDown;
                _Calendar.MouseUp += _Calendar_MouseUp;
                _Calendar.MouseMove += _Calendar_MouseMove;
                _Calendar.DblClick += _Calendar_DblClick;
                _Calendar.SelectionChanged += _Calendar_SelectionChanged;

                _employees = new EmployeeDAO(_ConnectionString);
                _assets = new AssetsDAO(_ConnectionString);
                // Falls back to a default setup when no row exists, so _sched is never null once
                // this line has run.
                _sched = new SchedularSetupDAO(_ConnectionString).GetTop() ?? new SchedularSetupDTO();

                LoadIcons();

                // Elapsed is raised on a thread-pool thread every second; the handler only asks
                // for a refresh once _Refresh has passed.
                _Timer = new System.Timers.Timer(1000);
                _Timer.Elapsed += _Timer_Elapsed;
                // DSchedRefreshRate is in seconds; a value of 60 schedules the first refresh
                // request one minute after start.
                _Refresh = DateTime.Now.AddSeconds(_sched.DSchedRefreshRate);
                _Timer.Enabled = true;
            }
            catch (Exception exp)
            {
                RaiseError(exp.ToString());
            }
        }

        public void ChangeDate(IDateBlock dateBlock)
        {

            // Clears the calendar, adds each block's days to the day view and loads each block's
            // events. It then adds one all-day Total event per schedule and day and tells the host
            // the new dates. The timer is paused during the work and its next refresh is pushed
            // back by a full interval.
            try
            {

                // Guards against a nested call on the same thread, which the lock alone would let
                // through because Monitor locks are re-entrant.
                if (_Filling)
                {
                    return;
                }
                _Filling = true;

                lock (_lock)
                {
                    if (_Timer != null) _Timer.Enabled = false;

                    RaiseOnMousePointer(true);
                    // A null block leaves the current dates and calendar contents as they are.
                    if (dateBlock == null)
                    {
                        return;
                    }
                    _dateBlock = dateBlock;

                    try
                    {


                        // _setDate is true only while this reload runs and is cleared again in the
                        // finally block below.
                        if (!_setDate)
                        {
                            // Clearing first also rebuilds zeroed totals from the new _dateBlock,
                            // which GetSchedule then fills.
                            ClearCalendar();

                            _setDate = true;
                            // ShowDays covers the first block's range; the days of later blocks
                            // are appended one at a time in the loop.
                            _Calendar.DayView.ShowDays(dateBlock.StartDate(0), dateBlock.EndDate(0));
                            for (int i = 0; i < dateBlock.BlockCount; i++)
                            {
                                if (i > 0) // 2nd day in view doesn't come back until traversing days
                                {
                                    // Example: a later block from day 10 to day 12 of a month adds
                                    // three columns through AddDay.
                                    DateTime BeginDate = dateBlock.StartDate(i);
                                    int TotalSpan = dateBlock.EndDate(i).Subtract(BeginDate).Days + 1;
                                    for (int c = 0; c < TotalSpan; c++)
                                    {
                                        DateTime schdate = dateBlock.StartDate(i).AddDays(c).Date;
                                        _Calendar.DayView.AddDay(schdate);
                                    }

                                }

                                // Events are loaded per block, so each block costs one GetAllData
                                // query.
                                GetSchedule(dateBlock.StartDate(i), dateBlock.EndDate(i));
                            }


                        }

                        // One all-day Total event per schedule and day, including days with no
                        // rows, whose counts stay zero.
                        foreach (TotalEvent te in _eventTotals.Values)
                        {
                            // Same "emp" + id key form as EmployeeSchedule and AssetSchedule
                            // build.
                            CalendarScheduleMap CSM = _ScheduleMap["emp" + te.ID];
                            CalendarEvent CalEvent = CSM.DataProvider.CreateEvent();

                            CalEvent.ScheduleID = CSM.ScheduleID;
                            // Only the start is set; AllDayEvent below places the event in the
                            // day's all-day area.
                            CalEvent.StartTime = te.SchDate;

                            CalEvent.CustomProperties["EventType"] = "Total";
                            CalEvent.CustomProperties["JobTotal"] = te.JobTotal;
                            CalEvent.CustomProperties["ProspectJobTotal"] = te.ProspectJobTotal;
                            CalEvent.CustomProperties["Count"] = te.Count;
                            CalEvent.CustomProperties["JobCount"] = te.JobCount;
                            CalEvent.CustomProperties["ProspectJobCount"] = te.ProspectJobCount;
                            CalEvent.CustomProperties["PhoneCount"] = te.PhoneCount;
                            CalEvent.CustomProperties["ReminderCount"] = te.ReminderCount;
                            // RouteDisplay is the text GetItemText shows as the tooltip of a Total
                            // event.
                            CalEvent.CustomProperties["RouteDisplay"] = CSM.DisplayName;

                            // A placeholder EventData carrying the resource name, day and employee
                            // id, so handlers that read Data also find an object on Total events.
                            EventData data = new EventData(CSM.DisplayName, te.SchDate, te.EmpID);

                            CalEvent.CustomProperties["Data"] = data;
                            CalEvent.AllDayEvent = true;
                            CalEvent.BusyStatus = CalendarEventBusyStatus.xtpCalendarBusyStatusFree; // Don't Show Follow Schedule
                            CalEvent.Body = "Total";
                            // Subject and Label are taken straight from the TotalEvent.
                            CalEvent.Subject = te.Subject;
                            CalEvent.Label = te.Label;
                            CSM.DataProvider.AddEvent(CalEvent);

                        }

                        _dateBlock = dateBlock;
                        RaiseCalenderDate(_dateBlock);
                    }
                    catch (Exception)
                    {
                    }
                    finally
                    {
                        if (_Timer != null)
                        {
                            // The next refresh is scheduled a full interval from now, so the timer
                            // does not request one right after a reload.
                            _Refresh = DateTime.Now.AddSeconds(_sched.DSchedRefreshRate);
                            _Timer.Enabled = true;
                        }

                        _setDate = false;
                        RaiseOnMousePointer(false);
                    }

                }

            }
            catch (Exception exp)
            {
                RaiseError(exp.ToString());
            }
            finally
            {
                // _Filling is cleared in the outer finally, also after an early return.
                _Filling = false;
            }
        }


        #region CalendarDriver_Activex

        private void _Calendar_DoDeleteEvent(CalendarEvent pEvent, ref bool bResult)
        {
            // Deletes nothing in storage: it only records in eventChangedUser whether the removed
            // event was a saved CustomDate event being dragged, for DoCreateEvent to read next.
            // bResult is left unchanged.
            try
            {
                if (pEvent.CustomProperties["Data"] != null)
                {
                    EventData data = pEvent.CustomProperties["Data"] as EventData;
                    if (data.ID != 0)
                    {
                        if (data.EventType == Enums.Event_Type.CustomDate && isDraggingEvent == true)
                        {
                            eventChangedUser = true;
                        }
                        else
                        {
                            eventChangedUser = false;
                        }
                    }
                    else
                    {
                        eventChangedUser = false;
                    }
                }
                else
                {
                    eventChangedUser = false;
                }

            }
            catch (Exception exp)
            {
                RaiseShowMessage(Enums.MessageTypes.Error, exp.ToString());
            }
        }
        private void _Calendar_BeforeEditOperation(CalendarEditOperationParameters opParams, ref bool bCancelOperation)
        {
            // Records whether the pending operation is a drag-move for the delete, create and
            // update handlers; bCancelOperation is not set here.
            try
            {
                if (opParams != null)
                {
                    if (opParams.Operation == CalendarEditOperation.xtpCalendarEO_DragMove)
                        isDraggingEvent = true;
                    else
                        isDraggingEvent = false;
                }
                else
                {
                    isDraggingEvent = false;
                }
            }
            catch (Exception exp)
            {
                RaiseShowMessage(Enums.MessageTypes.Error, exp.ToString());
            }
        }


        private void _Calendar_GetItemText(CalendarGetItemTextParams ItemParams)
        {
            // Only the event tooltip text is handled. For Total events it replaces the displayed
            // text with the resource display name.
            if (ItemParams.Item == (int)XTPCalendarGetItemText.xtpCalendarItemText_EventToolTipText)
            {
                if ((ItemParams.ViewEvent != null) && (ItemParams.ViewEvent.Event != null) && (ItemParams.ViewEvent.Event.CustomProperties != null) && (ItemParams.ViewEvent.Event.CustomProperties.Count > 0))
                {
                    CalendarCustomProperties props = ItemParams.ViewEvent.Event.CustomProperties;
                    string itemType = props["EventType"].ToString();
                    if (!string.IsNullOrEmpty(itemType))
                    {
                        if (itemType == "Total")
                        {
                            ItemParams.Text = props["RouteDisplay"].ToString();
                        }
                    }
                }
            }
        }

        private void _Calendar_MouseDown(short Button, short Shift, int x, int y)
        {
            // Button 1 is the left and 2 the right mouse button; the host is only told which one
            // was pressed, with no hit-test.
            if (Button == 1)
            {
                RaiseOnLeftClick();
            }
            else if (Button == 2)
            {
                RaiseOnRightClick();
            }

        }

        /// <summary>
        /// Refresh the calendar see if scheduler item was added
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _Timer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            // Checked every second, so with DSchedRefreshRate 30 the host is asked to reload
            // roughly every 30 seconds, give or take one tick.
            if (_Refresh < System.DateTime.Now)
            {
                this.RaiseNeedsRefreshed();
                this._Refresh = System.DateTime.Now.AddSeconds(_sched.DSchedRefreshRate);
            }
        }

        /// <summary>
        /// Mouse up event as to left and right clicks
        /// </summary>
        private void _Calendar_MouseUp(short Button, short Shift, int x, int y)
        {

            // Without an active view there is nothing to hit-test.
            if (_Calendar.ActiveView == null)
            {
                return;
            }

            if (Button == 2)
            {
                // Right Click
                CalendarHitTestInfo HitTestInfo = _Calendar.ActiveView.HitTest();
                // Right-click on empty space: the selected slot goes to the host as a request for
                // the new-item menu.
                if (HitTestInfo.ViewEvent == null)
                {
                    CalendarReturn Results = Get_Selected_TimeSlot();
                    Results.SchedDate.AddMinutes(Results.StartTime);
                    Results.SchedDate.AddMinutes(Results.EndTime);
                    GetUserID(HitTestInfo.ViewGroup.MultipleResources[0].ScheduleIDs[0]);

                    RaiseShowNewMenu(Results);
                }
                else if (HitTestInfo.ViewEvent.Event.AllDayEvent)
                {
                    // All-day events are the Total summaries, so right-clicks on them go to
                    // RightClickTotal and right-clicks on timed events to RightClickEvent.
                    RaiseRightClickTotal(HitTestInfo.ViewEvent, Shift, x, y);
                }
                else
                {
                    RaiseRightClickEvent(HitTestInfo.ViewEvent, Shift, x, y);
                }
            }
            else if (Button == 1)
            {
                // Left Click

                CalendarHitTestInfo HitTestInfo = _Calendar.ActiveView.HitTest();
                if (HitTestInfo.ViewEvent == null)
                    return;
            }
        }

        #endregion


        #region CalendarDriver_ActiveX_Events

        /// <summary>
        /// Show tooltips only when the mouse is not over an event
        /// </summary>
        private void _Calendar_MouseMove(short Button, short Shift, int x, int y)
        {
            // HitCode is a bit mask; tooltips stay enabled only while the event bit is clear, that
            // is, while the pointer is not over an event.
            if ((Convert.ToInt32(_Calendar.ActiveView.HitTest().HitCode) & Convert.ToInt32(CalendarHitTestCode.xtpCalendarHitTestEvent)) == 0)
            {
                _Calendar.EnableToolTips(true);
                return;
            }

            _Calendar.EnableToolTips(false);
        }

        /// <summary>
        /// Opens the double-clicked event
        /// </summary>
        private void _Calendar_DblClick()
        {
            CalendarHitTestInfo HitTestInfo = _Calendar.ActiveView.HitTest();

            // All-day Total events are ignored. Phone calls and reminders go to
            // CorrespondenceDblClick, History to HistoryDblClick, and every other job type to
            // EventDblClick with its CListID.
            if ((HitTestInfo != null) && (HitTestInfo.ViewEvent != null) && (!HitTestInfo.ViewEvent.Event.AllDayEvent))
            {
                // Timed events added by GetSchedule all carry an EventData in Data.
                EventData data = HitTestInfo.ViewEvent.Event.CustomProperties["Data"] as EventData;

                if (data.JobType == Enums.Event_Type.PhoneCall || data.JobType == Enums.Event_Type.Reminder)
                {
                    RaiseCorrespondenceDblClick(data.EventID.ToString(), data.CustomerID.ToString());
                    return;
                }

                if (data.JobType == Enums.Event_Type.History)
                {
                    RaiseHistoryDblClick(data.EventID.ToString());
                    return;
                }
                else
                {
                    RaiseEventDblClick(data.CListID);
                }
            }
        }

        /// <summary>
        /// Add new event call by the active provider
        /// </summary>
        /// <param name="pEvent"></param>
        private void _Calendar_DoCreateEvent(CalendarEvent pEvent, ref int NewEventID, ref bool bResult)
        {
            // Runs under _lock. Only events whose EventData has a nonzero ID are written back: the
            // times come from the event, the resource decides the user or asset, and a dragged
            // custom date is validated before CalendarDAO.Update saves the row and a refresh is
            // requested.
            lock (_lock)
            {
                try
                {
                    if (pEvent.CustomProperties["Data"] != null)
                    {
                        EventData data = pEvent.CustomProperties["Data"] as EventData;
                        if (data.ID != 0)
                        {
                            CalendarDAO dao = new CalendarDAO(_ConnectionString);

                            if (pEvent.AllDayEvent == true)
                            {
                                // All-day events are stored with the day's prime hours, which
                                // DSchedPrimeBegin and DSchedPrimeEnd give in minutes after
                                // midnight; values 480 and 1020 would give 08:00 to 17:00.
                                data.SchedEnd = pEvent.StartTime.Date.AddMinutes(_sched.DSchedPrimeEnd);
                                data.SchedStart = pEvent.StartTime.Date.AddMinutes(_sched.DSchedPrimeBegin);
                            }
                            else
                            {
                                data.SchedEnd = pEvent.EndTime;
                                data.SchedStart = pEvent.StartTime;
                            }

                            // An asset schedule's GUID id does not parse as an int, so GetUserID
                            // returns 0 and the asset GUID is filled in instead.
                            int ResourceID = GetUserID(pEvent.ScheduleID);

                            if (ResourceID > 0)
                            {
                                data.SchedUserId = ResourceID;
                            }
                            else
                            {
                                data.AssetID = GetAssetID(pEvent.ScheduleID);
                            }

                            // Validation applies only after loading has finished and when
                            // DoDeleteEvent saw the same CustomDate event removed during a drag;
                            // both flags are cleared on either path so they affect a single
                            // operation.
                            if ((Loaded == true) && (eventChangedUser == true) && (isDraggingEvent == true))
                            {
                                eventChangedUser = false;
                                isDraggingEvent = false;
                                if (!dao.IsAdditionalDateValid(data.CustomerID, data.SchDate))
                                {
                                    ShowAdditionalDateIsInvalidMsg(data);

                                    // The row is not saved on this path; the host is only asked to
                                    // reload.
                                    RaiseNeedsRefreshed();

                                    return;
                                }
                            }
                            else
                            {
                                eventChangedUser = false;
                                isDraggingEvent = false;
                            }

                            dao.Update(data, _LoginUser);

                            RaiseNeedsRefreshed();
                        }

                        // Runs for every event that carries data. data.ID holds the calendar's
                        // event id (the record itself is keyed by EventID), so a re-created event
                        // takes its new id.
                        data.ID = NewEventID;
                        pEvent.CustomProperties["Data"] = data;
                    }
                }
                catch (Exception exp)
                {
                    RaiseError(exp.ToString());
                }
            }
        }

        /// <summary>
        /// Returns the ItemGuid of the matching map entry as an int, or 0 when it is not numeric or
        /// no entry matches; ItemGuid "12" gives 12, and a GUID string gives 0.
        /// </summary>
        private int GetUserID(int ScheduleID)
        {
            int ret = 0;
            foreach (CalendarScheduleMap CS in _ScheduleMap.Values)
            {
                if (CS.ScheduleID == ScheduleID)
                {
                    if (!int.TryParse(CS.ItemGuid, out ret))
                    {
                        break;
                    }

                    ret = Convert.ToInt32(CS.ItemGuid);
                    break;
                }
            }

            return ret;
        }

        /// <summary>
        /// Returns Guid.Empty when no entry matches; a numeric ItemGuid would make the Guid
        /// constructor throw, so callers use this only after GetUserID gave no user.
        /// </summary>
        private Guid GetAssetID(int ScheduleID)
        {
            Guid ret = Guid.Empty;
            foreach (CalendarScheduleMap CS in _ScheduleMap.Values)
            {
                if (CS.ScheduleID == ScheduleID)
                {
                    ret = new Guid(CS.ItemGuid);
                    break;
                }
            }

            return ret;
        }

        private void _Calendar_SelectionChanged(CalendarSelectionChanged SelType)
        {
            // When the first and last selected events differ in their all-day flag, the last one
            // is deselected and nothing else happens, so a selection is kept to either Total or
            // timed events at its ends. Otherwise the selection is routed to the host.
            CalendarViewEvents ViewEvents = _Calendar.ActiveView.GetSelectedEvents;
            try
            {
                if (ViewEvents.Count > 1)
                {
                    if (ViewEvents.get_ViewEvent(0).Event.AllDayEvent != ViewEvents.get_ViewEvent(ViewEvents.Count - 1).Event.AllDayEvent)
                    {
                        // Deselect the last event
                        _Calendar.ActiveView.SelectViewEvent(ViewEvents.get_ViewEvent(ViewEvents.Count - 1), false);
                        return;
                    }
                }
                // Day selection. In month view, a click on a Total event selects every Total event
                // of that day across resources and passes them to ShowPrintClick. In the day view,
                // a selection spanning several days is cut back to its begin.
                if (SelType == CalendarSelectionChanged.xtpCalendarSelectionDays)
                {
                    if (_Calendar.ViewType == CalendarViewType.xtpCalendarMonthView)
                    {
                        CalendarHitTestInfo HitTestInfo = _Calendar.ActiveView.HitTest();
                        if (HitTestInfo.ViewDay != null)
                        {
                            // _Loaded is false while selections are changed in code.
                            _Loaded = false;
                            if ((HitTestInfo.ViewEvent != null) && (HitTestInfo.ViewEvent.Event.AllDayEvent == true))
                            {
                                // Select all events of the given day
                                foreach (CalendarViewGroup VG in HitTestInfo.ViewDay.ViewGroups)
                                {
                                    ViewEvents = VG.ViewEvents;
                                    foreach (CalendarViewEvent VE in ViewEvents)
                                    {
                                        if (VE.Event.StartTime == HitTestInfo.ViewDay.Date)
                                        {
                                            // Only all-day events starting on the clicked day stay
                                            // selected; timed events and other days are
                                            // deselected.
                                            VE.Selected = VE.Event.AllDayEvent;
                                        }
                                        else
                                        {
                                            VE.Selected = false;
                                        }
                                    }
                                }
                            }
                            // The selection is read again after the changes so the host receives
                            // the new set.
                            ViewEvents = _Calendar.ActiveView.GetSelectedEvents;
                            _Loaded = true;
                            RaiseShowPrintClick(ViewEvents);
                        }
                    }
                    else
                    {
                        if (_Calendar.DayView.Selection != null)
                        {
                            // Restrict day selection to one column
                            if (_Calendar.DayView.Selection.Begin.Date != _Calendar.DayView.Selection.End.Date)
                            {
                                _Calendar.DayView.Selection.End = _Calendar.DayView.Selection.Begin;
                            }
                        }
                    }
                }
                else
                {
                    // Event selection: an empty one clears the job display, and a Total outside
                    // month view asks for printing. Otherwise the last selected event chooses
                    // between correspondence, history and job.
                    if (ViewEvents.Count == 0)
                    {
                        RaiseShowJobClick(string.Empty);
                    }
                    else if ((ViewEvents.get_ViewEvent(ViewEvents.Count - 1).Event.AllDayEvent == true) && (_Calendar.ViewType != CalendarViewType.xtpCalendarMonthView))
                    {
                        RaiseShowPrintClick(ViewEvents);
                    }
                    else
                    {
                        EventData data = ViewEvents.get_ViewEvent(ViewEvents.Count - 1).Event.CustomProperties["Data"] as EventData;
                        if (data.JobType == Enums.Event_Type.PhoneCall || data.JobType == Enums.Event_Type.Reminder)
                        {
                            RaiseShowCorrespondenceClick(data.EventID.ToString(), data.CustomerID.ToString());
                        }
                        else if (data.JobType == Enums.Event_Type.History)
                        {
                            RaiseShowHistoryClick(data.EventID.ToString());
                        }
                        else
                        {
                            RaiseShowJobClick(data.CListID);
                        }
                    }
                }

            }
            catch (Exception exp)
            {
                RaiseError(exp.ToString());
            }
        }

        private void _Calendar_IsEditOperationDisabled(CalendarEditOperationParameters OpParams, ref bool bDisableOperation)
        {
            // Blocks every operation when editing is off, when nothing is selected, or when the
            // first selected event is a Total. Moves and resizes follow the event's Locked flag
            // and copy and delete are always blocked; any other operation is allowed, since
            // CanNotMove stays false.
            try
            {
                if (this._AllowEdit != true)
                {
                    bDisableOperation = true;
                    return;
                }
                bool CanNotMove = false;
                CalendarViewEvents Selected = _Calendar.ActiveView.GetSelectedEvents;
                if (Selected.Count == 0)
                {
                    bDisableOperation = true;
                    return;
                }
                else if (Selected.get_ViewEvent(0).Event.AllDayEvent)
                {
                    bDisableOperation = true;
                    return;
                }
                // Only the first selected event is checked, even when several are selected.
                EventData data = Selected.get_ViewEvent(0).Event.CustomProperties["Data"] as EventData;
                switch (OpParams.Operation)
                {
                    case CalendarEditOperation.xtpCalendarEO_DragMove:
                    case CalendarEditOperation.xtpCalendarEO_DragResizeBegin:
                    case CalendarEditOperation.xtpCalendarEO_DragResizeEnd:
                        bDisableOperation = data.Locked;
                        break;
                    case CalendarEditOperation.xtpCalendarEO_DragCopy:
                    case CalendarEditOperation.xtpCalendarEO_DeleteEvent:
                        bDisableOperation = true;
                        break;
                    default:
                        bDisableOperation = CanNotMove;
                        break;
                }
            }
            catch (Exception exp)
            {
                RaiseError(exp.ToString());
            }
        }

        #endregion

        #region Event Helper Routines

        private void UpdateDuration(CalendarEvent pEvent)
        {
        }

        #endregion

        /// <summary>
        /// Update an event change
        /// </summary>
        /// <param name="pEvent"></param>
        private void _Calendar_DoUpdateEvent(CalendarEvent pEvent, ref bool bResult)
        {
            // Runs under _lock. For rows with an ID, it takes the new times from the event, using
            // prime hours for all-day events, and the user from the resource. The row is saved
            // only when start and end fall on one day and, for a dragged custom date, when the
            // additional date is valid; a refresh is requested either way so the calendar shows
            // what is stored.
            lock (_lock)
            {

                try
                {
                    if (pEvent.CustomProperties["Data"] != null)
                    {
                        EventData data = pEvent.CustomProperties["Data"] as EventData;
                        if (data.ID != 0)
                        {
                            CalendarDAO dao = new CalendarDAO(_ConnectionString);

                            if (pEvent.AllDayEvent == true)
                            {
                                data.SchedEnd = pEvent.StartTime.Date.AddMinutes(_sched.DSchedPrimeEnd);
                                data.SchedStart = pEvent.StartTime.Date.AddMinutes(_sched.DSchedPrimeBegin);
                            }
                            else
                            {
                                data.SchedEnd = pEvent.EndTime;
                                data.SchedStart = pEvent.StartTime;
                            }

                            // For an asset resource GetUserID yields 0, which is written as the
                            // user id.
                            data.SchedUserId = GetUserID(pEvent.ScheduleID);

                            if (data.EventType == Enums.Event_Type.CustomDate && isDraggingEvent == true)
                            {
                                if (!dao.IsAdditionalDateValid(data.CustomerID, data.SchDate))
                                {
                                    ShowAdditionalDateIsInvalidMsg(data);
                                }
                                else if (InvalidDates(data))
                                {
                                    this.RaiseShowMessage(Enums.MessageTypes.Exclamation, "Invalid date span.");
                                }
                                else
                                {
                                    dao.Update(data, _LoginUser);
                                }
                                RaiseNeedsRefreshed();

                            }
                            else
                            {
                                if (InvalidDates(data))
                                {
                                    this.RaiseShowMessage(Enums.MessageTypes.Exclamation, "Invalid date span.");
                                }
                                else
                                {
                                    dao.Update(data, _LoginUser);
                                }
                                RaiseNeedsRefreshed();
                            }

                            // The drag flag is used up by this update.
                            isDraggingEvent = false;
                        }

                        pEvent.CustomProperties["Data"] = data;
                    }
                }
                catch (Exception exp)
                {
                    RaiseShowMessage(Enums.MessageTypes.Error, exp.ToString());
                }
            }
        }

        /// <summary>
        /// True when start and end fall on different calendar days; 23:00 to 01:00 the next day is
        /// invalid, while 08:00 to 17:00 on one day is valid.
        /// </summary>
        public bool InvalidDates(EventData data)
        {
            if (data.SchedStart.Date != data.SchedEnd.Date)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Clear the calendar when the connection is closed
        /// </summary>
        public void CloseDB()
        {
            ClearCalendar();
        }

        public void OpenDB()
        {
        }

        public void Changed()
        {
        }

        public void Update_Duration()
        {
        }

        #region IDataProvider Members

        /// <summary>
        /// Setting a single employee id rebuilds the resources by id; there is no getter.
        /// </summary>
        public int Employee
        {
            set
            {
                EmployeeSchedule(value.ToString(), "");
            }
        }

        /// <summary>
        /// Looks employees up by name instead of id.
        /// </summary>
        public string EmployeeName
        {
            set
            {
                EmployeeSchedule("", value.ToString());
            }
        }

        /// <summary>
        /// A null or empty value leaves the current resources as they are.
        /// </summary>
        public string Employees
        {
            set
            {
                if (!string.IsNullOrEmpty(value))
                {
                    EmployeeSchedule(value.ToString(), "");
                }
            }
        }

        /// <summary>
        /// A null or empty value leaves the resources as they are; otherwise assets are looked up
        /// by name.
        /// </summary>
        public string Assets
        {
            set
            {
                if (!string.IsNullOrEmpty(value))
                {
                    AssetSchedule(value.ToString());
                }
            }
        }

        public Enums.ColorSchemeEnum ColorScheme
        {
            set
            {
                // the schema was changed
                if (_color.ColorSchema != value)
                {
                    // save the change and raise the colorchange event to notify the parent to refresh
                    _color.ColorSchema = value;
                    this.RaiseColorChange(value);	// tell parent the schema has changed
                }
            }
        }

        public string ColorKey
        {
            get { return _color.ColorKey; }
        }

        public void Change_Color(string TableName, string CListID, int NewColor)
        {
            // Throws on every call.
            throw new Exception("Change_Color Event");
        }

        #endregion

        /// <summary>
        /// Force a refresh so the removed event disappears
        /// </summary>
        /// <param name="CListID"></param>
        public void Remove_Event_by_CListID(String CListID)
        {
            RaiseNeedsRefreshed();
        }

        public CalendarReturn Get_Selected_TimeSlot()
        {
            // Builds the host's new-item request from the selection: the day, the start and end as
            // minutes after midnight, and the user id or asset id of the selected column. Without
            // a selection it returns a CalendarReturn with default values.
            CalendarReturn Results = new CalendarReturn();
            if ((_Calendar.ActiveView.Selection != null) && (_Calendar.DayView.Selection != null))
            {
                Results.SchedDate = _Calendar.ActiveView.Selection.Begin.Date;

                DateTime StartDateTime = _Calendar.DayView.Selection.Begin;
                DateTime EndDateTime = _Calendar.DayView.Selection.End;

                // A backwards selection is reordered to start at its end and last one time-scale
                // step past its begin; a drag from 10:00 back to 09:00 on a 30-minute scale gives
                // 09:00 to 10:30.
                if (StartDateTime > EndDateTime)
                {
                    StartDateTime = EndDateTime;
                    EndDateTime = _Calendar.DayView.Selection.Begin.AddMinutes(_Calendar.DayView.TimeScale);
                }

                // create return

                Results.StartTime = Time_To_Minutes(StartDateTime);
                // Example: 09:00 to 10:30 gives StartTime 540 and EndTime 630.
                Results.EndTime = Time_To_Minutes(EndDateTime);

                int UserId;

                int schedId = 0;
                // The selection's GroupIndex picks the resource column; its first schedule id is
                // matched in _ScheduleMap, where a numeric ItemGuid fills UserId and anything else
                // fills AssetId.
                if (_Calendar.ActiveView.MultipleResources[_Calendar.ActiveView.Selection.GroupIndex].ScheduleIDs.Count > 0)
                {
                    schedId = _Calendar.ActiveView.MultipleResources[_Calendar.ActiveView.Selection.GroupIndex].ScheduleIDs[0];

                    foreach (CalendarScheduleMap CS in _ScheduleMap.Values)
                    {
                        if (CS.ScheduleID == schedId)
                        {
                            if (Int32.TryParse(CS.ItemGuid, out UserId))
                            {
                                Results.UserId = Int32.Parse(CS.ItemGuid);
                            }
                            else
                            {
                                Results.AssetId = CS.ItemGuid;
                            }
                            break;
                        }
                    }
                }
            }
            return Results;
        }

        public string DebugNowString
        {
            // Local time with milliseconds for trace output; hh is the 12-hour clock and no AM/PM
            // marker is included.
            get { return DateTime.Now.ToString("MM/dd/yyyy hh:mm:ss:fff"); }
        }

        /// <summary>
        /// False while GetSchedule fills the calendar and while SelectionChanged changes selections
        /// in code; DoCreateEvent validates dragged dates only when it is true.
        /// </summary>
        private bool _Loaded = false;
        public bool Loaded
        {
            set { _Loaded = value; }
            get { return _Loaded; }
        }

        private bool _DoNotFill = false;
        public bool DoNotFill
        {
            get { return _DoNotFill; }
            set { _DoNotFill = value; }
        }

        public bool AllowEdit
        {
            get { return this._AllowEdit; }
            set { this._AllowEdit = value; }
        }

        public string OdbcConnectionString
        {
            // Must be set before SetCalendar, which creates the DAOs from it.
            set { _ConnectionString = value; }
        }

        public void CheckColors()
        {
            throw new Exception("CheckColors Event");
        }

        public string LoginUser
        {
            get { return _LoginUser; }
            set { _LoginUser = value; }
        }

        public void PrintPriview()
        {
            // Printing covers the day view's visible time-scale range; the preview opens only if
            // the page setup dialog is confirmed.
            _Calendar.PrintOptions.PrintFrom = _Calendar.DayView.TimeScaleMinTime;
            _Calendar.PrintOptions.PrintTo = _Calendar.DayView.TimeScaleMaxTime;

            if (_Calendar.ShowPrintPageSetup())
            {
                _Calendar.PrintPreview(false);
            }
        }

        public IDateBlock CurrentDate()
        {
            // Null until ChangeDate has stored a block.
            return _dateBlock;
        }

        public int GetColor(string data)
        {
            // Asks the color scheme for a color from the text and the current setup; any exception
            // falls back to the same default.
            int rgb = 16777215; // white

            try
            {
                rgb = this._color.CreateColor(data, this._setupColor);
            }
            catch
            {
                rgb = 16777215; // white
            }

            return rgb;
        }

        public void Unload()
        {
            // Stops and disposes the timer, pushes _Refresh far ahead and drops the control
            // reference; methods that use _Calendar need SetCalendar again after this.
            try
            {
                if (_Timer != null)
                {
                    _Timer.Enabled = false;
                    _Timer.Dispose();
                }

                // Moving _Refresh a year ahead means a tick that still arrives after disposal
                // finds the refresh time not yet reached.
                _Refresh = _Refresh.AddMonths(12);
            }
            catch
            {

            }
            finally
            {
                _Calendar = null;
            }
        }
    }
}
