/*
 * Handler delegate notified with the added CalendarEvent object itself rather than its ID.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_EventAddedExEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarEvent pEvent);
}
