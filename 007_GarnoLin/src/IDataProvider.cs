/*
 * Defines three COM interfaces with fixed GUIDs and dispatch IDs. IDataProvider lets a COM client
 * bind an XtremeCalendarControl calendar, open and close a database, set employee, asset, color
 * and connection values, and read back the selected slot and dates. IDataProviderEvents is a
 * dispatch interface whose methods carry IDs, click positions, durations and messages. IDateBlock
 * is a dual interface of start and end dates, passed through ChangeDate, CurrentDate and
 * CalenderDate. Late-bound clients reach members by DispId, so the numbers and GUIDs are the
 * contract with callers.
 */
using System;

namespace GarnoLin
{
    /// <summary>
    /// The GUID is the interface ID that COM registration and clients use, so changing it leaves
    /// existing clients unable to find the interface.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("EF5DD91C-8988-4791-AACB-7FB1726C154C")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface IDataProvider
    {
        /// <summary>
        /// A late-bound caller may cache a DispId and invoke by number, so renumbering a member
        /// breaks compiled clients even when its name stays the same.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        void SetCalendar(XtremeCalendarControl.CalendarControl Calendar);
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        void OpenDB();
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        void Update_Duration();
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        void CloseDB();
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        void Changed();
        /// <summary>
        /// Employee, EmployeeName, Employees, Assets, ColorScheme and OdbcConnectionString are
        /// set-only, so a client can assign them but cannot read them back.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        int Employee { set; }
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        string EmployeeName { set; }
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        string Employees { set; }
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        string Assets { set; }
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        GarnoLin.Enums.ColorSchemeEnum ColorScheme { set; }
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        string ColorKey { get; }
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        void Change_Color(string TableName, string CListID, int NewColor);
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        void Remove_Event_by_CListID(string CListID);
        /// <summary>
        /// Returns the concrete CalendarReturn class, while ShowNewMenu in the events interface
        /// passes the ICalendarReturn interface.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        GarnoLin.CalendarReturn Get_Selected_TimeSlot();
        [System.Runtime.InteropServices.DispIdAttribute(15)]
        bool Loaded { get; set; }
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        bool DoNotFill { get; set; }
        [System.Runtime.InteropServices.DispIdAttribute(17)]
        bool AllowEdit { get; set; }
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        string OdbcConnectionString { set; }
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        void CheckColors();
        [System.Runtime.InteropServices.DispIdAttribute(20)]
        string LoginUser { get; set; }
        [System.Runtime.InteropServices.DispIdAttribute(21)]
        void PrintPriview();
        [System.Runtime.InteropServices.DispIdAttribute(22)]
        void ChangeDate(GarnoLin.IDateBlock dateBlock);
        [System.Runtime.InteropServices.DispIdAttribute(23)]
        GarnoLin.IDateBlock CurrentDate();
        /// <summary>
        /// DispId 24 is not assigned here; a new member should take an unused number and not one a
        /// client may already hold.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(25)]
        int GetColor(string data);
        [System.Runtime.InteropServices.DispIdAttribute(26)]
        void Unload();
        [System.Runtime.InteropServices.DispIdAttribute(27)]
        string DebugNowString { get; }
    }

    /// <summary>
    /// Has its own GUID, and its dispatch IDs start again at 1 because each dispatch interface
    /// numbers its members independently.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("C761EF3D-1DC2-4531-873C-E50FF65642E7")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIDispatch)]
    public interface IDataProviderEvents
    {
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        void EventDblClick(string CListID);
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        void DurationUpdated(int UsedMinutes, int TotalMinutes);
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        void RightClickTotal(XtremeCalendarControl.CalendarViewEvent ViewEvent, int Shift, int X, int Y);
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        void RightClickEvent(XtremeCalendarControl.CalendarViewEvent ViewEvent, int Shift, int X, int Y);
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        void ShowPrintClick(XtremeCalendarControl.CalendarViewEvents ViewEvents);
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        void ShowJobClick(string CListID);
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        void ShowNewMenu(GarnoLin.ICalendarReturn results);
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        void NeedsRefreshed();
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        void CorrespondenceDblClick(string CorrespondenceId, string CustomerId);
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        void ShowHistoryClick(string HistoryId); 
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        void ShowCorrespondenceClick(string CorrespondenceId, string CustomerId); 
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        void ViewChange(XtremeCalendarControl.CalendarViewType ViewType);
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        void ThrowError(string Message);
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        void MousePointer(bool HourGlass);
        [System.Runtime.InteropServices.DispIdAttribute(15)]
        void RightClick();
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        void CalenderDate(GarnoLin.IDateBlock dates);
        [System.Runtime.InteropServices.DispIdAttribute(17)]
        void LeftClick();
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        void ColorChange(Enums.ColorSchemeEnum ColorScheme);
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        void HistoryDblClick(String HistoryId);
        [System.Runtime.InteropServices.DispIdAttribute(20)]
        void DebugOutput(string msg);
        [System.Runtime.InteropServices.DispIdAttribute(21)]
        void ShowMessage(GarnoLin.Enums.MessageTypes msgType, string msg);
    }

    /// <summary>
    /// InterfaceIsDual exposes members both through IDispatch and as vtable methods, so early-bound
    /// clients depend on member order as well as on the DispIds.
    /// </summary>
    [System.Runtime.InteropServices.GuidAttribute("EBA8EDA0-1BB9-4399-BFAD-FBD5C9F9483D")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsDual)]
    public interface IDateBlock
    {
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        System.DateTime SchedDate { get; set; }
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        int AddDate(System.DateTime startDate, System.DateTime endDate);
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        int BlockCount { get; }
        /// <summary>
        /// StartDate and EndDate are methods taking an Index rather than indexed properties, so
        /// late-bound callers invoke them with the Index argument.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        System.DateTime StartDate(int Index);
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        System.DateTime EndDate(int Index);
    }
}
