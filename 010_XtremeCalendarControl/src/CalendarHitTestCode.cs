/*
 * Defines bit codes for where a point hits the calendar, grouped by masks: Day_Mask 0xF for day
 * and group parts, Event_Mask 0xFF0 for event parts and DayView_Mask 0xFF000 for day-view parts.
 * Some codes combine groups, so test with & against a mask and compare whole values for exact
 * cases.
 */
namespace XtremeCalendarControl
{
    using System;
    using System.Runtime.InteropServices;

    [Guid("C0DE1850-F30B-4AD8-9903-7421BBA9554A")]
    public enum CalendarHitTestCode
    {
        xtpCalendarHitTestAllDayEventsScrollDown = 0x40000,
        /// <summary>
        /// 0x30000 is DayViewScrollUp 0x10000 plus DayViewScrollDown 0x20000, so a bit test for
        /// either day-view scroll code also matches this one.
        /// </summary>
        xtpCalendarHitTestAllDayEventsScrollUp = 0x30000,
        /// <summary>
        /// 0x4004 is DayViewAllDayEvent 0x4000 plus DayExpandButton 4; masked with Day_Mask it
        /// gives 4, and with DayView_Mask it gives 0x4000.
        /// </summary>
        xtpCalendarHitTestAllDayExpandButton = 0x4004,
        xtpCalendarHitTestDay_Mask = 15,
        xtpCalendarHitTestDayArea = 1,
        xtpCalendarHitTestDayExpandButton = 4,
        xtpCalendarHitTestDayHeader = 2,
        xtpCalendarHitTestDayView_Mask = 0xff000,
        xtpCalendarHitTestDayViewAllDayEvent = 0x4000,
        xtpCalendarHitTestDayViewCell = 0x2000,
        xtpCalendarHitTestDayViewScrollDown = 0x20000,
        xtpCalendarHitTestDayViewScrollUp = 0x10000,
        xtpCalendarHitTestDayViewTimeScale = 0x1000,
        xtpCalendarHitTestEvent_Mask = 0xff0,
        /// <summary>
        /// Any part of an event: the same bits as Event_Mask, for a test with &amp;.
        /// </summary>
        xtpCalendarHitTestEvent = 0xff0,
        xtpCalendarHitTestEventDragArea = 0x10,
        xtpCalendarHitTestEventResizeArea_Mask = 0x300,
        xtpCalendarHitTestEventResizeBegin = 0x400,
        xtpCalendarHitTestEventResizeEnd = 0x800,
        xtpCalendarHitTestEventResizeHArea = 0x200,
        xtpCalendarHitTestEventResizeVArea = 0x100,
        xtpCalendarHitTestEventTextArea = 0x20,
        xtpCalendarHitTestGroupArea = 1,
        xtpCalendarHitTestGroupHeader = 8,
        xtpCalendarHitTestNextEventButton = 0x200000,
        xtpCalendarHitTestPrevEventButton = 0x100000,
        xtpCalendarHitTestTimeLineScale = 0x400000,
        xtpCalendarHitTestUnknown = 0
    }
}
