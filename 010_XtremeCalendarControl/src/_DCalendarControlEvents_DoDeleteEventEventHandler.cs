using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  /// <summary>
  /// Raised when a custom data provider removes an event.
  /// </summary>
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_DoDeleteEventEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarEvent pEvent, ref bool bResult);
}
