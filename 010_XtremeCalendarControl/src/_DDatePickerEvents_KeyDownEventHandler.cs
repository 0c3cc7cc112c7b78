/*
 * Date picker key-down handler delegate that takes KeyCode by reference.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DDatePickerEvents_KeyDownEventHandler(ref short KeyCode, short Shift);
}
