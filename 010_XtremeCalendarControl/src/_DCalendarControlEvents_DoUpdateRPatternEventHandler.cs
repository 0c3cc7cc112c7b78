/*
 * Handler delegate for updating a CalendarRecurrencePattern, which reports its result through the
 * by-reference bool.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_DoUpdateRPatternEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarRecurrencePattern pPattern, ref bool bResult);
}
