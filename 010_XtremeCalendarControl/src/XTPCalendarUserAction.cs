/*
 * User-action codes placed in the top bits of an int. int.MinValue is the sign bit 0x80000000, so
 * OnExpandDay is negative.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[Guid("C0DE1850-67B8-400B-8F9D-76A3541C5595")]
	public enum XTPCalendarUserAction
	{
		xtpCalendarUserAction_OnExpandDay = int.MinValue,
		xtpCalendarUserAction_OnScrollDay = 0x40000000,
		/// <summary>
		/// 0x30000000 contains the 0x20000000 bit of the Down value, so only equality tells the two
		/// apart.
		/// </summary>
		xtpCalendarUserAction_OnScrollAllDayEvensUp = 0x30000000,
		xtpCalendarUserAction_OnScrollAllDayEvensDown = 0x20000000,
	}
}
