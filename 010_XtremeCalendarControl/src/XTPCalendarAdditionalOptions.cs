/*
 * Bit-flag options for calendar views. Each member is a distinct power of two, so flags can be
 * ORed: 1 | 4 = 5 selects both MonthViewShowStartTimeAlways and WeekViewShowStartTimeAlways.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[Guid("C0DE1850-6E16-452F-A3EC-5100F2518666")]
	public enum XTPCalendarAdditionalOptions
	{
		xtpCalendarOptMonthViewShowStartTimeAlways = 1,
		xtpCalendarOptMonthViewShowEndTimeAlways = 2,
		xtpCalendarOptWeekViewShowStartTimeAlways = 4,
		xtpCalendarOptWeekViewShowEndTimeAlways = 8,
		xtpCalendarOptDayViewNoWordBreak = 16,
		xtpCalendarOptWorkWeekViewShowStartTimeAlways = 32,
		xtpCalendarOptWorkWeekViewShowEndTimeAlways = 64,
		xtpCalendarOptDayViewShowStartTimeAlways = 128,
		xtpCalendarOptDayViewShowEndTimeAlways = 256,
	}
}
