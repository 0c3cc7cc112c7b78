/*
 * Handler delegate for updating a CalendarEvent, which reports its result through the by-reference
 * bool.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_DoUpdateEventEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarEvent pEvent, ref bool bResult);
}
