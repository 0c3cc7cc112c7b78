/*
 * Parameterless handler delegate for the date picker's re-created notification.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DDatePickerEvents_ReCreatedEventHandler();
}
