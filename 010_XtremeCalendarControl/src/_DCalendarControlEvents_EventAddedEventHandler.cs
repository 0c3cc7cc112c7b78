/*
 * Handler delegate notified with the integer ID of an added event.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_EventAddedEventHandler(int EventID);
}
