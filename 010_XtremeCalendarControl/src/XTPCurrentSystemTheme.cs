/*
 * System theme identifiers numbered 0 to 6 in declaration order. xtpSystemThemeUnknown is 0 and so
 * is the enum's default value.
 */
using System;
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[Guid("C0DE1850-F093-478A-A745-0BE78B9CF98E")]
	public enum XTPCurrentSystemTheme
	{
		xtpSystemThemeUnknown,
		xtpSystemThemeBlue,
		xtpSystemThemeOlive,
		xtpSystemThemeSilver,
		xtpSystemThemeRoyale,
		xtpSystemThemeAero,
		xtpSystemThemeAuto,
	}
}
