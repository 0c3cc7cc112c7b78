using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  /// <summary>
  /// Raised before the user starts an edit; setting bCancelOperation stops it.
  /// </summary>
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_BeforeEditOperationEventHandler([MarshalAs(UnmanagedType.Interface)] CalendarEditOperationParameters OpParams, ref bool bCancelOperation);
}
