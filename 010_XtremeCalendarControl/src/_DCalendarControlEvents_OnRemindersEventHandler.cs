/*
 * Reminders handler delegate receiving a CalendarRemindersAction value together with a
 * CalendarReminder passed as a COM interface.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
  [ComVisible(false)]
  public delegate void _DCalendarControlEvents_OnRemindersEventHandler(CalendarRemindersAction Action, [MarshalAs(UnmanagedType.Interface)] CalendarReminder Reminder);
}
