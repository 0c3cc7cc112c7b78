/*
 * Key-down handler delegate that takes KeyCode by reference, so a change made by the handler
 * returns to the caller.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_KeyDownEventHandler(ref short KeyCode, short Shift);
}
