/*
 * VARIANT form of the edit-operation check, where the disable flag is an in/out by-reference
 * object: the caller's value reaches the handler, and the handler's assignment goes back.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_IsEditOperationDisabledVEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarEditOperationParameters OpParams, [In, Out, MarshalAs(UnmanagedType.Struct)] ref object DisableOperation);
}
