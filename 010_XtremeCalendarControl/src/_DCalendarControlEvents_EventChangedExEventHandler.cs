/*
 * Handler delegate receiving the changed CalendarEvent object, passed as a COM interface.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_EventChangedExEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarEvent pEvent);
}
