/*
 * Declares delegate types for notifications; several, such as ShowJobClick, ViewChange and
 * ShowMessage, have the same parameter lists as methods of IDataProviderEvents.
 */
using System;

namespace GarnoLin
{
    public delegate void LeftClickHandler();
    public delegate void MousePointerHandler(bool HourGlass);
    public delegate void NeedsRefreshedHandler();
    public delegate void OnViewChangeHandler(XtremeCalendarControl.CalendarViewType ViewType);
    /// <summary>
    /// RightClickEventHandler and RightClickTotalHandler have identical signatures, so one method
    /// fits either: the calendar view event, a Shift value, then X and Y.
    /// </summary>
    public delegate void RightClickEventHandler(XtremeCalendarControl.CalendarViewEvent ViewEvent, int Shift, int X, int Y);
    public delegate void RightClickHandler();
    public delegate void RightClickTotalHandler(XtremeCalendarControl.CalendarViewEvent ViewEvent, int Shift, int X, int Y);
    public delegate void ShowCorrespondenceClickHandler(string CorrespondenceId, string CustomerId);
    public delegate void ShowHistoryClickHandler(String HistoryId);
    public delegate void ShowJobClickHandler(string CListID);
    public delegate void ShowMessageHandler(Enums.MessageTypes msgType, string msg);
    public delegate void ShowNewMenuHandler(ICalendarReturn results);
    public delegate void ShowPrintClickHandler(XtremeCalendarControl.CalendarViewEvents ViewEvents);
    public delegate void ThrowErrorHandler(string Message);
}
