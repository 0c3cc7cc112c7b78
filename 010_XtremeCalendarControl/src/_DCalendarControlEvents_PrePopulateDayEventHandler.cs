/*
 * Pre-populate handler delegate for one CalendarViewDay, passed as a COM interface.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_PrePopulateDayEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarViewDay ViewDay);
}
