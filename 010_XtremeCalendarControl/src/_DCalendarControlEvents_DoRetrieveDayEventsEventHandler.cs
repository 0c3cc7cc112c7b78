/*
 * Handler delegate that receives a day and a CalendarEvents collection, with the collection
 * marshaled as a COM interface.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_DoRetrieveDayEventsEventHandler(DateTime dtDay, [MarshalAs(UnmanagedType.Interface)] CalendarEvents Events);
}
