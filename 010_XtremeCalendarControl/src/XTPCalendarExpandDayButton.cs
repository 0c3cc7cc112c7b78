/*
 * Identifies the view an expand-day button belongs to. Values start at 1, so 0 matches no member.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[Guid("C0DE1850-82A1-4E44-9FA3-BAE7AF660383")]
	public enum XTPCalendarExpandDayButton
	{
		xtpCalendarExpandDayButton_MonthView = 1,
		xtpCalendarExpandDayButton_WeekView,
	}
}
