using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  /// <summary>
  /// Raised on a double click in the control.
  /// </summary>
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_DblClickEventHandler();
}
