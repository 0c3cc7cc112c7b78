/*
 * Lists the four recurrence states a calendar event can report to COM callers, numbered 0 to 3 and
 * passed as plain integers.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Runtime.InteropServices;

    [Guid("C0DE1850-D946-4576-8F19-4F85F760B335")]
    public enum CalendarEventRecurrenceState
    {
        xtpCalendarRecurrenceNotRecurring = 0,
        xtpCalendarRecurrenceMaster = 1,
        xtpCalendarRecurrenceOccurrence = 2,
        xtpCalendarRecurrenceException = 3
    }
}
