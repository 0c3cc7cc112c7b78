/*
 * Handler delegate notified with the integer ID of an added recurrence pattern.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_PatternAddedEventHandler(int PatternID);
}
