/*
 * Key-down handler variant that passes KeyCode as an in/out VARIANT object alongside the Shift
 * state.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_KeyDownVEventHandler([In, Out, MarshalAs(UnmanagedType.Struct)] ref object KeyCode, short Shift);
}
