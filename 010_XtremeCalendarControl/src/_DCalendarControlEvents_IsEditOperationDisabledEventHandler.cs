/*
 * Handler delegate that gets an edit operation's parameters and can veto the operation by setting
 * the by-reference bool.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_IsEditOperationDisabledEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarEditOperationParameters OpParams, ref bool bDisableOperation);
}
