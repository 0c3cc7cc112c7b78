/*
 * Pre-populate handler delegate receiving a CalendarViewGroup and a CalendarEvents collection,
 * both marshaled as COM interfaces.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_PrePopulateEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarViewGroup ViewGroup, [MarshalAs(UnmanagedType.Interface)] CalendarEvents Events);
}
