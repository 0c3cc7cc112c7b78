/*
 * Same update handler shape as the bool form, but the result travels back as a by-reference object
 * marshaled as a VARIANT.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_DoUpdateEventVEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarEvent pEvent, [MarshalAs(UnmanagedType.Struct)] ref object bResult);
}
