/*
 * Carries the clicked item and a writable cancel flag for BeforeItemClick. Handlers may change
 * bCancelOperation, and the multicaster copies it back to the control.
 */
namespace AxXtremeCalendarControl
{
    using System.Runtime.CompilerServices;
    using XtremeCalendarControl;

    public class _DCalendarCaptionBarEvents_BeforeItemClickEvent
    {
        public CalendarCaptionBarThemeObject objectID;
        public bool bCancelOperation;

        public _DCalendarCaptionBarEvents_BeforeItemClickEvent(CalendarCaptionBarThemeObject objectID, bool bCancelOperation)
        {
            this.objectID = objectID;
            this.bCancelOperation = bCancelOperation;
        }
    }
}
