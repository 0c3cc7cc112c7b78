/*
 * Same parameters as BeforeItemClickV, so the cancel flag arrives as a VARIANT. ComVisible(false)
 * hides it from COM.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[ComVisible(false)]
	public delegate void _DCalendarCaptionBarEvents_BeforeItemClickVEventHandler([In] CalendarCaptionBarThemeObject objectID, [In][Out][MarshalAs(UnmanagedType.Struct)] ref object CancelOperation);
}
