/*
 * Matches the BeforeItemClick args, but holds the cancel value as an object. Handlers may store
 * any value there, and the multicaster returns it as is.
 */
namespace AxXtremeCalendarControl
{
    using System.Runtime.CompilerServices;
    using XtremeCalendarControl;

    public class _DCalendarCaptionBarEvents_BeforeItemClickVEvent
    {
        public CalendarCaptionBarThemeObject objectID;
        public object cancelOperation;

        public _DCalendarCaptionBarEvents_BeforeItemClickVEvent(CalendarCaptionBarThemeObject objectID, object cancelOperation)
        {
            this.objectID = objectID;
            this.cancelOperation = cancelOperation;
        }
    }
}
