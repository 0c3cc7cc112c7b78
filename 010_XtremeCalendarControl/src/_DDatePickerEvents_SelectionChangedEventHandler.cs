/*
 * Parameterless handler delegate for the date picker's selection change.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DDatePickerEvents_SelectionChangedEventHandler();
}
