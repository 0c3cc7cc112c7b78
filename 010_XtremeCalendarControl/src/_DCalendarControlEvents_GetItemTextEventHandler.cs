/*
 * Handler delegate whose only argument is a CalendarGetItemTextParams object, marshaled as a COM
 * interface.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_GetItemTextEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarGetItemTextParams ItemParams);
}
