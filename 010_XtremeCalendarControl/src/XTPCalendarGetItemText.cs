/*
 * Codes that select which calendar text item is meant, from event fields to view headers and
 * caption bar date labels.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[Guid("C0DE1850-CFFA-49EC-9DE4-24738B9F1E72")]
	public enum XTPCalendarGetItemText
	{
		xtpCalendarItemText_EventSubject = 1,
		xtpCalendarItemText_EventLocation = 2,
		xtpCalendarItemText_DayViewDayHeader = 4,
		xtpCalendarItemText_WeekViewDayHeader = 8,
		xtpCalendarItemText_MonthViewDayHeader = 0x10,
		xtpCalendarItemText_MonthViewWeekDayHeader = 0x20,
		xtpCalendarItemText_EventToolTipText = 0x40,
		xtpCalendarItemText_EventStartTimeText = 0x100,
		xtpCalendarItemText_EventEndTimeText = 0x200,
		/// <summary>
		/// Values up to 0x200 are single bits, but 0x300 is 0x100 | 0x200 and 0x500 is 0x400 |
		/// 0x100. A mask test for 0x100 therefore also matches both of these labels, and only
		/// equality tells them apart.
		/// </summary>
		xtpCalendarItemText_CaptionBarDayViewDateLabel = 0x300,
		xtpCalendarItemText_CaptionBarWeekViewDateLabel = 0x400,
		xtpCalendarItemText_CaptionBarMonthViewDateLabel = 0x500,
	}
}
