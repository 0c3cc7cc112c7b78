/*
 * Names the selection-change kinds as integers: unknown 0, days 1, events 2.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
    [Guid("C0DE1850-27DB-4AFA-8354-19871761648F")]
    public enum CalendarSelectionChanged
    {
        xtpCalendarSelectionUnknown = 0,
        xtpCalendarSelectionDays = 1,
        xtpCalendarSelectionEvents = 2
    }
}
