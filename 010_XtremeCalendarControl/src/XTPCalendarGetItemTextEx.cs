/*
 * Extended text-item codes, each a single bit from 0x10000 up. None overlaps a value in
 * XTPCalendarGetItemText, whose highest is 0x500, so codes from both enums can share one int
 * without collision.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[Guid("C0DE1850-F5AC-491E-BF43-670BFB4751D1")]
	public enum XTPCalendarGetItemTextEx
	{
		xtpCalendarItemText_EventBody = 0x10000,
		xtpCalendarItemText_EventMarkupTemplate = 0x4000000,
		xtpCalendarItemText_DayViewDayHeaderLeft = 0x20000,
		xtpCalendarItemText_DayViewDayHeaderCenter = 0x40000,
		xtpCalendarItemText_DayViewDayHeaderRight = 0x80000,
		xtpCalendarItemText_WeekViewDayHeaderLeft = 0x100000,
		xtpCalendarItemText_WeekViewDayHeaderCenter = 0x200000,
		xtpCalendarItemText_WeekViewDayHeaderRight = 0x400000,
		xtpCalendarItemText_MonthViewDayHeaderLeft = 0x800000,
		xtpCalendarItemText_MonthViewDayHeaderCenter = 0x1000000,
		xtpCalendarItemText_MonthViewDayHeaderRight = 0x2000000,
	}
}
