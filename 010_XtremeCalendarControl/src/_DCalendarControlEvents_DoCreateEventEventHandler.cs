using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  /// <summary>
  /// Raised when a custom data provider stores a new event; the handler gives the event its id in NewEventID.
  /// </summary>
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_DoCreateEventEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarEvent pEvent, ref int NewEventID, ref bool bResult);
}
