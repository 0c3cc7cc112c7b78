/*
 * User-action handler delegate that gets a CalendarUserAction and can send a cancel flag back
 * through the by-reference bCancel.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_OnUserActionEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarUserAction UserAction, ref bool bCancel);
}
