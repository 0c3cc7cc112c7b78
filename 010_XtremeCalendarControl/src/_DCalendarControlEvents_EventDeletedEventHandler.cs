/*
 * Handler delegate notified with the integer ID of a deleted event.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_EventDeletedEventHandler(int EventID);
}
