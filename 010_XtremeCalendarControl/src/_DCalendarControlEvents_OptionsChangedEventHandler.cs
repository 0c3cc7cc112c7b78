/*
 * Handler delegate notified with an integer view type when options change.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_OptionsChangedEventHandler(int ViewType);
}
