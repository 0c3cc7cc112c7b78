/*
 * Handler delegate receiving the deleted CalendarEvent object, passed as a COM interface.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_EventDeletedExEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarEvent pEvent);
}
