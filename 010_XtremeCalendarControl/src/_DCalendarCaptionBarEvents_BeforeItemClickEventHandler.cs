/*
 * Same parameters as BeforeItemClick, including the in/out cancel flag. ComVisible(false) keeps
 * this delegate out of COM exposure.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[ComVisible(false)]
	public delegate void _DCalendarCaptionBarEvents_BeforeItemClickEventHandler([In] CalendarCaptionBarThemeObject objectID, [In][Out] ref bool bCancelOperation);
}
