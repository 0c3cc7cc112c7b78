/*
 * Handler delegate notified with the integer ID of a changed event.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_EventChangedEventHandler(int EventID);
}
