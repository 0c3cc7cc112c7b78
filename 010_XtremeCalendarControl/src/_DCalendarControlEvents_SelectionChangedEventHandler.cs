/*
 * Handler delegate told which kind of selection changed through a CalendarSelectionChanged value.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_SelectionChangedEventHandler(CalendarSelectionChanged SelType);
}
