/*
 * Parameterless delegate matching ReCreated. ComVisible(false) keeps it out of COM.
 */
using System.Runtime.InteropServices;

namespace XtremeCalendarControl
{
	[ComVisible(false)]
	public delegate void _DCalendarCaptionBarEvents_ReCreatedEventHandler();
}
