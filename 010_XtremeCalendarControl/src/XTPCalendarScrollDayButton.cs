/*
 * Scroll-button codes for the day view, each a single high bit: 0x10000 for up and 0x20000 for
 * down.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[Guid("C0DE1850-0FF6-4FE1-A593-712CF553547C")]
	public enum XTPCalendarScrollDayButton
	{
		xtpCalendarScrollDayButton_DayViewUp = 0x10000,
		xtpCalendarScrollDayButton_DayViewDown = 0x20000,
	}
}
