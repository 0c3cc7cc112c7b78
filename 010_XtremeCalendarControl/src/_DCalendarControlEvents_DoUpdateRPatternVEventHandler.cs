/*
 * Recurrence-pattern update handler whose by-reference result is marshaled as a VARIANT, so the
 * handler assigns a boxed value rather than a bool.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_DoUpdateRPatternVEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarRecurrencePattern pPattern, [MarshalAs(UnmanagedType.Struct)] ref object bResult);
}
