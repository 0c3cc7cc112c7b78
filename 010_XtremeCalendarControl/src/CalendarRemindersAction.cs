/*
 * Names the reminder action codes 1 to 6 as integers for the COM type library.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [Guid("C0DE1850-AC58-4602-A93B-08CEF77A9864")]
    public enum CalendarRemindersAction
    {
        xtpCalendarRemindersMonitoringStarted = 1,
        xtpCalendarRemindersMonitoringStopped = 2,
        xtpCalendarRemindersFire = 3,
        xtpCalendarReminderSnoozed = 4,
        xtpCalendarReminderDismissed = 5,
        xtpCalendarReminderDismissedAll = 6,
        /// <summary>
        /// These hidden aliases reuse values 5 and 6, so they compare equal to the Dismissed names
        /// and cannot sit beside them as case labels in one switch.
        /// </summary>
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        xtpCalendarReminderDimissed = 5,
        [TypeLibVar(TypeLibVarFlags.FHidden)]
        xtpCalendarReminderDimissedAll = 6
    }
}
