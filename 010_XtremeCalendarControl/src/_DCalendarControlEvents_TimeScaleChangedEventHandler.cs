/*
 * Parameterless handler delegate for a time-scale change notification.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_TimeScaleChangedEventHandler();
}
