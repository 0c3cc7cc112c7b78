/*
 * Parameterless handler delegate for an expand-button click, hidden from COM.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_ExpandButtonClickEventHandler();
}
