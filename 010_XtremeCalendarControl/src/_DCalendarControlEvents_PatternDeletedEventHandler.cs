/*
 * Handler delegate notified with the integer ID of a deleted recurrence pattern.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_PatternDeletedEventHandler(int PatternID);
}
