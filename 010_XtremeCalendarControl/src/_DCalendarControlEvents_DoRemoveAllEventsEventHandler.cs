/*
 * Parameterless handler delegate for the calendar's remove-all-events notification, hidden from
 * COM.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_DoRemoveAllEventsEventHandler();
}
